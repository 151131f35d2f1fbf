namespace NfcDriverNeo2
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Concurrent;
    using System.Diagnostics;
    using System.IO;
    using System.Threading;
    using System.Linq;
    using System.Threading.Tasks;
    using AltaTix.Interfaces.Classes;
    using AltaTix.Interfaces.Enums;
    using AltaTix.Interfaces.Interface;

    /// <summary>
    /// Class <c>RS232</c> provides handling of data exchange between PC and a reader.
    /// </summary>
    public class RS232 : IPortDriver
    {
        #region Data

        private const int SerialPortOpenTimeOut = 500;
        private const int SerialPortReadTimeOut = 500;
        private const int SerialPortWriteTimeOut = 500;

        private readonly System.IO.Ports.SerialPort _SerialPort;

        private readonly Timer _CloseTimer;

        #endregion

        #region PortDriver

        /// <summary>
        /// Gets the name of port.
        /// </summary>
        /// <value>
        /// The name of the port.
        /// </value>
        public string PortName => ("RS232/" + this.Address);

        /// <summary>
        /// Gets or sets the address.
        /// </summary>
        /// <value>
        /// The address.
        /// </value>
        public string Address { get; set; } = "";

        /// <summary>
        /// Gets or sets the receive timeout1.
        /// </summary>
        /// <value>
        /// The receive timeout1.
        /// </value>
        public int ReceiveTimeout1 { get; set; }

        /// <summary>
        /// Gets or sets the receive timeout2.
        /// </summary>
        /// <value>
        /// The receive timeout2.
        /// </value>
        public int ReceiveTimeout2 { get; set; }

        /// <summary>
        /// Gets or sets the timeout offset.
        /// </summary>
        /// <value>
        /// The timeout offset.
        /// </value>
        public int TimeoutOffset { get; set; }

        /// <summary>
        /// Gets or sets the receive trigger.
        /// </summary>
        /// <value>
        /// The receive trigger.
        /// </value>
        public byte ReceiveTrigger { get; set; }

        /// <summary>
        /// Gets or sets the receive terminator.
        /// </summary>
        /// <value>
        /// The receive terminator.
        /// </value>
        public byte ReceiveTerminator { get; set; }

        /// <summary>
        /// Gets or sets the settings.
        /// </summary>
        /// <value>
        /// The settings.
        /// </value>
        public string Settings { get; set; }

        /// <summary>
        /// Is the connection open?
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is open; otherwise, <c>false</c>.
        /// </value>
        public bool IsOpen { get; private set; }

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="RS232"/> class.
        /// </summary>
        /// <exception cref="PortException"></exception>
        public RS232()
        {
            try
            {
                this.ReceiveTimeout1 = RS232.SerialPortReadTimeOut;
                this.Settings = "19200,n,8,1";
                this.ReceiveTerminator = 0x0D;
                this.ReceiveTrigger = 0x7b;
                this._SerialPort = new System.IO.Ports.SerialPort();
                this._CloseTimer = new Timer(this.CloseTimerElapsed);
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.UnknownPortError, "RS232: Ctor Error, " + ex.Message);
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Gets the port names.
        /// </summary>
        /// <returns>A list of COM-port names.</returns>
        /// <exception cref="PortException"></exception>
        public static List<string> GetPortNames()
        {
            try
            {
                string[] names = System.IO.Ports.SerialPort.GetPortNames();
                return new List<string>(names);
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.UnknownPortError, "RS232: GetPortAdresses Error, " + ex.Message);
            }
        }

        /// <summary>
        /// Writes the specified data.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <exception cref="PortException"></exception>
        public void Write(MemoryStream data)
        {
            try
            {
                if (!this.Open())
                {
                    throw new PortException(ErrorCode.PortError, "RS232: Port Open Error - Write");
                }

                this._SerialPort.DiscardInBuffer();
                byte[] buffer = data.ToArray();
                this._SerialPort.Write(buffer, 0, buffer.Length);
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "RS232: Write Error, " + ex.Message);
            }
        }

        /// <summary>
        /// Writes the data (async).
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns>Task.</returns>
        public Task WriteAsync(MemoryStream data)
        {
            return Task.Run(() => this.Write(data));
        }

        /// <summary>
        /// Reads this instance.
        /// </summary>
        /// <returns>MemoryStream.</returns>
        /// <exception cref="PortException"></exception>
        public MemoryStream Read()
        {
            try
            {
                if (!this.Open())
                {
                    throw new PortException(ErrorCode.PortError, "RS232: Port Open Error - Read");
                }

                MemoryStream returnData = this.ReadAvailable();
                returnData.Position = 0;

                return returnData;
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "RS232: Read Error, " + ex.Message);
            }
        }

        /// <summary>
        /// Reads the specified data. asynchronous.
        /// </summary>
        /// <returns>Task&lt;MemoryStream&gt;.</returns>
        public Task<MemoryStream> ReadAsync()
        {
            return Task.Run(() => this.Read());
        }

        /// <summary>
        /// Reads the specified count.
        /// </summary>
        /// <param name="count">The count.</param>
        /// <returns>MemoryStream.</returns>
        /// <exception cref="PortException"></exception>
        public MemoryStream Read(int count)
        {
            try
            {
                if (!this.Open())
                {
                    throw new PortException(ErrorCode.PortError, $"RS232: Port Open Error - Read(count = {count})");
                }

                byte[] buffer = this.ReadBytes(count);

                return new MemoryStream(buffer);
            }
            catch (PortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "RS232: Read Error, " + ex.Message);
            }
        }

        /// <summary>
        /// Reads the specified count. Async.
        /// </summary>
        /// <param name="count">The count.</param>
        /// <returns>Task&lt;MemoryStream&gt;.</returns>
        public Task<MemoryStream> ReadAsync(int count)
        {
            return Task.Run(() => this.Read(count));
        }

        /// <summary>
        /// Reads the available data.
        /// </summary>
        /// <returns>MemoryStream.</returns>
        public MemoryStream ReadAvailable()
        {
            // Read all available data
            MemoryStream returnData = new MemoryStream();

            if (this.IsOpen == false)
            {
                return returnData;
            }

            bool end = false;
            bool startTrigger = false;
            int timeout = this.ReceiveTimeout1 + this.TimeoutOffset;

            while (end == false)
            {
                int available = this.WaitAvailable(timeout);
                if (available <= 0)
                {
                    // Timeout
                    if (!startTrigger)
                    {
                        throw new TimeoutException("RS232: Receive timeout error");
                    }
                    break;
                }

                byte[] buffer = this.ReadBytes(available);

                timeout = this.ReceiveTimeout2;

                // Check the received data
                foreach (byte data in buffer)
                {
                    if ((this.ReceiveTrigger == 0 || (data == this.ReceiveTrigger)) || startTrigger)
                    {
                        startTrigger = true;
                        returnData.WriteByte(data);
                        if (this.ReceiveTerminator <= 0 || data != this.ReceiveTerminator)
                        {
                            continue;
                        }

                        end = true;
                        break;
                    }
                }
            }

            return returnData;
        }

        private int WaitAvailable(int timeout)
        {
            int startTicks = Environment.TickCount;

            // Wait untill the data is available
            int available;
            do
            {
                available = _SerialPort.BytesToRead;
                // Delay some (to prevent SerialPort spin lock)
                if (available < 1)
                {
                    Task.Delay(1).Wait();
                }
            } while (available < 1 && TimedOut(startTicks, timeout) == false);
            return available;
        }

        private bool TimedOut(int startTicks, double timeoutMs)
        {
            int elapsedTicks = Environment.TickCount - startTicks;
            return elapsedTicks > timeoutMs;
        }

        /// <summary>
        /// Reads the specified number of bytes from the receive buffer.
        /// </summary>
        /// <param name="count">The length of the byte-array.</param>
        /// <exception cref="PortException"></exception>
        private byte[] ReadBytes(int count)
        {
            byte[] byteArray = new byte[count];
            int result = this.ReadBytes(count, ref byteArray, this.ReceiveTimeout1 + this.TimeoutOffset);

            if (result < count)
            {
                throw new PortException(ErrorCode.Timeout, "RS232: Read Timeout");
            }

            return byteArray;
        }
        /// <summary>
        /// Reads the specified number of bytes from the port, or returns -1 if the method times out.
        /// </summary>
        /// <param name="length">The number of bytes to read from the port.</param>
        /// <param name="data">The buffer which will be filled with the received bytes.</param>
        /// <param name="timeout">The timeout.</param>
        private int ReadBytes(int length, ref byte[] data, int timeout)
        {
            int startTicks = Environment.TickCount;
            while (true)
            {
                if (Environment.TickCount - startTicks > timeout)
                {
                    return -1;
                }

                if (this._SerialPort.BytesToRead >= length)
                {
                    // This "extra logic" makes sure that the number of bytes read is always the length
                    // Workaround for buggy USB or Bluetooth virtual COM ports
                    int readBytes = this._SerialPort.Read(data, 0, length);
                    while (readBytes < length)
                    {
                        Thread.Sleep(5);
                        readBytes += this._SerialPort.Read(data, readBytes, length - readBytes);
                    }
                    return readBytes;
                }
            }
        }

        /// <summary>
        /// Opens this instance.
        /// </summary>
        /// <returns>System.Boolean.</returns>
        /// <exception cref="PortException"></exception>
        private bool Open()
        {
            try
            {
                // Open port, if not opened yet, only then overwrite settings.
                if (false == this.IsOpen)
                {
                    string[] address = this.Settings.Split(',');

                    if (System.IO.Ports.SerialPort.GetPortNames().Contains(this.Address))
                    {
                        this._SerialPort.PortName = this.Address;
                        this._SerialPort.BaudRate = int.Parse(address[0]);
                        this._SerialPort.Parity = GetParity(address[1][0]);
                        this._SerialPort.DataBits = int.Parse(address[2]);
                        this._SerialPort.StopBits = (System.IO.Ports.StopBits)int.Parse(address[3]);
                        this._SerialPort.Handshake = System.IO.Ports.Handshake.None;
                        this._SerialPort.DtrEnable = false;
                        this._SerialPort.RtsEnable = false;
                        this._SerialPort.ReadTimeout = RS232.SerialPortReadTimeOut;
                        this._SerialPort.WriteTimeout = RS232.SerialPortWriteTimeOut;
                        IsOpen = OpenPortWithTimeout(SerialPortOpenTimeOut) && this._SerialPort.IsOpen;
                    }
                }

                this._CloseTimer.Change(-1, -1);
            }
            catch (Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "RS232: Port open error, " + ex.Message);
            }

            return this.IsOpen;
        }

        /// <summary>
        /// Gets the parity.
        /// </summary>
        /// <param name="parity">The parity.</param>
        /// <returns>Parity.</returns>
        private static System.IO.Ports.Parity GetParity(char parity)
        {
            // n - None
            // o - Odd
            // e - Even
            // m - Mark
            // s - Space
            char[] parities = { 'n', 'o', 'e', 'm', 's' };

            for (int index = 0; index < 5; index++)
            {
                if (parities[index] == parity)
                {
                    return (System.IO.Ports.Parity)index;
                }
            }

            return System.IO.Ports.Parity.None;
        }

        /// <summary>
        /// Closes the connection (delayed).
        /// </summary>
        /// <param name="delay">The delay.</param>
        public void Close(int delay)
        {
            if (delay > 0)
            {
                this._CloseTimer.Change(delay, -1);
            }
            else
            {
                this.InternalClose();
            }
        }

        /// <summary>
        /// Configure port.
        /// </summary>
        /// <param name="config">port specifc config.</param>
        public void SetConfig(string config)
        {
            Settings = config;
        }

        /// <summary>
        /// Closes the connection.
        /// </summary>
        private void CloseTimerElapsed(object state)
        {
            this._CloseTimer.Change(-1, -1);
            this.InternalClose();
        }

        public void InternalClose()
        {
            // Close port, if previously opened
            {
                if (this.IsOpen)
                {
                    this._SerialPort.Close();
                    IsOpen = false;
                }
            }
        }

        /// <summary>
        /// Opens the port with timeout.
        /// </summary>
        /// <param name="timeoutMilliseconds">The timeout milliseconds.</param>
        /// <returns>true when port is opened</returns>
        /// <exception cref="Exception">exceptions thrown while opening the port</exception>
        private bool OpenPortWithTimeout(int timeoutMilliseconds)
        {
            bool isPortOpened = false;
            bool timedOut = false;
            object openSync = new object();
            Exception openException = null;

            string portName = this._SerialPort.PortName;

            if (_LockedSerialPorts.TryGetValue(portName, out var lockedPortEntry) && lockedPortEntry)
            {
                Debug.WriteLine($"OPEN-PORT {portName}: Port is not available, the last Open-call has not finished yet");
                return false;
            }

            var connectThread = new Thread((ThreadStart)(() =>
            {
                try
                {
                    Debug.WriteLine($"OPEN-PORT {portName}: Acquire port");
                    _LockedSerialPorts[portName] = true;
                    this._SerialPort.Open();
                    lock (openSync)
                    {
                        if (timedOut)
                        {
                            this._SerialPort.Close();
                        }
                        else
                        {
                            isPortOpened = true;
                        }
                    }
                }
                catch (Exception ex)
                {
                    openException = ex;
                    Debug.WriteLine($"OPEN-PORT {portName}: Exception while acquiring port: {ex.Message}");
                }
                finally
                {
                    _LockedSerialPorts[portName] = false;
                    Debug.WriteLine($"OPEN-PORT {portName}: Release port");
                }
            }));
            connectThread.Start();

            bool threadJoined = connectThread.Join(timeoutMilliseconds);
            if (!threadJoined)
            {
                lock (openSync)
                {
                    if (isPortOpened)
                    {
                        return true;
                    }
                    timedOut = true;
                }
                Debug.WriteLine($"OPEN-PORT {portName}: Time-out, port will be released later");
                return false;
            }

            if (openException != null)
                throw openException;

            return isPortOpened;
        }

        /// <summary>
        /// Dictionary to hold track on COM ports that are currently locked.
        /// This dictionary is populated by a call to Open(), and its element is set
        /// back to false when the call terminates or time-outs.
        /// </summary>
        private static readonly ConcurrentDictionary<string, bool> _LockedSerialPorts = new ConcurrentDictionary<string, bool>();

        #endregion
    }
}
