/*
 * Implements the port driver over one reused TCP connection. Each read or write first calls Open
 * or OpenAsync, which cancel any pending delayed close and connect only when no connection is
 * open. Close only schedules a timer that later disposes the client, so calls arriving inside that
 * window keep the connection. Frame reads collect bytes through ReceiveBytes, which skips data
 * until ReceiveTrigger and stops at ReceiveTerminator, while counted reads gather an exact number
 * of bytes. The receive buffer and the two frame flags are instance state, so one instance handles
 * one read at a time.
 */
using System.IO;
using System.Net.Sockets;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;
using System.Threading;
using System.Threading.Tasks;

namespace AltaTix.PortDriver
{
    public class TCP : IPortDriver
    {
        /// <summary>
        /// Fires once per Close call to drop the connection after the requested delay; Open and
        /// OpenAsync disarm it.
        /// </summary>
        private System.Threading.Timer? _CloseTimer = null;
        private TcpClient? _Client = null;
        /// <summary>
        /// Shared scratch buffer for every read; ReceiveBytes and the counted reads copy out of it,
        /// so its 1024-byte size caps each single socket read.
        /// </summary>
        private byte[] _Buffer = new byte[1024];

        /// <summary>
        /// Set by ReceiveBytes once the trigger byte is seen, or the first byte when there is no
        /// trigger; reset at the start of each frame read.
        /// </summary>
        private bool _StartReceived = false;
        private bool _EndReceived = false;


        #region Interface
        // IPort

        public string PortName { get { return "TCP/" + this.Address; } }

        /// <summary>
        /// Wait for the first data, in milliseconds, with TimeoutOffset added.
        /// </summary>
        public int ReceiveTimeout1 { get; set; }

        /// <summary>
        /// Shorter wait applied between chunks once a frame has started.
        /// </summary>
        public int ReceiveTimeout2 { get; set; }

        public int TimeoutOffset { get; set; }

        public byte ReceiveTrigger { get; set; }

        public byte ReceiveTerminator { get; set; }

        public string Address 
        { 
            get { return this.IpAddress + ":" + this.TcpPort.ToString(); }
            // For "host:6341" sets IpAddress to "host" and TcpPort to 6341; a value without a
            // colon changes only IpAddress and keeps the current port, and a non-numeric port
            // throws FormatException.
            set 
            {
                if (value.Contains(":"))
                {
                    string[] address = value.Split(new char[] { ':' }, StringSplitOptions.RemoveEmptyEntries);
                    this.IpAddress = address[0];
                    this.TcpPort = int.Parse(address[1]);
                }
                else
                {
                    this.IpAddress = value;
                }

            }
        }

        public int TcpPort { get; set; }

        public bool IsOpen { get; set; } = false;


        // IPortDriver

        public string Settings { get; set; } = "";


        #endregion

        public string IpAddress { get; set; } = "";


        public TCP()
        {
            this._CloseTimer = new System.Threading.Timer(this.CloseTimerElapsed);

            this.TcpPort = 2101;
            this.ReceiveTimeout1 = 500;
        }

        #region IPort members

        public void Write(MemoryStream data)
        {
            try
            {
                this.Open();
                NetworkStream netstream = this._Client.GetStream();
                netstream.ReadTimeout = this.ReceiveTimeout1 + this.TimeoutOffset;
                netstream.Write(data.ToArray(), 0, (int)(data.Length));
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Write Error, " + ex.Message);
            }
        }

        public async Task WriteAsync(MemoryStream data)
        {
            try
            {
                await this.OpenAsync();
                NetworkStream netstream = this._Client.GetStream();
                await netstream.WriteAsync(data.ToArray(), 0, (int)(data.Length));
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Write Error, " + ex.Message);
            }
        }

