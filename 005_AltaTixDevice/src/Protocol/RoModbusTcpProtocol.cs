/*
 * Frames requests and parses responses for a Modbus TCP style exchange over an IPortDriver. Each
 * request gets a transaction header (transaction id, protocol id 0 and a byte count), then the
 * address, a function code (100 by default), a payload length word, the command byte and the
 * payload, with no CRC. A response is read as an 11-byte header, checked by ReadModbusHeader
 * against the transaction id and command stored when the request was built, and then as
 * payloadLength + 2 further bytes. The transaction id changes with every request built, so a
 * response must be parsed against the request that preceded it.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.Protocol
{
    public class RoModbusTcpProtocol : IProtocol
    {
        protected const ushort PROTOCOL_ID = 0x0000;
        /// <summary>
        /// Set from the millisecond part of the current time, 0 to 999, each time a frame is built,
        /// and compared with the id echoed in the response.
        /// </summary>
        private ushort _TransactionId;
        /// <summary>
        /// The first command byte of the last request built through the Transceive methods or
        /// GetTransmitReadStream.
        /// </summary>
        private byte _TxCommand;

        public string DeviceAddress { get; set; }
        public byte ModbusCommand { get; set; }
        public IPortDriver PortDriver { get; set ;}

        /// <summary>
        /// Parsing failures give 0, and an address of 0 also turns off the address check on
        /// responses.
        /// </summary>
        private byte Address
        {
            get
            {
                byte.TryParse(DeviceAddress, out byte address);
                return address;
            }
        }

        public RoModbusTcpProtocol()
        {
            this.DeviceAddress = "0";
            this.ModbusCommand = 100;
        }

        public void Transceive(IReadable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitReadStream(deviceData);
            this.PortDriver.Write(transmitStream);
            // The 11 bytes hold the transaction header, the address, the function code, the
            // payload length word and the echoed command byte; the length read next depends on
            // them.
            MemoryStream header = this.PortDriver.Read(11);
            var payloadLength = this.ReadModbusHeader(header);
            MemoryStream payload = this.PortDriver.Read(payloadLength + 2); // paylaod length + command
            // The payload stream is passed on as read, from its start.
            deviceData.DeSerialize(payload);
        }

        public async Task TransceiveAsync(IReadable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitReadStream(deviceData);
            await this.PortDriver.WriteAsync(transmitStream);
            var header = await this.PortDriver.ReadAsync(11);
            var payloadLength = this.ReadModbusHeader(header);
            var payload = await this.PortDriver.ReadAsync(payloadLength + 2);// paylaod length + command
            deviceData.DeSerialize(payload);
        }

        public void Transceive(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitWriteStream(deviceData);
            this.PortDriver.Write(transmitStream);
            MemoryStream header = this.PortDriver.Read(11);
            var payloadLength = this.ReadModbusHeader(header);
            // A write response's payload bytes are read only to take them off the port and are
            // then discarded.
            if (payloadLength > 0)
            {
                this.PortDriver.Read(payloadLength + 2); // paylaod length + command
            }
        }

        public async Task TransceiveAsync(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitWriteStream(deviceData);
            await this.PortDriver.WriteAsync(transmitStream);
            var header = await this.PortDriver.ReadAsync(11);
            var payloadLength = this.ReadModbusHeader(header);
            if (payloadLength > 0)
            {
                await this.PortDriver.ReadAsync(payloadLength + 2);// paylaod length + command
            }
        }

        /// <summary>
        /// This is public, unlike the write counterpart, but it still updates _TxCommand and,
        /// through GetModbusStream, the transaction id.
        /// </summary>
        public MemoryStream GetTransmitReadStream(IReadable deviceData)
        {
            var paramStream = new MemoryStream();
            deviceData.SerializeReadParameter(paramStream);
            this._TxCommand = deviceData.ReadCommand[0];// read command
            return this.GetModbusStream(_TxCommand, paramStream);
        }

        private MemoryStream GetTransmitWriteStream(IWriteable deviceData)
        {
            var paramStream = new MemoryStream();
            deviceData.Serialize(paramStream);
            this._TxCommand = deviceData.WriteCommand[0];
            return this.GetModbusStream(_TxCommand, paramStream);
        }

        public MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
        {
            // This takes a new transaction id but leaves _TxCommand unchanged, so the command
            // check refers to the last request built through the Transceive methods or
            // GetTransmitReadStream.
            return this.GetModbusStream(command[0], payload);
        }

        private MemoryStream GetModbusStream(byte command, MemoryStream payload)
        {
            this._TransactionId = (ushort)DateTime.Now.Millisecond;
            ushort payloadLength = (ushort)payload.Length;
            var transmitStream = new MemoryStream();
            transmitStream.WriteModbus(this._TransactionId);
            transmitStream.WriteModbus(PROTOCOL_ID);
            // The byte count covers the address, the function code, the 2-byte length and the
            // command (5 bytes) plus the payload. For example, a 3-byte payload gives 8, and the
            // whole frame is 6 + 8 = 14 bytes.
            transmitStream.WriteModbus((ushort)(payloadLength + 5));
            transmitStream.WriteByte(this.Address);
            transmitStream.WriteByte(this.ModbusCommand); 
            transmitStream.WriteModbus(payloadLength);
            transmitStream.WriteByte(command);
            payload.WriteTo(transmitStream);
            return transmitStream;
        }

        public MemoryStream GetPayload(MemoryStream portData)
        {
            // This is meant for a stream that holds a whole response. With only the 11-byte header
            // present and a flagged command, ReadModbusHeader would read the error code from the
            // driver instead.
            var payloadLength = this.ReadModbusHeader(portData);
            var endPosition = portData.Position + payloadLength;
            var packetStream = new MemoryStream();
            // Because this is a do-while loop, at least one byte is copied even when the header
            // reports a length of 0.
            do
            {
                var workValue = portData.ReadBYTE();
                packetStream.Write(workValue);
            } while (portData.Position < endPosition);
            packetStream.Position = 0;
            return packetStream;
        }

        public ushort ReadModbusHeader(MemoryStream portData)
        {
            /// 11 Bytes for Transaction Id, Protocoll Id, Length, header command and values for smallest payload
            if (portData.Length < 11)
            {
                var errMsg = $"Modbus: Response length to short {portData.Length}";
                throw new ProtocolException((int)ErrorCode.WRONG_MESSAGE_LEN, errMsg);
            }

            var transactionId = portData.ReadModbusWord();
            var protocolId = portData.ReadModbusWord();
            var length = (int)portData.ReadModbusWord();
            var address = portData.ReadBYTE();
            var command = portData.ReadBYTE();
            var payloadLength = portData.ReadUShort();
            var workValue = portData.ReadBYTE();
            // The number of bytes left after the 11 header bytes: 0 when only the header was read
            // from the port, more when a whole response was passed in.
            var dataLength = portData.Length - portData.Position;

            if (transactionId != this._TransactionId)
            {
                var errMsg = $"Modbus: Wrong transaction id {transactionId}";
                throw new ProtocolException((int)ErrorCode.WRONG_TRANSACTION_ID, errMsg);
            }

            if (protocolId != PROTOCOL_ID)
            {
                var errMsg = $"Modbus: Wrong protocol id {protocolId}";
                throw new ProtocolException((int)ErrorCode.WRONG_PROTOCOL_ID, errMsg);
            }

            if (address != this.Address && this.Address > 0)
            {
                var errMsg = $"Modbus: Wrong response address {address}";
                throw new ProtocolException((int)ErrorCode.WRONG_RESPONSE_ADDRESS, errMsg);
            }

            if (command != this.ModbusCommand)
            {
                var errMsg = $"Modbus: Wrong response function code {command}";
                throw new ProtocolException((int)ErrorCode.WRONG_RESPONSE_FUNCTION_CODE, errMsg);
            }

            // A partial payload is rejected only when some data follows the header; an empty
            // remainder means the payload is still to be read from the port.
            if (dataLength > 0 && dataLength < (long)payloadLength)
            {
                var errMsg = $"Modbus: Response data to short {dataLength}";
                throw new ProtocolException((int)ErrorCode.WRONG_MESSAGE_LEN, errMsg);
            }

            if ((workValue & 0x80) > 0)
            { 
                // When nothing follows the header, the error code is taken by reading the rest of
                // the response from the driver, so those bytes are consumed here.
                var errorValue = dataLength > 0 ? portData.ReadBYTE() : this.PortDriver.Read(payloadLength + 2).ReadBYTE();
                this.CheckDeviceErrorResult(errorValue);
            }

            // A flagged command with a status other than 1 to 4 normally fails here, because the
            // flagged byte no longer equals the sent command.
            if (workValue != (byte)this._TxCommand)
            {
                var errMsg = $"Modbus: Wrong Response command {workValue}";
                throw new ProtocolException((int)ErrorCode.Wrong_Respone_Command, errMsg);
            }

            return payloadLength;
        }

        /// <summary>
        /// Statuses 1 to 4 throw specific errors, and any other status returns without an error.
        /// </summary>
        private void CheckDeviceErrorResult(int status)
        {
            if (status == 1)
            {
                throw new ProtocolException((int)ErrorCode.CommandUnknown, "Modbus: Command not supported");
            }
            else if (status == 2) // RMS can't write parameter
            {
                throw new ProtocolException((int)ErrorCode.ParameterError, "Modbus: Parameter error");
            }
            else if (status == 3)
            {
                throw new ProtocolException((int)ErrorCode.WriteProtected, "Modbus: Write protected");
            }
            else if (status == 4) // RMS paired, no parameter writable
            {
                throw new ProtocolException((int)ErrorCode.WriteProtectedPaired, "Modbus: RMS paired");
            }
        }
    }
}
