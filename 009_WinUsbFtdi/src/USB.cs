/*
 * Drives an FTDI USB serial adapter through native ftd2xx.dll calls behind the IPortDriver
 * interface. The port is chosen by an address string, either a numeric location ID or "SN_"
 * followed by a serial number. Every public Read and Write first calls Open. Open cancels any
 * pending delayed close, opens the device only if needed and applies Settings. Close(delay) either
 * closes at once or arms a one-shot timer. Reads poll the receive queue until bytes arrive, then
 * keep the bytes from a trigger byte up to a terminator byte. Native status failures become
 * IOException, which the public methods wrap in PortException. The static enumeration methods
 * produce address strings in the same form that SetAddress accepts.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;

namespace WinUsbFtdi
{
    public class USB : IPortDriver
    {
        /// <summary>
        /// Open modes for FT_OpenEx. OpenPort passes either a location number cast to a pointer or
        /// a pointer to an unmanaged ANSI serial string, together with the matching mode.
        /// </summary>
        private static readonly uint FT_OPEN_BY_SERIAL_NUMBER = 0x00000001;
        private static readonly uint FT_OPEN_BY_DESCRIPTION = 0x00000002;
        private static readonly uint FT_OPEN_BY_LOCATION = 0x00000004;

        /// <summary>
        /// Purge masks. WriteBytes purges only the receive side, just before each write.
        /// </summary>
        private static readonly uint FT_PURGE_RX = 1;
        private static readonly uint FT_PURGE_TX = 2;

        private static readonly uint FT_FLOW_NONE = 0x0000;

        /// <summary>
        /// Parity codes passed to FT_SetDataCharacteristics. SetConfig selects them from the
        /// single-letter tokens n, e, o, m and s.
        /// </summary>
        private static readonly byte FT_PARITY_NONE = 0;
        private static readonly byte FT_PARITY_ODD = 1;
        private static readonly byte FT_PARITY_EVEN = 2;
        private static readonly byte FT_PARITY_MARK = 3;
        private static readonly byte FT_PARITY_SPACE = 4;

        private static readonly byte FT_BITS_8 = 8;
        private static readonly byte FT_BITS_7 = 7;

        /// <summary>
        /// SetConfig maps the token "1" to 0 and the token "2" to 2.
        /// </summary>
        private static readonly byte FT_STOP_BITS_1 = 0;
        private static readonly byte FT_STOP_BITS_2 = 2;

        /// <summary>
        /// One entry per device, filled by GetDeviceInfoList. The strings are decoded only up to
        /// the first zero byte of the native buffers.
        /// </summary>
        public class FT_DEVICE_INFO
        {
            public uint Flags { get; set; }
            public FT_DEVICE Type { get; set; }
            public uint ID { get; set; }
            public uint LocId { get; set; }
            public string SerialNumber { get; set; } = "";
            public string Description { get; set; } = "";
            public nint FtHandle { get; set; }
        }

        /// <summary>
        /// GetDeviceInfoList casts the raw native type number to this enum, so a number past the
        /// last member gives an unnamed value.
        /// </summary>
        public enum FT_DEVICE : uint
        {
            FT_DEVICE_232BM,
            FT_DEVICE_232AM,
            FT_DEVICE_100AX,
            FT_DEVICE_UNKNOWN,
            FT_DEVICE_2232C,
            FT_DEVICE_232R,
            FT_DEVICE_2232H,
            FT_DEVICE_4232H,
            FT_DEVICE_232H,
            FT_DEVICE_X_SERIES
        }

        /// <summary>
        /// Each member's value is its position in the list, so the order must stay fixed. Native
        /// return codes are compared with these values as ints, and CheckThrowFTStatus uses the
        /// member name as the exception message.
        /// </summary>
        public enum FT_STATUS : uint
        {
            FT_OK, FT_INVALID_HANDLE, FT_DEVICE_NOT_FOUND, FT_DEVICE_NOT_OPENED,
            FT_IO_ERROR, FT_INSUFFICIENT_RESOURCES, FT_INVALID_PARAMETER, FT_INVALID_BAUD_RATE,
            FT_DEVICE_NOT_OPENED_FOR_ERASE, FT_DEVICE_NOT_OPENED_FOR_WRITE, FT_FAILED_TO_WRITE_DEVICE,
            FT_EEPROM_READ_FAILED, FT_EEPROM_WRITE_FAILED, FT_EEPROM_ERASE_FAILED,
            FT_EEPROM_NOT_PRESENT, FT_EEPROM_NOT_PROGRAMMED, FT_INVALID_ARGS,
            FT_NOT_SUPPORTED, FT_OTHER_ERROR
        };

        /* Port identification */
        private int? _PortLocationID; // Port number. When this is set, _PortSerial is discarded. _PortLocationID has higher priority
        private string? _PortSerial; // Serial number. When _PortLocationID is not assigned, _PortSerial is used for port identification

        /// <summary>
        /// Zero means closed. IsOpen, SetConfig, ReadAvailable, WriteBytes and ReadBytes all test
        /// it, and FT_OpenEx writes the new handle into it by ref.
        /// </summary>
        private nint _FtHandle; // FT232 port handle

        /// <summary>
        /// This single timer serves only the deferred close. Open disarms it, and Close with a
        /// positive delay arms it one-shot.
        /// </summary>
        private Timer _CloseTimer;

        [DllImport("ftd2xx.dll", EntryPoint = "FT_CreateDeviceInfoList")]
        private static extern int FT_CreateDeviceInfoList(ref int lpdwNumDevs);

        /// <summary>
        /// The caller supplies fixed byte buffers for the serial number and the description, 16 and
        /// 64 bytes in GetDeviceInfoList.
        /// </summary>
        [DllImport("ftd2xx.dll", EntryPoint = "FT_GetDeviceInfoDetail")]
        private static extern int FT_GetDeviceInfoDetail(int dwIndex, ref uint lpdwFlags, ref uint lpdwType, ref uint lpdwID,
            ref uint lpdwLocId, byte[] pcSerialNumber, byte[] pcDescription, ref nint FT_HANDLE);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_OpenEx")]
        private static extern int FT_OpenEx(nint openArgs, uint openMode, ref nint FT_HANDLE);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_Close")]
        private static extern int FT_Close(nint ftHandle);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_SetBaudRate")]
        private static extern int FT_SetBaudRate(nint ftHandle, int baudrate);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_SetDataCharacteristics")]
        private static extern int FT_SetDataCharacteristics(nint ftHandle, byte length, byte stopBits, byte parity);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_SetFlowControl")]
        private static extern int FT_SetFlowControl(nint ftHandle, uint mode, byte xon, byte xoff);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_Purge")]
        private static extern int FT_Purge(nint ftHandle, uint mask);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_SetTimeouts")]
        private static extern int FT_SetTimeouts(nint ftHandle, uint readTo, uint writeTo);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_Write")]
        private static extern int FT_Write(nint ftHandle, byte[] data, int length, ref int writeCount);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_Read")]
        private static extern int FT_Read(nint ftHandle, byte[] data, int length, ref int readCount);

        [DllImport("ftd2xx.dll", EntryPoint = "FT_GetQueueStatus")]
        private static extern int FT_GetQueueStatus(nint ftHandle, ref int availableCount);

        /// <summary>
        /// For example "USB/1234" for a location ID, or "USB/???" while no address is set.
        /// </summary>
        public string PortName => "USB/" + Address;

        /// <summary>
        /// ReceiveTimeout1 plus TimeoutOffset bounds the first wait in ReadAvailable and every
        /// ReadBytes call. ReceiveTimeout2 bounds each later wait in ReadAvailable. ReceiveTimeout2
        /// defaults to 0, so those waits end as soon as Environment.TickCount moves past the start.
        /// </summary>
        public int ReceiveTimeout1 { get; set; }
        public int ReceiveTimeout2 { get; set; }
        public int TimeoutOffset { get; set; }
        /// <summary>
        /// A trigger of 0 keeps every byte. Any other value drops the bytes received before its
        /// first occurrence.
        /// </summary>
        public byte ReceiveTrigger { get; set; }
        /// <summary>
        /// A terminator of 0 disables terminator detection. Any other value ends ReadAvailable at
        /// that byte, and the byte itself is included.
        /// </summary>
        public byte ReceiveTerminator { get; set; }

        public bool IsOpen => _FtHandle != IntPtr.Zero;

        /// <summary>
        /// The value round-trips through SetAddress and GetAddress. Setting "SN_X" reads back as
        /// "SN_X", and setting "0042" reads back as "42".
        /// </summary>
        public string Address
        {
            get => GetAddress();
            set => SetAddress(value);
        }

        public string Settings { get; set; } = "";

        /// <summary>
        /// The defaults are a 500 ms first timeout, 19200 baud with 8N1, terminator 13 (carriage
        /// return) and trigger 123 ('{').
        /// </summary>
        public USB()
        {
            _FtHandle = IntPtr.Zero;
            ReceiveTimeout1 = 500;
            Settings = "19200,n,8,1";
            ReceiveTerminator = 13;
            ReceiveTrigger = 123;
            _CloseTimer = new(CloseTimerElapsed); // Setup port close timer
        }

        /// <summary>
        /// "SN_A1" sets the serial to "A1" and clears the location. "42" sets location 42 and
        /// clears the serial. Null or any other text leaves both fields unchanged, because the
        /// null-conditional StartsWith is not true and int.TryParse fails.
        /// </summary>
        private void SetAddress(string addr)
        {
            int num = 0;
            if (addr?.StartsWith("SN_") == true)
            {
                _PortSerial = addr.Substring(3);
                _PortLocationID = null;
                return;
            }

            if (int.TryParse(addr, out num))
            {
                _PortLocationID = num;
                _PortSerial = null;
            }
        }

        /// <summary>
        /// The location ID wins when both fields are set. "???" is returned only when neither is
        /// set.
        /// </summary>
        private string GetAddress()
        {
            if (_PortLocationID != null)
            {
                return _PortLocationID.Value.ToString();
            }
            if (_PortSerial != null)
            {
                return string.Format("SN_{0}", _PortSerial);
            }
            return "???";
        }

        /// <summary>
        /// The port stays open after the write, and closing it is left to Close. An IOException
        /// from a failed native status is rewrapped here as PortException with PortError.
        /// </summary>
        public void Write(MemoryStream data)
        {
            try
            {
                Open();
                WriteBytes(data.ToArray());
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception e)
            {
                throw new PortException(ErrorCode.PortError, "USB: Write Error, " + e.Message);
            }
        }
        /// <summary>
        /// Runs the synchronous Write on the thread pool, so its exceptions surface through the
        /// returned task.
        /// </summary>
        public Task WriteAsync(MemoryStream data)
        {
            return Task.Run(() => Write(data));
        }

        /// <summary>
        /// The stream is rewound to position 0 so the caller reads from the start. A
        /// TimeoutException from ReadAvailable reaches the caller as PortException with PortError,
        /// not with Timeout.
        /// </summary>
        public MemoryStream Read()
        {
            try
            {
                Open();
                var ms = ReadAvailable();
                ms.Position = 0;
                return ms;
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception e)
            {
                throw new PortException(ErrorCode.PortError, "USB: Read Error, " + e.Message);
            }
        }
        public Task<MemoryStream> ReadAsync()
        {
            return Task.Run(() => Read());
        }
        /// <summary>
        /// Returns exactly count bytes. A short read raises PortException with ErrorCode.Timeout
        /// from ReadBytes, and that exception passes through the first catch unchanged.
        /// </summary>
        public MemoryStream Read(int count)
        {
            try
            {
                Open();
                return new MemoryStream(ReadBytes(count));
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception e)
            {
                throw new PortException(ErrorCode.PortError, "USB: Read Error, " + e.Message);
            }
        }
        public Task<MemoryStream> ReadAsync(int count)
        {
            return Task.Run(() => Read(count));
        }

        //Open communication port threadsafe
        public void Open()
        {
            _CloseTimer.Change(Timeout.Infinite, Timeout.Infinite); // Port is in use again, drop any pending delayed close
            // This check runs after the timer is disarmed, so a failed Open still cancels a
            // pending close.
            if (_PortLocationID == null && _PortSerial == null)
            {
                throw new PortException(ErrorCode.PortError, "USB: Port not defined");
            }

            if (!IsOpen)
            {
                // OpenPort returns the raw native status. FT_DEVICE_NOT_OPENED gets one retry
                // after 25 ms, and a second such result becomes -1 so it falls into the generic
                // error below.
                int status = OpenPort();
                if (status == (int)FT_STATUS.FT_DEVICE_NOT_OPENED)
                {
                    // Retry once after a short delay when the device reports FT_DEVICE_NOT_OPENED
                    Task.Delay(25).Wait();
                    status = OpenPort();
                    if (status == (int)FT_STATUS.FT_DEVICE_NOT_OPENED)
                    {
                        status = -1;
                    }
                }
                if (status != 0)
                {
                    // Clearing the handle keeps IsOpen false after any failed open.
                    _FtHandle = IntPtr.Zero;
                    throw new PortException(ErrorCode.PortError, "USB: Port open error");
                }

                // Settings are applied once per open. A later change to Settings takes effect on
                // the next open or on an explicit SetConfig call.
                SetConfig(Settings);
            }
        }
        /// <summary>
        /// Open has already ensured that at least one of the two address fields is set. The
        /// location ID takes priority. The serial is copied to unmanaged ANSI memory only for the
        /// duration of the call, and the finally block frees it even if the call throws.
        /// </summary>
        private int OpenPort()
        {
            if (_PortLocationID.HasValue)
            {
                return FT_OpenEx(new IntPtr(_PortLocationID.Value), FT_OPEN_BY_LOCATION, ref _FtHandle);
            }
            else
            {
                nint serialPtr = Marshal.StringToHGlobalAnsi(_PortSerial);
                try
                {
                    return FT_OpenEx(serialPtr, FT_OPEN_BY_SERIAL_NUMBER, ref _FtHandle);
                }
                finally
                {
                    Marshal.FreeHGlobal(serialPtr);
                }
            }
        }

        /// <summary>
        /// With a positive delay the port stays open until the timer fires. Any Open before then
        /// disarms the timer, so a burst of transfers reuses one open handle. A delay of zero or
        /// less closes at once.
        /// </summary>
        public void Close(int delay)
        {
            if (delay > 0)
            {
                _CloseTimer.Change(delay, Timeout.Infinite);
            }
            else
            {
                InternalClose();
            }
        }

        //Close communication port threadsafe, delay closing when needed...
        private void CloseTimerElapsed(object? state)
        {
            _CloseTimer.Change(Timeout.Infinite, Timeout.Infinite);
            InternalClose();
        }

        private void InternalClose()
        {
            // Closing twice is harmless, because the handle is zeroed after the first close.
            if (_FtHandle != IntPtr.Zero)
            {
                // Already open
                FT_Close(_FtHandle);
                _FtHandle = IntPtr.Zero;
            }

        }

        /// <summary>
        /// Does nothing while closed. Tokens are compared exactly, case-sensitively and without
        /// trimming, and unknown tokens are ignored. For "9600,e,7,2" the result is 9600 baud, even
        /// parity, 7 data bits and 2 stop bits. For "" or "abc" the result is 19200 baud with 8N1.
        /// The first token is also scanned by the loop, so a baud field of exactly "1", "2", "7" or
        /// "8" changes the stop bits or data bits as well.
        /// </summary>
        public void SetConfig(string config)
        {
            if (_FtHandle == IntPtr.Zero)
            {
                return;
            }

            string[] configParams = config.Split(',');
            int baudrate = TryParseIntDef(configParams[0], 19200);

            byte parity = FT_PARITY_NONE;
            byte stopBits = FT_STOP_BITS_1;
            byte bits = FT_BITS_8;
            foreach (string param in configParams)
            {
                if (param == "n")
                {
                    parity = FT_PARITY_NONE;
                }
                if (param == "e")
                {
                    parity = FT_PARITY_EVEN;
                }
                if (param == "o")
                {
                    parity = FT_PARITY_ODD;
                }
                if (param == "m")
                {
                    parity = FT_PARITY_MARK;
                }
                if (param == "s")
                {
                    parity = FT_PARITY_SPACE;
                }
                if (param == "7")
                {
                    bits = FT_BITS_7;
                }
                if (param == "8")
                {
                    bits = FT_BITS_8;
                }
                if (param == "1")
                {
                    stopBits = FT_STOP_BITS_1;
                }
                if (param == "2")
                {
                    stopBits = FT_STOP_BITS_2;
                }
            }

            FT_SetBaudRate(_FtHandle, baudrate);
            FT_SetDataCharacteristics(_FtHandle, bits, stopBits, parity);
            FT_SetFlowControl(_FtHandle, FT_FLOW_NONE, 0, 0);
        }

        /// <summary>
        /// Null or empty input returns def. Otherwise the input is trimmed, so " 9600 " parses as
        /// 9600 and "96k" falls back to def.
        /// </summary>
        private int TryParseIntDef(string str, int def)
        {
            if (string.IsNullOrEmpty(str))
            {
                return def;
            }

            string scanStr = str.Trim();

            int vali = 0;
            if (int.TryParse(scanStr, out vali))
            {
                return vali;
            }
            return def;
        }

        //Reading data from port - read all available...
        public MemoryStream ReadAvailable()
        {
            // For example, with trigger 123 and terminator 13, chunks "xx{AB" and then "C\r" yield
            // "{ABC\r". Bytes after the terminator in the same chunk have already been taken from
            // the device and are dropped.
            MemoryStream res = new();

            // Returns an empty stream rather than throwing while closed. Read calls Open first, so
            // this applies only to direct callers.
            if (_FtHandle == IntPtr.Zero)
            {
                return res;
            }

            bool terminatorFound = false;
            bool isStarted = false;
            int readTimeout = ReceiveTimeout1 + TimeoutOffset;

            while (!terminatorFound)
            {
                int available = WaitAvailable(readTimeout);
                if (available > 0)
                {
                    var buf = ReadBytes(available);
                    // The shorter timeout applies from the first chunk on, even if that chunk held
                    // no trigger byte.
                    readTimeout = ReceiveTimeout2;

                    foreach (int b in buf)
                    {
                        if (ReceiveTrigger == 0 || b == ReceiveTrigger || isStarted)
                        {
                            isStarted = true; //Start of response found
                            res.WriteByte((byte)b);
                            if (ReceiveTerminator > 0)
                            {
                                if (b == ReceiveTerminator)
                                {
                                    terminatorFound = true;
                                    break;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // A wait that times out after the trigger ends the read with partial data.
                    // This is also the only way out when the terminator is 0. A wait that times
                    // out before the trigger throws, even if non-trigger bytes were received and
                    // dropped.
                    if (isStarted)
                    {
                        break; //Return whatever we have so far...
                    }
                    throw new TimeoutException("USB: Receive timeout error");
                }
            }
            return res;
        }

        //Wait until something is present in the communication port's output buffer...
        private int WaitAvailable(int timeout)
        {
            // Polls the receive queue about every millisecond. It returns the queued byte count as
            // soon as that count is positive, or the last count, normally 0, once the timeout
            // passes. At least one poll always runs.
            int tm = Environment.TickCount;
            int availableCount = 0;
            do
            {
                FT_GetQueueStatus(_FtHandle, ref availableCount);
                if (availableCount < 1)
                {
                    Task.Delay(1).Wait();//Check again in 1ms
                }
            } while (availableCount < 1 && !TimedOut(tm, timeout));
            return availableCount;
        }

        //Timeout on given period starting from startTicks
        private bool TimedOut(int startTicks, double timeoutMs)
        {
            // The subtraction is done in int. In the default unchecked context the elapsed time
            // stays correct when Environment.TickCount wraps, as long as the interval is under
            // about 24.9 days.
            var diff = Environment.TickCount - startTicks;
            return diff > timeoutMs;
        }

        //Write bytes to serial port
        public int WriteBytes(byte[] data)
        {
            // Returns -1 while closed. Otherwise it returns the byte count reported by FT_Write,
            // and any non-OK status throws IOException.
            if (_FtHandle == IntPtr.Zero)
            {
                return -1;
            }

            // Purging the receive side first discards stale incoming bytes, so a following read
            // sees only what arrives after this write.
            FT_Purge(_FtHandle, FT_PURGE_RX);

            int writeCount = 0;
            CheckThrowFTStatus(FT_Write(_FtHandle, data, data.Length, ref writeCount));

            return writeCount;
        }

        //Read N bytes from serial port with timeout
        private byte[] ReadBytes(int count)
        {
            // A closed handle makes the inner call return -1, which is also less than count, so it
            // too is reported as a read timeout.
            byte[] ret = new byte[count];
            var read = ReadBytes(count, ref ret, ReceiveTimeout1 + TimeoutOffset);
            if (read < count)
            {
                throw new PortException(ErrorCode.Timeout, "USB: Read Timeout");
            }
            return ret;
        }

        private int ReadBytes(int length, ref byte[] data, int timeout)
        {
            if (_FtHandle == IntPtr.Zero)
            {
                return -1;
            }

            // The read timeout is reprogrammed on every call. The write timeout is fixed at 500
            // ms.
            FT_SetTimeouts(_FtHandle, (uint)timeout, 500);
            int readCount = 0;
            CheckThrowFTStatus(FT_Read(_FtHandle, data, length, ref readCount));
            return readCount;
        }

        //Try discover number of available FTDI ports
        public static List<string> GetPortNames()
        {
            // Each string is in the form SetAddress accepts. A nonzero location ID is preferred,
            // otherwise "SN_" plus the serial is used, and a device with neither is left out.
            var ret1 = new List<string>();
            var infoRaw = GetDeviceInfoList();

            //Get all low level ports for GUI / enumeration
            foreach (var inf in infoRaw)
            {
                if (inf.LocId != 0)
                {
                    ret1.Add(inf.LocId.ToString());
                }
                else if (!string.IsNullOrEmpty(inf.SerialNumber))
                {
                    ret1.Add(string.Format("SN_{0}", inf.SerialNumber));
                }
            }

            return ret1;
        }

        public static List<FT_DEVICE_INFO> GetDeviceInfoList()
        {
            // Returns an empty list when enumeration fails or finds no devices. A device whose
            // detail call fails is skipped. Any exception, such as DllNotFoundException when
            // ftd2xx.dll cannot be loaded, ends the scan and returns the entries gathered so far.
            List<FT_DEVICE_INFO> usbDevices = new();
            try
            {
                int deviceCount = -1;

                if (FT_CreateDeviceInfoList(ref deviceCount) != (int)FT_STATUS.FT_OK || deviceCount <= 0)
                {
                    return usbDevices;
                }

                for (int index = 0; index < deviceCount; index++)
                {
                    uint flags = 0;
                    uint type = 0;
                    uint id = 0;
                    uint locId = 0;
                    nint ftHande = nint.Zero;

                    var sn = new byte[16];//SerialNumber
                    var descr = new byte[64];

                    var status = FT_GetDeviceInfoDetail(index, ref flags, ref type, ref id, ref locId, sn, descr, ref ftHande);
                    if (status == (int)FT_STATUS.FT_OK)
                    {
                        int snEndIndex = Array.IndexOf(sn, (byte)0); // Find the index of the null terminator
                        int descrEndIndex = Array.IndexOf(descr, (byte)0); // Find the index of the null terminator
                        if (snEndIndex == -1) snEndIndex = sn.Length; // If no null terminator is found, take the whole array
                        if (descrEndIndex == -1) descrEndIndex = descr.Length; // If no null terminator is found, take the whole array
                        var item = new FT_DEVICE_INFO
                        {
                            Flags = flags,
                            Type = (FT_DEVICE)type,
                            ID = id,
                            LocId = locId,
                            SerialNumber = System.Text.Encoding.UTF8.GetString(sn, 0, snEndIndex),
                            Description = System.Text.Encoding.UTF8.GetString(descr, 0, descrEndIndex),
                            FtHandle = ftHande,
                        };
                        usbDevices.Add(item);
                    }
                }
            }
            catch (Exception)
            {
            }

            return usbDevices;
        }

        private static void CheckThrowFTStatus(int status)
        {
            // The int is reinterpreted through uint. A code outside the enum produces its number
            // as the message text instead of a name.
            FT_STATUS sts = (FT_STATUS)(uint)status;
            if (sts != FT_STATUS.FT_OK)
            {
                throw new IOException(sts.ToString());
            }
        }
    }
}