        public MemoryStream Read()
        {
            try
            {
                this.Open();
                NetworkStream netstream = this._Client.GetStream();
                netstream.ReadTimeout = this.ReceiveTimeout1 + this.TimeoutOffset;
                MemoryStream result = new MemoryStream();

                int size;
                // Clearing both flags makes each call start a new frame instead of continuing the
                // previous one.
                this._EndReceived = false;
                this._StartReceived = false;

                // The loop ends on the terminator, or when Read returns 0 because the peer closed
                // the connection.
                do
                {
                    try
                    {
                        size = netstream.Read(this._Buffer, 0, 1024);
                    }
                    catch (IOException) when (result.Length > 0)
                    {
                        // A read timeout after some bytes arrived ends the frame with what was
                        // collected; the same timeout with nothing received falls to the outer
                        // handler and becomes a PortError, not a Timeout.
                        break;
                    }
                    this.ReceiveBytes(size, ref result);

                    // After the first frame byte, later chunks get only ReceiveTimeout2 to arrive,
                    // so a quiet gap of that length ends the frame; with ReceiveTimeout2 at 0 the
                    // first timeout stays.
                    if (this._StartReceived && this.ReceiveTimeout2 > 0)
                    {
                        netstream.ReadTimeout = this.ReceiveTimeout2;
                    }

                } while (_EndReceived == false && size > 0);

                // Reached when the peer closed before any frame byte was kept, including bytes
                // skipped while waiting for the trigger.
                if (result.Length == 0)
                    throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");

                // before returning allways set position to begin of stream
                result.Position = 0;
                return result;

            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Read Error, " + ex.Message);
            }
        }

        public async Task<MemoryStream> ReadAsync()
        {
            try
            {
                await this.OpenAsync();
                NetworkStream netstream = this._Client.GetStream();
                netstream.ReadTimeout = this.ReceiveTimeout1 + this.TimeoutOffset;
                MemoryStream result = new MemoryStream();

                int size;
                this._EndReceived = false;
                this._StartReceived = false;

                do
                {
                    // Each chunk gets the stream's current ReadTimeout as a cancellation deadline,
                    // so the switch to ReceiveTimeout2 below also shortens the async waits.
                    size = await this.ReadNetworkStreamAsync(netstream, 1024);
                    this.ReceiveBytes(size, ref result);

                    if(this._StartReceived)
                    {
                        netstream.ReadTimeout = this.ReceiveTimeout2;
                    }

                } while (_EndReceived == false && size > 0);

                if (result.Length == 0)
                    throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");

                // before returning allways set position to begin of stream
                result.Position = 0;
                return result;

            }
            catch (OperationCanceledException)
            {
                // Unlike the synchronous Read, a deadline hit after partial data still ends here,
                // so the collected bytes are dropped and a Timeout is reported.
                throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Read Error, " + ex.Message);
            }
        }

        private async Task<int> ReadNetworkStreamAsync(NetworkStream stream, int count)
        {
            // NetworkStream.ReadAsync does not honour ReadTimeout itself, so the token source is
            // created with that value in milliseconds and cancels the read when it passes.
            using (CancellationTokenSource cancellationTokenSource = new CancellationTokenSource(stream.ReadTimeout))
            {
                int size = await stream.ReadAsync(this._Buffer, 0, count, cancellationTokenSource.Token);
                return size;
            }
        }

        private void ReceiveBytes(int count, ref MemoryStream rxBuffer)
        {
            // Example with trigger 0x02 and terminator 0x03: the chunk 41 02 55 03 66 appends 02
            // 55 03, skipping 41 before the trigger and dropping 66 after the terminator.
            for (int i = 0; i < count; i++)
            {
				byte recData = this._Buffer[i];

                // A trigger of 0 accepts bytes from the first one; once started, every byte is
                // kept until the terminator.
                if(this.ReceiveTrigger == 0 || recData == this.ReceiveTrigger || this._StartReceived == true)
                {
                    this._StartReceived = true;

                    rxBuffer.WriteByte(recData);

			        // The terminator byte itself is included in the frame; a terminator of 0
			        // disables this check, so the frame then ends only by timeout or connection
			        // close.
			        if (this.ReceiveTerminator > 0 && recData == this.ReceiveTerminator)
			        {
                        this._EndReceived = true;
                        break;
                    }
                }
            }
        }

