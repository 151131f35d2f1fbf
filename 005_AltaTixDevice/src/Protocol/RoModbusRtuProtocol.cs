/*
 * Frames requests and parses responses for a Modbus RTU style exchange over an IPortDriver. A
 * request is the device address, a function code (100 by default), a payload length word, the
 * command byte, the payload and a CRC16. A response is read in two steps: first the fixed 4-byte
 * header, whose length field tells how many more bytes to read, then the command byte, the payload
 * and the CRC. Building a request records the command byte, and ReadModbus later requires the
 * response to echo it, so each response must follow the request built for it.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.Protocol
{
    public class RoModbusRtuProtocol : IProtocol
    {
        /// <summary>
        /// The first command byte of the last request built by the Transceive methods, compared
        /// with the echoed command in ReadModbus.
        /// </summary>
        private byte _TxCommand;

        public string DeviceAddress { get; set; }
        public byte ModbusCommand { get; set; }
        public IPortDriver PortDriver { get; set ;}

        /// <summary>
        /// Parsing failures give 0, as for "300" or "x", and an address of 0 also turns off the
        /// address check on responses.
        /// </summary>
        private byte Address
        {
            get
            {
                byte.TryParse(DeviceAddress, out byte address);
                return address;
            }
        }

        public RoModbusRtuProtocol()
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
            // The header must be read alone first, because the size of the second read depends on
            // the length field inside it.
            MemoryStream receiveHeader = this.PortDriver.Read(4);
            var payloadLength = this.ReadModbusHeader(receiveHeader);
            // For example, a length of 6 reads 9 bytes: the command at offset 0, the payload at 1
            // to 6 and the CRC at 7 and 8.
            MemoryStream receivePayload = this.PortDriver.Read(payloadLength + 3); // paylaod length + command + crc
            // ReadModbus leaves the payload stream at offset 1, so DeSerialize starts after the
            // echoed command byte.
            this.ReadModbus(receiveHeader, receivePayload);
            deviceData.DeSerialize(receivePayload);
        }

        public async Task TransceiveAsync(IReadable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitReadStream(deviceData);
            await this.PortDriver.WriteAsync(transmitStream);
            MemoryStream receiveHeader = await this.PortDriver.ReadAsync(4);
            ushort payloadLength = this.ReadModbusHeader(receiveHeader);
            MemoryStream receivePayload = await this.PortDriver.ReadAsync(payloadLength + 3); // paylaod length + command + crc
            this.ReadModbus(receiveHeader, receivePayload);
            deviceData.DeSerialize(receivePayload);
        }

        public void Transceive(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = this.GetTransmitWriteStream(deviceData);
            this.PortDriver.Write(transmitStream);
            MemoryStream receiveHeader = this.PortDriver.Read(4);
            ushort payloadLength = this.ReadModbusHeader(receiveHeader);
            // When the header reports a length of 0, the exchange ends after the address and
            // function code checks; no command byte or CRC is read or verified.
            if (payloadLength > 0)
            {
                MemoryStream receivePayload = this.PortDriver.Read(payloadLength + 3); // paylaod length + command + crc
                this.ReadModbus(receiveHeader, receivePayload);
            }
        }

        public async Task TransceiveAsync(IWriteable deviceData)
        {
            this.PortDriver.ReceiveTerminator = 0;
            this.PortDriver.ReceiveTrigger = 0;
            MemoryStream transmitStream = GetTransmitWriteStream(deviceData);
            await this.PortDriver.WriteAsync(transmitStream);
            MemoryStream receiveHeader = await this.PortDriver.ReadAsync(4);
            ushort payloadLength = this.ReadModbusHeader(receiveHeader);
            if (payloadLength > 0)
            {
                MemoryStream receivePayload = await this.PortDriver.ReadAsync(payloadLength + 3); // paylaod length + command + crc
                this.ReadModbus(receiveHeader, receivePayload);
            }
        }

        private MemoryStream GetTransmitReadStream(IReadable deviceData)
        {
            var paramStream = new MemoryStream();
            deviceData.SerializeReadParameter(paramStream);
            // Remembered for the echo check in ReadModbus.
            this._TxCommand = deviceData.ReadCommand[0];
            return this.GetModbusStream(_TxCommand, paramStream);
        }

        private MemoryStream GetTransmitWriteStream(IWriteable deviceData)
        {
            MemoryStream paramStream = new MemoryStream();
            deviceData.Serialize(paramStream);
            this._TxCommand = deviceData.WriteCommand[0];
            return this.GetModbusStream(_TxCommand, paramStream);
        }

        /// <summary>
        /// Only command[0] is sent, and _TxCommand is not updated, so the echo check still refers
        /// to the last Transceive request.
        /// </summary>
        public MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
        {
            return this.GetModbusStream(command[0], payload);
        }

        private MemoryStream GetModbusStream(byte command, MemoryStream payload)
        {
            // The length field counts only the payload, not the command byte. For example, a
            // 3-byte payload to address 5 gives 5, 100, a length of 3, the command, 3 payload
            // bytes and 2 CRC bytes, 10 bytes in all.
            ushort payloadLength = (ushort)payload.Length;
            var transmitStream = new MemoryStream();
            transmitStream.WriteByte(this.Address);
            transmitStream.WriteByte(this.ModbusCommand);
            transmitStream.WriteModbus(payloadLength);
            transmitStream.WriteByte(command);
            payload.WriteTo(transmitStream);
            // The CRC16 is computed over every byte written before it, from the address to the end
            // of the payload.
            Crc16.AppendCRC16(transmitStream);
            return transmitStream;
        }

        public MemoryStream GetPayload(MemoryStream portData)
        {
            // This reads and checks the 4-byte header, then copies payloadLength bytes from just
            // after it. Because of the do-while loop, at least one byte is copied even when the
            // length is 0.
            var payloadLength = ReadModbusHeader(portData);
            var endPosition = portData.Position + payloadLength;
            var packetStream = new MemoryStream();
            do
            {
                var workValue = portData.ReadBYTE();
                packetStream.Write(workValue);
            } while (portData.Position < endPosition);
            packetStream.Position = 0;
            return packetStream;
        }
        
        private ushort ReadModbusHeader(MemoryStream portData)
        {
            // The length is tested before any read, so a short or empty response fails with a
            // length error instead of a read past the end.
            if (portData.Length < 4) /// 4 Bytes for RTU Address, command and short payload length
            {
                string errMsg = $"Modbus: Response length to short {portData.Length}";
                throw new ProtocolException((int)ErrorCode.WRONG_MESSAGE_LEN, errMsg);
            }
            var address = portData.ReadBYTE();
            var command = portData.ReadBYTE();
            var payloadLength = portData.ReadModbusWord();
            // A response from another address is rejected only when a nonzero address is
            // configured.
            if (address != this.Address && this.Address > 0)
            {
                string errMsg = $"Modbus: Wrong response address {address}";
                throw new ProtocolException((int)ErrorCode.WRONG_RESPONSE_ADDRESS, errMsg);
            }

            if (command != this.ModbusCommand)
            {
                var errMsg = $"Modbus: Wrong response function code {command}";
                throw new ProtocolException((int)ErrorCode.WRONG_RESPONSE_FUNCTION_CODE, errMsg);
            }
            return payloadLength;
        }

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

        private void ReadModbus(MemoryStream header, MemoryStream payload)
        {
            // The first byte of the payload stream is the echoed command, with its top bit set
            // when the device reports an error.
            var workValue = payload.ReadBYTE();

            // The byte after a flagged command is the device status. Statuses 1 to 4 throw
            // specific errors. With any other status, the flagged byte differs from the sent
            // command unless that command itself has the top bit set, so the comparison below
            // throws.
            if ((workValue & 0x80) > 0)
            { 
                var errorValue = payload.ReadBYTE();
                this.CheckDeviceErrorResult(errorValue);
            }

            if (workValue != (byte)this._TxCommand)
            {
                var errMsg = $"Modbus: Wrong Response command {workValue}";
                throw new ProtocolException((int)ErrorCode.Wrong_Respone_Command, errMsg);
            }

            // The CRC is checked after the command checks, so a device error is reported even if
            // the CRC is also wrong.
            this.CheckCrc(header, payload);

            payload.Position = 1;
        }

        private void CheckCrc(MemoryStream header, MemoryStream payload)
        {
            payload.Position = 0;
            // The CRC continues across both streams, because the header and the payload were read
            // separately but form one frame.
            ushort calcCrc = Crc16.CalcCRC16(header);
            // Everything but the last 2 bytes of the payload stream is included, since those 2
            // bytes hold the received CRC.
            calcCrc = Crc16.CalcCRC16(payload, calcCrc, ((int)payload.Length) - 2);
            var readCrc = payload.ReadUShort();

            if (calcCrc != readCrc)
            {
                throw new ProtocolException((int)ErrorCode.WRONG_CRC, "Modbus: Crc error");
            }
        }
    }
}
