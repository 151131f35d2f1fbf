/*
 * Implements the port driver over a UdpClient. Open creates the client and the target endpoint
 * from IpAddress and UdpPort, while OpenMulticast prepares a socket bound to one local interface
 * and joined to a group. Writes first discard every datagram already queued, then send. Reads poll
 * Available in 1 ms steps until data arrives or the deadline ReceiveTimeout1 + TimeoutOffset
 * passes, then take one datagram; they do not open the client themselves, so a write or
 * OpenMulticast must come first. Close can defer disposal through a one-shot timer that the next
 * Open disarms.
 */
using System.IO;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System.Threading;
using System.Threading.Tasks;

namespace AltaTix.PortDriver
{
    public class UDP : IPortDriver
    {
        private System.Threading.Timer? _CloseTimer = null;
        /// <summary>
        /// Target of Write and WriteAsync(data); the synchronous reads overwrite it with the sender
        /// of the datagram they receive, so later writes go to that sender.
        /// </summary>
        private IPEndPoint _EndPoint = null;
        private bool _IsOpen = false;

        #region Interface
        // IPort

        public string PortName { get { return "UDP/" + this.Address; } }

        public int ReceiveTimeout1 { get; set; }

        public int ReceiveTimeout2 { get; set; }

        public int TimeoutOffset { get; set; }

        public byte ReceiveTrigger { get; set; }

        public byte ReceiveTerminator { get; set; }

        public int UdpPort { get; set; }

        public string Address 
        { 
            get { return this.IpAddress + ":" + this.UdpPort.ToString(); }
            set 
            {
                if (value.Contains(":"))
                {
                    string[] address = value.Split(new char[] { ':' }, StringSplitOptions.RemoveEmptyEntries);
                    this.IpAddress = address[0];
                    this.UdpPort = int.Parse(address[1]);
                }
                else
                {
                    this.IpAddress = value;
                }

            }
        }

        /// <summary>
        /// Reports false until a client exists; after InternalClose the client object remains but
        /// _IsOpen is false.
        /// </summary>
        public bool IsOpen
        {
            get
            {
                if (this.Client == null)
                    return false;
                return this._IsOpen;
            }
        }

        public string Settings { get; set; } = "";

        #endregion

        public UdpClient? Client { get; private set; } = null;

        public string IpAddress { get; set; } = "";

        public UDP()
        {
            this._CloseTimer = new System.Threading.Timer(this.CloseTimerElapsed);

            // Defaults used until Address or UdpPort is set.
            this.UdpPort = 502;
            this.ReceiveTimeout1 = 500;
        }

        #region IPort members

        public void Write(MemoryStream data)
        {
            try
            {
                this.Open();
                // Drains stale datagrams so the next read returns only data that arrives after
                // this send.
                while(this.Client.Available > 0)
                {
                    byte[] rxDump = new byte[this.Client.Available];
                    IPEndPoint rxSender = null;
                    this.Client.Receive(ref rxSender);
                }
                
                byte[] d = data.ToArray();
                this.Client.Send(d, d.Length, this._EndPoint);
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Write Error, " + ex.Message);
            }

        }

        public async Task WriteAsync(MemoryStream data)
        {
            this.Open();
            // Sends to the endpoint set up by Open.
            await this.WriteAsync(data, this._EndPoint);
        }

        /// <summary>
        /// Sends to any endpoint; a client prepared by OpenMulticast has no stored endpoint, so
        /// this overload is the way to address the group, and Open leaves that client in place
        /// because IsOpen is already true.
        /// </summary>
        public async Task WriteAsync(MemoryStream data, IPEndPoint endpoint)
        {
            try
            {
                this.Open();

                while(this.Client.Available > 0)
                {
                    byte[] rxDump = new byte[this.Client.Available];
                    await this.Client.ReceiveAsync();
                }
                
                byte[] d = data.ToArray();
                await this.Client.SendAsync(d, d.Length, endpoint);
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Write Error, " + ex.Message);
            }

        }

        public MemoryStream Read()
        {
            try
            {
                // Example: ReceiveTimeout1 500 and TimeoutOffset 0 give a deadline 500 ms ahead,
                // checked about every millisecond.
                DateTime to = DateTime.UtcNow.AddMilliseconds(this.ReceiveTimeout1 + this.TimeoutOffset);
                while(this.Client.Available == 0 && DateTime.UtcNow < to)
                {
                    Thread.Sleep(1);
                }

                if(this.Client.Available > 0)
                {
                    return new MemoryStream(this.Client.Receive(ref this._EndPoint));
                }

                // On timeout this overload returns an empty stream rather than throwing, unlike
                // the other three reads.
                return new MemoryStream();
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Read Error, " + ex.Message);
            }
        }