        public MemoryStream Read(int count)
        {
            try
            {
                this.Open();
                NetworkStream netstream = this._Client.GetStream();
                netstream.ReadTimeout = this.ReceiveTimeout1 + this.TimeoutOffset;
                MemoryStream result = new MemoryStream();

                int totalCount = count;
                int size;

                do
                {
                    // Asks only for what is still missing, capped by the buffer; for count 2500
                    // the reads request at most 1024, 1024 and then 452 bytes.
                    int toRead = totalCount - (int)result.Length;

                    if (toRead > 1024)
                        toRead = 1024;

                    size = netstream.Read(this._Buffer, 0, toRead);
                    result.Write(this._Buffer, 0, size);

                } while (result.Length < totalCount && size > 0);

                // Fewer bytes than requested means the peer closed the connection early; a socket
                // timeout instead throws and is reported as a PortError.
                if (result.Length < totalCount)
                    throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");

                // before returning allways set position to begin of stream
                result.Position = 0;
                return result;

            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Read Error, " + ex.Message);
            }
        }

        public async Task<MemoryStream> ReadAsync(int count)
        {
            try
            {
                await this.OpenAsync();
                NetworkStream netstream = this._Client.GetStream();
                netstream.ReadTimeout = this.ReceiveTimeout1 + this.TimeoutOffset;
                MemoryStream result = new MemoryStream();

                int totalCount = count;
                int size;

                do
                {
                    int toRead = totalCount - (int)result.Length;

                    if (toRead > 1024)
                        toRead = 1024;

                    size = await this.ReadNetworkStreamAsync(netstream, toRead);
                    result.Write(this._Buffer, 0, size);

                } while (result.Length < totalCount && size > 0);

                if (result.Length < totalCount)
                    throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");

                // before returning allways set position to begin of stream
                result.Position = 0;
                return result;

            }
            catch (OperationCanceledException)
            {
                throw new PortException(ErrorCode.Timeout, "TCP: Receive Timeout");
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Read Error, " + ex.Message);
            }
        }


        private void Open()
        {
            try
            {
                // Disarming the close timer first keeps a delayed close from a previous Close from
                // disposing the connection this call is about to use.
                this._CloseTimer.Change(Timeout.Infinite, Timeout.Infinite);

                if (this.IsOpen == false)
                {
                    this._Client = new TcpClient();
                    this._Client.Connect(this.IpAddress, this.TcpPort);
                    this.IsOpen = true;
                }
            }
            catch (SocketException ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP " + this.IpAddress + ": " + ex.Message);
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP " + this.IpAddress + ": " + ex.Message);
            }

        }

        private async Task OpenAsync()
        {
            try
            {
                this._CloseTimer.Change(Timeout.Infinite, Timeout.Infinite);

                if (this.IsOpen == false)
                {
                    this._Client = new TcpClient();
                    // Connecting is abandoned after 2000 ms and reported as a PortError with an
                    // open-timeout message.
                    using (CancellationTokenSource cts = new CancellationTokenSource(2000))
                    {
                        await this._Client.ConnectAsync(this.IpAddress, this.TcpPort, cts.Token);
                        this.IsOpen = true;
                    }
                }
            }
            catch (OperationCanceledException)
            {
                throw new PortException(ErrorCode.PortError, "TCP: Port Open Timeout");
            }
            catch (SocketException ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP " + this.IpAddress + ": " + ex.Message);
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "TCP " + this.IpAddress + ": " + ex.Message);
            }

        }

        public void Close(int delay)
        {
            // Delays below 50 are raised to 50 ms, so the close always runs on the timer thread;
            // Close(0), for instance, closes about 50 ms later.
            if (delay < 50)
                delay = 50;

            if (delay > 0)
                this._CloseTimer.Change(delay, Timeout.Infinite);
            else
                this.InternalClose();
        }

        public void SetConfig(string config)
        {
            this.Settings = config;
        }
        #endregion

        #region internal

        private void CloseTimerElapsed(object? state)
        {
            this._CloseTimer.Change(Timeout.Infinite, Timeout.Infinite);
            this.InternalClose();           
        }

        private void InternalClose()
        {
            if (this.IsOpen)
            {
                // IsOpen is cleared before disposal, so the next Open builds a new client; when
                // nothing is open the call does nothing.
                this.IsOpen = false;
                this._Client.Close();
                this._Client.Dispose();
            }
        }

        #endregion

    }
}
