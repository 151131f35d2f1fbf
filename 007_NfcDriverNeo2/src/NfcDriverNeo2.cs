using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;

namespace NfcDriverNeo2
{
    public class NFC_Neo2 : INfcPortDriver
    {

        IPortDriver _SerialPort = null;

        public string PortName => "RS232/" + _SerialPort.Address;

        /// <summary>
        /// Read-Only, Timeout to first read.
        /// </summary>
        public int ReceiveTimeout1
        {
            get
            {
                return _SerialPort.ReceiveTimeout1;
            }
            set
            {
                _SerialPort.ReceiveTimeout1 = value;
            }
        }
        /// <summary>
        /// Read-Only, Timeout to subsequent reads.
        /// </summary>
        public int ReceiveTimeout2
        {
            get
            {
                return _SerialPort.ReceiveTimeout2;
            }
            set
            {
                _SerialPort.ReceiveTimeout2 = value;
            }
        }

        public int TimeoutOffset 
        { 
            get => _SerialPort.TimeoutOffset;
            set => _SerialPort.TimeoutOffset = value;
        }

        /// <summary>
        /// Character to trigger receive event, processing of received data, only used in OSAL driver.
        /// </summary>
        public byte ReceiveTrigger { get; set; }

        /// <summary>
        /// Character to terminate data reception, only used in OSAL driver.
        /// </summary>
        public byte ReceiveTerminator { get; set; }

        /// <summary>
        /// Address could be used to pass in extra parameters
        /// </summary>
        public string Address
        {
            get
            {
                return _SerialPort.Address;
            }
            set
            {
                _SerialPort.Address = value;
            }
        }
        public string Settings
        {
            get
            {
                return _SerialPort.Settings;
            }

            set
            {
                _SerialPort.Settings = value;
            }
        }
        public bool IsOpen
        {
            get
            {
                return _SerialPort.IsOpen;
            }

        }

        /// <summary>
        /// Transceive direction.
        /// </summary>
        public byte TransceiveDirection { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <exception cref="PortException">Throw PortException when failed to initialze automata node port.</exception>
        public NFC_Neo2()
        {
            try
            {
                _SerialPort = new RS232();

                Settings = "115200,n,8,1";

                ReceiveTimeout1 = 800;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.UnknownPortError, "NFC-NEO2: Ctor Error, " + ex.Message);
            }
        }

        public bool ReaderAvailable()
        {
            try
            {
                return SendInventory();
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                _SerialPort.Close(0);
            }
        }