        public async Task<MemoryStream> ReadAsync()
        {
            try
            {
                DateTime to = DateTime.UtcNow.AddMilliseconds(this.ReceiveTimeout1 + this.TimeoutOffset);
                while(this.Client.Available == 0 && DateTime.UtcNow < to)
                {
                    Thread.Sleep(1);
                }

                if(this.Client.Available > 0)
                {
                    // ReceiveAsync does not write the sender into _EndPoint, so the write target
                    // stays as it was.
                    UdpReceiveResult result = await this.Client.ReceiveAsync();
                    return new MemoryStream(result.Buffer);
                }

                throw new PortException(ErrorCode.Timeout, "UDP: Receive Timeout");
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Read Error, " + ex.Message);
            }
        }

        public MemoryStream Read(int count)
        {
            try
            {
                DateTime to = DateTime.UtcNow.AddMilliseconds(this.ReceiveTimeout1 + this.TimeoutOffset);
                // Waits until at least count bytes are reported available, then returns one
                // datagram as received, not trimmed to count.
                while(this.Client.Available < count && DateTime.UtcNow < to)
                {
                    Thread.Sleep(1);
                }

                if(this.Client.Available >= count)
                {
                    byte[] data = this.Client.Receive(ref this._EndPoint);

                    return new MemoryStream(data);
                }

                throw new PortException(ErrorCode.Timeout, "UDP: Receive Timeout");
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Read Error, " + ex.Message);
            }
        }

        public async Task<MemoryStream> ReadAsync(int count)
        {
            try
            {
                DateTime to = DateTime.UtcNow.AddMilliseconds(this.ReceiveTimeout1 + this.TimeoutOffset);
                while(this.Client.Available < count && DateTime.UtcNow < to)
                {
                    Thread.Sleep(1);
                }

                if(this.Client.Available >= count)
                {
                    UdpReceiveResult result = await this.Client.ReceiveAsync();

                    return new MemoryStream(result.Buffer);
                }

                throw new PortException(ErrorCode.Timeout, "UDP: Receive Timeout");
            }
            catch (PortException)
            {
                throw;
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP: Read Error, " + ex.Message);
            }
        }

        public void OpenMulticast(IPv4InterfaceProperties props, UnicastIPAddressInformation unicastIp, IPAddress multicastIp)
        {
            this.Client = new UdpClient();
            this.Client.EnableBroadcast = true;
            // Selects the outgoing multicast interface by its interface index, converted with
            // HostToNetworkOrder.
            this.Client.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastInterface, IPAddress.HostToNetworkOrder(props.Index));
            this.Client.JoinMulticastGroup(multicastIp, unicastIp.Address);
            // Binding to the unicast address with port 0 lets the system pick a free local port on
            // that interface.
            this.Client.Client.Bind(new IPEndPoint(unicastIp.Address, 0));
            // A TTL of 64 lets multicast packets cross routers, where the default of 1 would keep
            // them on the local link.
            this.Client.Client.SetSocketOption(SocketOptionLevel.IP, SocketOptionName.MulticastTimeToLive, 64);

            // _EndPoint is not set here, so sends must name their endpoint.
            this._IsOpen = true;
        }

        private void Open()
        {
            try
            {
                // Disarms a pending delayed close so the client survives this call.
                this._CloseTimer.Change(Timeout.Infinite, Timeout.Infinite);

                if (this.IsOpen == false)
                {
                    this.Client = new UdpClient();
                    // IPAddress.Parse needs a numeric address; a host name throws FormatException
                    // and is reported as a PortError.
                    this._EndPoint = new IPEndPoint(IPAddress.Parse(this.IpAddress), this.UdpPort);
                    this._IsOpen = true;
                }
            }
            catch (SocketException ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP " + this.IpAddress + ": " + ex.Message);
            }
            catch (System.Exception ex)
            {
                throw new PortException(ErrorCode.PortError, "UDP " + this.IpAddress + ": " + ex.Message);
            }
        }

        public void Close(int delay)
        {
            // Any positive delay schedules InternalClose on the timer after that many
            // milliseconds; zero or less closes at once.
            if (delay > 0)
            {
                this._CloseTimer.Change(delay, Timeout.Infinite);
            }
            else
            {
                this.InternalClose();
            }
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
            if (this.Client != null)
            {
                // Errors while closing are ignored, and _IsOpen is cleared in every case so the
                // next Open creates a fresh client.
                try 
                {
                    if(this.IsOpen)
                    {
                        this.Client.Close();
                        this.Client.Dispose();
                    }
                }
                catch
                {}

                this._IsOpen = false;
            }
        }

        #endregion
    }
}
