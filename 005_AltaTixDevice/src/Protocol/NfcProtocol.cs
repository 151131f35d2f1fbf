/*
 * Frames NFC requests and checks NFC responses over an IPortDriver, for readable and writeable
 * device data. Each request is built as a header, the serialized parameters, a patched-in payload
 * length and an appended CRC32 MPEG-2. Building the request also records the first command byte,
 * and ReceiveHeader later requires the response to echo that byte. So a request must be built
 * before its response is parsed. ReceiveHeader stores the response header fields that the public
 * properties expose, checks the CRC, header type, command number and command state, and then
 * leaves the stream at the payload for the data object to deserialize.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.Protocol
{
    public class NfcProtocol : IProtocol
    {
        private const string SendLogCategory = "Send data";
        private const string ResponseLogCategory = "Response";
        /// <summary>
        /// Null when the parameterless constructor is used, so LogTransmitStream skips logging.
        /// </summary>
        private readonly IStreamLogger _StreamLogger;
        /// <summary>
        /// ReceiveHeader overwrites these header fields before it runs any check, so they hold the
        /// last response header even when that response was rejected with an exception.
        /// </summary>
        private ushort _FirmwareId;
        private int _Serial;
        private byte _CommandState;
        private byte _Flags;
        private byte _ReceiveHeaderVersion;
        /// <summary>
        /// Not part of the response: it is the first command byte of the last request built, and it
        /// is compared with the command id of the response.
        /// </summary>
        private byte _CommandNumber;
        private byte _CommandVersion;
        private byte _HeaderLength;
        private ushort _PayloadLength;

        public IPortDriver PortDriver { get; set ;}

        public ushort FirmwareId => this._FirmwareId;
        public int Serial => this._Serial;
        public byte CommandState => this._CommandState;
        public byte Flags => this._Flags;
        public byte ReceiveHeaderVersion => this._ReceiveHeaderVersion;
        public byte CommandVersion => this._CommandVersion;
        /// <summary>
        /// These flags are decoded from the Flags byte of the last received header, not read from
        /// the device on access.
        /// </summary>
        public bool Simulation => this.Flags.Bit(1);
        public bool Alarm => this.Flags.Bit(2);
        public bool OutputError => this.Flags.Bit(4);
        public bool DacError => this.Flags.Bit(8);
        public bool WriteProtected => this.Flags.Bit(64);
        public bool NoProbeConnected => Flags.Bit(128);
        public string DeviceAddress { get; set; } = "";

        public NfcProtocol() 
        {
        }

        public NfcProtocol(IStreamLogger streamLogger)
        {
            _StreamLogger = streamLogger;
        }

        public void Transceive(IReadable deviceData)
        {
            // Both receive settings are set to 0 before every exchange, so values from an earlier
            // use of the shared driver are not carried into this one.
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitReadStream(deviceData);
            this.PortDriver.Write(transmitStream);
            // The whole response comes back as one stream, and ReceiveHeader repositions it to the
            // payload before DeSerialize reads it.
            MemoryStream receiveStream = this.PortDriver.Read();
            this.ReceiveHeader(receiveStream);
            deviceData.DeSerialize(receiveStream);
        }

        public async Task TransceiveAsync(IReadable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitReadStream(deviceData);
            this.LogTransmitStream(SendLogCategory, transmitStream);
            await this.PortDriver.WriteAsync(transmitStream);
            MemoryStream receiveStream = await this.PortDriver.ReadAsync();
            this.LogTransmitStream(ResponseLogCategory, receiveStream);
            this.ReceiveHeader(receiveStream);
            deviceData.DeSerialize(receiveStream);
        }

        public void Transceive(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitWriteStream(deviceData);
            this.LogTransmitStream(SendLogCategory, transmitStream);
            this.PortDriver.Write(transmitStream);
            MemoryStream receiveStream = this.PortDriver.Read();
            this.LogTransmitStream(ResponseLogCategory, receiveStream);
            // A write response is only validated through its header: nothing of its payload is
            // handed back to the caller.
            this.ReceiveWriteStatus(receiveStream);
        }

        public async Task TransceiveAsync(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitWriteStream(deviceData);
            this.LogTransmitStream(SendLogCategory, transmitStream);
            await this.PortDriver.WriteAsync(transmitStream);
            MemoryStream receiveStream = await this.PortDriver.ReadAsync();
            this.LogTransmitStream(ResponseLogCategory, receiveStream);
            this.ReceiveWriteStatus(receiveStream);
        }

        private MemoryStream GetTransmitReadStream(IReadable deviceData)
        {
            // The order matters: the header holds a zero length placeholder, the parameters
            // follow, then the real length is patched in, and only then is the CRC computed over
            // the finished bytes.
            MemoryStream transmitStream = this.CreateHeader(deviceData.ReadCommand);
            deviceData.SerializeReadParameter(transmitStream);
            // 11 is the header length byte that CreateHeader writes first, so the payload length
            // counts only the bytes written after the first 11.
            this.InsertPayloadLength(transmitStream, 11);
            this.AppendCrc(transmitStream);
            // Stored here so that ReceiveHeader can reject a response to a different command.
            this._CommandNumber = deviceData.ReadCommand[0];
            return transmitStream;
        }

        private MemoryStream GetTransmitWriteStream(IWriteable deviceData)
        {
            MemoryStream transmitStream = this.CreateHeader(deviceData.WriteCommand);
            deviceData.Serialize(transmitStream);
            this.InsertPayloadLength(transmitStream, 11);
            this.AppendCrc(transmitStream);
            this._CommandNumber = deviceData.WriteCommand[0];
            return transmitStream;
        }

        private void LogTransmitStream(string category, MemoryStream stream)
        {
            if (_StreamLogger != null)
            {
                _StreamLogger.Log(category, stream);
            }
        }

        /// <summary>
        /// Write responses go through the same header checks as read responses, and the returned
        /// stream is not used.
        /// </summary>
        private void ReceiveWriteStatus(MemoryStream portData) => this.ReceiveHeader(portData);
        
        public MemoryStream GetPayload(MemoryStream portData)
        {
            throw new NotSupportedException();
        }

        private MemoryStream ReceiveHeader(MemoryStream portData)
        {
            // The first byte gives the header length. Payload and CRC positions are computed from
            // it, not from how many fields are read below.
            _HeaderLength = portData.ReadBYTE();
            var header = portData.ReadBYTE();
            _ReceiveHeaderVersion = portData.ReadBYTE();
            _PayloadLength = portData.ReadUShort();
            _CommandState = portData.ReadBYTE();
            _Flags = portData.ReadBYTE();
            _FirmwareId = portData.ReadUShort();
            _Serial = portData.ReadInt();
            var commandId = portData.ReadBYTE();
            _CommandVersion = portData.ReadBYTE();
            // The CRC is verified before any field check, so a corrupted frame is reported as a
            // CRC error rather than as a wrong type or command.
            CheckCrc(portData);

            // Responses must carry header type 2, while requests are sent with header id 1.
            if (header != 2)
                throw new ProtocolException((int)ErrorCode.HeaderTypeError, $"NFC: Wrong response header type: {header}");

            if (commandId != _CommandNumber)
                throw new ProtocolException((int)ErrorCode.CommandNumberError, $"NFC: Wrong response command number: {commandId}");

            // Each known state bit maps to its own error code and is tested in this order, so when
            // several bits are set, the first one listed decides the error.
            if (_CommandState.Bit(1))
                throw new ProtocolException((int)ErrorCode.CrcError, $"NFC: Request CRC Error");

            if (_CommandState.Bit(2))
                throw new ProtocolException((int)ErrorCode.CommandError, $"NFC: Command not supported");

            if (_CommandState.Bit(4))
                throw new ProtocolException((int)ErrorCode.CommandVersionError, $"NFC: Command version not supported");

            if (_CommandState.Bit(8))
                throw new ProtocolException((int)ErrorCode.WriteProtectedError, $"NFC: Write protected Error");

            // Any remaining nonzero state that none of the known bits matched still fails as a
            // generic command error.
            if (_CommandState > 0)
                throw new ProtocolException((int)ErrorCode.CommandError, $"NFC: Command State Error {_CommandState}");

            // CheckCrc moved the position to the CRC, so the position is reset to the header
            // length, where the payload starts.
            portData.Position = _HeaderLength;
            return portData;
        }

        /// <summary>
        /// Builds the same framing as a request but does not set _CommandNumber, so a response to
        /// this stream is checked against whichever command was last built by a Transceive call.
        /// </summary>
        public MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
        {
            MemoryStream transmitStream = this.CreateHeader(command);
            payload.WriteTo(transmitStream);
            this.InsertPayloadLength(transmitStream, 11);
            this.AppendCrc(transmitStream);
            return transmitStream;
        }

        private MemoryStream CreateHeader(byte[] command)
        {
            var transmitStream = new MemoryStream();
            // Header length, header id and version come first; the payload length at offset 3
            // starts as 0 and is overwritten by InsertPayloadLength.
            transmitStream.WriteByte(11); //internal length
            transmitStream.WriteByte(1); // header id;
            transmitStream.WriteByte(1); // receive header version
            transmitStream.Write((ushort)0);//receive payload length
            transmitStream.Write(command);
            // The current local time is written into every request header, so two requests with
            // identical data still produce different bytes and CRCs.
            transmitStream.Write(DateTime.Now);
            return transmitStream;
        }

        private void InsertPayloadLength(MemoryStream stream, int headerLength)
        {
            // The position is at the end of the stream after serialization. For example, a stream
            // ending at position 19 gives a payload length of 19 − 11 = 8, written at offset 3,
            // and the position then returns to the end so the CRC is appended.
            var payloadLength = stream.Position - headerLength;
            stream.Position = 3;
            stream.Write((ushort)payloadLength);
            stream.Position = stream.Length;
        }

        private void AppendCrc(MemoryStream data)
        {
            // The length is taken before the write, so the CRC covers every byte written so far,
            // including the patched payload length, but not the CRC itself.
            var crc = CalculateCrc(data, (int)data.Length);
            data.Write(crc);
        }

        private void CheckCrc(MemoryStream portData)
        {
            // For example, a header length of 15 and a payload length of 10 put the CRC at offset
            // 25, so the stream needs at least 29 bytes. Longer streams pass, and shorter ones
            // fail as a payload length error.
            var actCrcPosition = _HeaderLength + _PayloadLength;
            //Additional buffer is no error
            if (actCrcPosition <= portData.Length - 4)
            {
                portData.Position = actCrcPosition;
                var receiveCrc = portData.ReadUInt();
                // The CRC is computed over bytes 0 to actCrcPosition − 1, everything before the
                // received CRC.
                var calculateCrc = CalculateCrc(portData, actCrcPosition);
                if (calculateCrc != receiveCrc)
                    throw new ProtocolException((int)ErrorCode.CrcError, $"NFC: Response CRC Error");
            }
            else
            {
                //Check response payload length with RIS 2 protocol
                throw new ProtocolException((int)ErrorCode.CrcError, $"NFC: Response payload length Error");
            }
        }

        public uint CalculateCrc(MemoryStream buffer, int length)
        {
            var crcGenerator = new Crc32();
            // ToArray copies the whole buffer regardless of the current position, each byte is
            // widened to a uint, and the length passed on bounds how much is used.
            uint[] data = Array.ConvertAll(buffer.ToArray(), b => (uint)b);
            return crcGenerator.CRC32_MPEG_2(data, length);
        }
    }
}