        /// <summary>
        /// Write data to peer device
        /// </summary>
        /// <exception cref="PortException">Thrown if an error occurs and the data is not written successfully</exception>
        public void Write(MemoryStream data)
        {
            try
            {
                EnableFastTransferMode();

                MemoryStream tx = CreateSendStream(data);
                _SerialPort.Write(tx);
            }
            catch (PortException ex)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "NFC: Write Error, " + ex.Message);
            }
        }
        public async Task WriteAsync(MemoryStream data)
        {
            try
            {
                EnableFastTransferMode();

                MemoryStream tx = CreateSendStream(data);
                await _SerialPort.WriteAsync(tx);
            }
            catch (PortException ex)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "NFC: Write Error, " + ex.Message);
            }
        }

        /// <summary>
        /// Read data until a block of data returned.
        /// </summary>
        /// <returns>The reference to read stream.</returns>
        /// <exception cref="PortException">Thrown if an error occurs and reading operations can't be done</exception>
        /// <exception cref="TimeoutException">Thrown if timeout occurs when waiting for read operations to return</exception>
        public MemoryStream Read()
        {
            try
            {
                //No data, wait till timeout
                WaitUntilDone();

                MemoryStream bytes = ReadData();

                //Respond MATCH exactly as reader does!
                if (bytes.Length > 5)
                {
                    bytes.Position = 5;

                    MemoryStream stream = new MemoryStream();
                    bytes.CopyTo(stream);

                    stream.Position = 0;

                    return stream;
                }
                else
                {
                    return new MemoryStream();
                }
            }
            catch (TimeoutException ex)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "NFC: Read Error, " + ex.Message);
            }

        }
        public async Task<MemoryStream> ReadAsync()
        {
            return await Task.Run(() => Read());
        }
        public MemoryStream Read(int count)
        {
            throw new NotSupportedException();
        }
        public async Task<MemoryStream> ReadAsync(int count)
        {
            throw new NotSupportedException();
        }

        public void Close(int delay)
        {
            _SerialPort.Close(delay);
        }

        public void SetConfig(string config)
        {
            Settings = config;
        }

        public Task<bool> CheckPowerAsync()
        {
            throw new NotImplementedException();
        }

        #region Private
        private MemoryStream CreateSendStream(MemoryStream data)
        {
            string len_1 = (data.Length - 1).ToString("X2");
            string len_2 = (data.Length + 4).ToString("X2");

            string datastr = System.BitConverter.ToString(data.ToArray()).Replace("-", " ");


            string msg = $"50 00 {len_2} 2E 02 AA 02 {len_1} {datastr}";

            string processing = RemoveWhitespace(msg);
            byte[] byteArray = HexStringToByteArray(processing);
            byte xor = MakeXor(byteArray, 0, byteArray.Length);
            byte[] mbPlain = AddByteToArray(byteArray, xor);

            MemoryStream sendStream = new MemoryStream(mbPlain);

            return sendStream;
        }

        private MemoryStream ReadData()
        {
            byte[] byteArray = HexStringToByteArray("5000052E02AC020000D7");

            MemoryStream read = Exchange(new MemoryStream(byteArray));

            return read;
        }

        private void EnableFastTransferMode()
        {
            try
            {
                byte[] byteArray = HexStringToByteArray("5000052E02AE020D01D9");
                MemoryStream transferModeStream = Exchange(new MemoryStream(byteArray));

                if (transferModeStream == null)
                {
                    throw new ApplicationException("NFC: Error enabling Fast Transfer Mode!");
                }
                
                var result = transferModeStream.ToArray();
                if (result.Length == 0 || result[0] == 0xf0)
                {
                    SendInventory();
                    throw new PortException(ErrorCode.PERIPHAL_POWER_SUPPLY_ABNORMAL, 
                        "NFC Error: check if device is connected!");
                }
            }
            catch (PortException ex)
            {
                if (ex.ResultCode == ErrorCode.Timeout) // com data exchange occurs a timeout.
                {
                    //Put the reader awake by sending invenotry command
                    Task.Delay(100).Wait();

                    SendInventory();
                }

                //Rethrown the exception for logging purpose
                throw;
            }
        }

        //Writes data and gets a response
        //base function used to implement all other comms
        private MemoryStream Exchange(MemoryStream data)
        {
            _SerialPort.Write(data);

            MemoryStream hRead = _SerialPort.Read(4); //Header bytes

            //REreading the header bytes
            int start = hRead.ReadByte();
            int lenHigh = hRead.ReadByte();
            int lenLow = hRead.ReadByte();
            int type = hRead.ReadByte();

            MemoryStream dRead = _SerialPort.Read(lenHigh * 256 + lenLow + 1); //Read remaining bytes

            MemoryStream ret = new MemoryStream();
            hRead.Position = 0;
            hRead.CopyTo(ret);

            dRead.Position = 0;
            dRead.CopyTo(ret);

            ret.Position = 0;

            return ret;
        }

        //Sends an inventory command packet synchronously
        //and gets the result
        private bool SendInventory()
        {
            //Prepare Command 
            byte[] byteArray = HexStringToByteArray("500003A1260000D4");

            MemoryStream memoryStream = Exchange(new MemoryStream(byteArray));

            if (memoryStream != null)
                return true;
            else
                return false;
        }

        //Waits for data on the serial port.
        private void WaitUntilDone()
        {
            int start = Environment.TickCount;
            int duration = 0;

            do
            {
                Task.Delay(10).Wait(); //Debounce internval

                byte[] result = ReadDynamicConfiguration();
                switch (result[5])
                {
                    case 0x41: // Tag Inventory, Tag DSFID=none
                    case 0x43: // Tag Inventory, Tag DSFID!=None
                        return;
                    //Anything else is an error, exception
                    default:
                        break;
                }

                duration = Environment.TickCount - start;
            }
            while (duration < ReceiveTimeout1 + TimeoutOffset);

            //Error, reached timeout
            throw new TimeoutException($"NFC Timeout: {duration}ms");
        }

        //Reads the dynamic configuration
        private byte[] ReadDynamicConfiguration()
        {
            //Prepare Command
            byte[] byteArray = HexStringToByteArray("5000042E02AD020DDA");

            MemoryStream memoryStream = Exchange(new MemoryStream(byteArray));
            byte[] bArray = memoryStream.ToArray();

            return bArray;
        }
        #endregion

        #region Helper methods        
        private byte MakeXor(byte[] data, int start, int end)
        {
            byte result = 0;
            for (int i = start; i < end; i++)
            {
                result ^= data[i];
            }
            return result;
        }

        //declaring the function AddByteToArray  
        private byte[] AddByteToArray(byte[] bArray, byte newByte)
        {
            byte[] newArray = new byte[bArray.Length + 1];

            //copying user selected array to a new array  
            bArray.CopyTo(newArray, 0);

            //Specifying the place in which the new element is to be inserted  
            newArray[newArray.Length - 1] = newByte;

            return newArray;
        }

        private byte[] HexStringToByteArray(string hex)
        {
            var numChars = hex.Length;
            var bytes = new byte[numChars / 2];

            for (var i = 0; i < numChars; i += 2)
            {
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            }

            return bytes;
        }

        //Removes whitespaces in a string using LINQ, removes all whitespace not only the
        //ending and starting white spaces
        private string RemoveWhitespace(string input)
        {
            return new string(input.ToCharArray()
                .Where(c => !Char.IsWhiteSpace(c))
                .ToArray());
        }
        #endregion
    }

    public class NFC_Neo2_Powerless : INfcPortDriver
    {
        private const int RetryDelay = 50;
        private const int WriteBlockError = 0xF0;

        private IPortDriver _SerialPort = null;
        private MemoryStream _LastResult;

        public string PortName => "RS232/" + _SerialPort.Address;

        /// <summary>
        /// Read-Only, Timeout to first read.
        /// </summary>
        public int ReceiveTimeout1
        {
            get
            {
                return _SerialPort.ReceiveTimeout1;
            }
            set
            {
                _SerialPort.ReceiveTimeout1 = value;
            }
        }
        /// <summary>
        /// Read-Only, Timeout to subsequent reads.
        /// </summary>
        public int ReceiveTimeout2
        {
            get
            {
                return _SerialPort.ReceiveTimeout2;
            }
            set
            {
                _SerialPort.ReceiveTimeout2 = value;
            }
        }

        public int TimeoutOffset
        {
            get => _SerialPort.TimeoutOffset;
            set => _SerialPort.TimeoutOffset = value;
        }

        /// <summary>
        /// Character to trigger receive event, processing of received data, only used in OSAL driver.
        /// </summary>
        public byte ReceiveTrigger { get; set; }

        /// <summary>
        /// Character to terminate data reception, only used in OSAL driver.
        /// </summary>
        public byte ReceiveTerminator { get; set; }

        public string Address
        {
            get
            {
                return _SerialPort.Address;
            }
            set
            {
                _SerialPort.Address = value;
            }
        }
        public string Settings
        {
            get
            {
                return _SerialPort.Settings;
            }

            set
            {
                _SerialPort.Settings = value;
            }
        }
        public bool IsOpen
        {
            get
            {
                return _SerialPort.IsOpen;
            }

        }

        /// <summary>
        /// Transceive direction.
        /// </summary>
        public byte TransceiveDirection { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <exception cref="PortException">Throw PortException when failed to initialze automata node port.</exception>
        public NFC_Neo2_Powerless()
        {
            try
            {
                _SerialPort = new RS232();

                Settings = "115200,n,8,1";

                ReceiveTimeout1 = 800;

                _LastResult = new MemoryStream();
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.UnknownPortError, "NFC-NEO2: Ctor Error, " + ex.Message);
            }
        }

        public bool ReaderAvailable()
        {
            try
            {
                return SendInventory();
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                _SerialPort.Close(0);
            }
        }

        /// <summary>
        /// Write data to peer device
        /// </summary>
        /// <exception cref="PortException">Thrown if an error occurs and the data is not written successfully</exception>
        public void Write(MemoryStream data)
        {
            WriteAsync(data).GetAwaiter().GetResult();
        }
        public async Task WriteAsync(MemoryStream data)
        {
            MemoryStream txData = null;
            if (TransceiveDirection == PowerlessStreamData.ReadDirection)
            {
                txData = PowerlessStreamData.GenerateRead(data);
            }
            else
            {
                txData = PowerlessStreamData.GenerateWrite(data);
            }
            try
            {
                int startTicks = Environment.TickCount;
                int duration = 0;
                WriteResult writeResult;
                do
                {
                    writeResult = WriteAsyncAttempt(txData);
                    if (writeResult.IsWriteError)
                    {
                        await Task.Delay(RetryDelay);
                        SendInventory();
                    }

                    duration = Environment.TickCount - startTicks;
                } while (writeResult.IsWriteError && duration < ReceiveTimeout1 + TimeoutOffset);

                if (writeResult.IsWriteError)
                {
                    throw new PortException(ErrorCode.PortError, 
                        "NFC Error: Writing block error!");
                }

                _LastResult = writeResult.ResultData;
            }
            catch (PortException ex)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "NFC: Write Error, " + ex.Message);
            }
        }

        private WriteResult WriteAsyncAttempt(MemoryStream txData)
        {
            if (!_SerialPort.IsOpen)
            {
                // a powerless reader will be closed automatically when AIP detects NO_FIELD state was held long enough.
                // In this case, we need to re-connect the reader by Inventory command - "030F"
                SendInventory();
            }
            MemoryStream outData = Exchange(txData);
            int code = WriteBlockError;
            if (outData.Length > 0)
            {
                code = outData.ReadByte();
            }

            var isWriteError = code == WriteBlockError;
            return new WriteResult(outData, isWriteError);
        }

        /// <summary>
        /// Read data until a block of data returned.
        /// </summary>
        /// <returns>The reference to read stream.</returns>
        /// <exception cref="PortException">Thrown if an error occurs and reading operations can't be done</exception>
        /// <exception cref="TimeoutException">Thrown if timeout occurs when waiting for read operations to return</exception>
        public MemoryStream Read()
        {
            _LastResult.Position = 6;
            return _LastResult;
        }
        public async Task<MemoryStream> ReadAsync()
        {
            return Read();
        }
        public MemoryStream Read(int count)
        {
            throw new NotSupportedException();
        }
        public async Task<MemoryStream> ReadAsync(int count)
        {
            return _LastResult;
        }

        public void Close(int delay)
        {
            _SerialPort.Close(delay);
        }

        public void SetConfig(string config)
        {
            Settings = config;
        }

        public async Task<bool> CheckPowerAsync()
        {
            MemoryStream data = new MemoryStream();
            data.WriteByte(0x50);
            data.WriteByte(0x00);
            data.WriteByte(0x04);//---(b) Length
            data.WriteByte(0x2E);//---(c) Reader Type
            data.WriteByte(0x02);//---(d) Protocol Type
            data.WriteByte(0xAD);//---(e) Command Code: 1 byte
            data.WriteByte(0x02);//---(f) Data_Length_1
            data.WriteByte(0x02);//---(g) DB_Address
            data.WriteByte(0xD5);//+++(c)
            data.Position = 0;
            var response = Exchange(data);
            var isVccOn = IsVccOn(response);
            Close(0);
            return isVccOn;
        }

        private static bool IsVccOn(MemoryStream response)
        {
            /* RESPONSE DATA format

				+++(a)---7 | 6 5---4 3---2 | 1---0---Header
				- | - - - - -
				+++(b)---7 | 6---0 - - - - - - - - |--Data Length_1
				- | - - - - -
				- | - - - - -
				+++(c)---7 | 6---0 - - - - - - - - |--Data Length_2
				+++(d)---7 | 6---0 - - - - - - - - |--Data Length_3
				- | - - - - -
				+++(e)---7 | 6 5 4---3 | 2---1---0--DB_Address
				- | - - - - -
				+++(f)---7 | 6 5---4 3---2---1 | 0---AIP_OnOff: 0-OFF, 1-ON
				- | - - - - -
				+++(g)---7---6 5---4 | 3 2---1 0--Sensor_State
				- | - - - - -
				+++(h)---7 | 6 5---4 3---2 | 1---0--Current_Supply: 0-Battery, 1-VCC
				- | - - - - -
				(I)---Data--------...---------(p)
				- | - - - - -
				(Q)--Data--Checksum--XOR
				- | - - - - -
			*/
            var bytes = response.ToArray();
            var status = bytes[5];
            var vccOn = status & 0b00001000;
            return vccOn != 0;
        }

        private MemoryStream Exchange(MemoryStream data)
        {
            _SerialPort.Write(data);

            MemoryStream hRead = _SerialPort.Read(4); //Header bytes

            //REreading the header bytes
            int start = hRead.ReadByte();
            int lenHigh = hRead.ReadByte();
            int lenLow = hRead.ReadByte();
            int type = hRead.ReadByte();

            MemoryStream dRead = _SerialPort.Read(lenHigh * 256 + lenLow + 1); //Read remaining bytes

            MemoryStream ret = new MemoryStream();
            hRead.Position = 0;
            hRead.CopyTo(ret);

            dRead.Position = 0;
            dRead.CopyTo(ret);

            ret.Position = 0;

            return ret;
        }

        //Sends an inventory command packet synchronously
        //and gets the result
        private bool SendInventory()
        {
            MemoryStream stream = new MemoryStream();

            stream.WriteByte(0x50);
            stream.WriteByte(0x00);
            stream.WriteByte(0x03); //---(b) Length
            stream.WriteByte(0xA1);//---(c) Reader Type
            stream.WriteByte(0x26);//---(d) Protocol Type
            stream.WriteByte(0x00);//---(e) Command Code
            stream.WriteByte(0x00);//---(f) Data_Length_1
            stream.WriteByte(0xD4);//+++(h) Checksum
            stream.Position = 0;
            MemoryStream memoryStream = Exchange(stream);

            if (memoryStream != null)
                return true;
            else
                return false;
        }
    }

    public class WriteResult
    {
        public MemoryStream ResultData { get; }
        public bool IsWriteError { get; }

        public WriteResult(MemoryStream resultData, bool isWritingError)
        {
            ResultData = resultData;
            IsWriteError = isWritingError;
        }
    }
    public class PowerlessStreamData
    {
        public const byte ReadDirection = 0x01;
        public const byte WriteDirection = 0x02;

        private static readonly byte[] ReadHeader = { 0x50, 0x00, 0x03, 0xa3, 0x02 };
        private static readonly byte[] WriteHeader = { 0x50, 0x00, 0x07, 0xa4, 0x02 };

        public static MemoryStream Generate(MemoryStream data)
        {
            data.Position = 0;
            byte[] header = GetSpecificHeader(data);
            var stream = new MemoryStream();
            stream.Write(header, 0, header.Length);
            byte[] payload = GetPayload(data);
            stream.Write(payload, 0, payload.Length);
            AppendCrc(stream);

            return stream;
        }

        public static MemoryStream GenerateRead(MemoryStream data)
        {
            return Generate(data, ReadHeader);
        }

        public static MemoryStream GenerateWrite(MemoryStream data)
        {
            return Generate(data, WriteHeader);
        }

        private static MemoryStream Generate(MemoryStream data, byte[] header)
        {
            data.Position = 0;
            var stream = new MemoryStream();
            stream.Write(header, 0, header.Length);
            var contents = data.ToArray();
            stream.Write(contents, 0, contents.Length);
            AppendCrc(stream);
            return stream;
        }
        private static byte[] GetSpecificHeader(MemoryStream data)
        {
            var region = data.ReadByte();
            var specificHeader = region == ReadDirection ? ReadHeader : WriteHeader;
            return specificHeader;
        }
        private static byte[] GetPayload(MemoryStream data)
        {
            return data.ToArray().Skip(1).ToArray();
        }
        private static void AppendCrc(MemoryStream data)
        {
            byte crc = CalcCrc(data.ToArray());
            data.WriteByte(crc);
        }

        private static byte CalcCrc(byte[] data)
        {
            byte result = 0;
            for (int i = 0; i < data.Length; i++)
            {
                result ^= data[i];
            }
            return result;
        }
    }
}
