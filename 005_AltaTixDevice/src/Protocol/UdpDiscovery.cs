/*
 * Finds devices on the local network over UDP in two independent ways. DiscoverAsync probes the up
 * Ethernet and Wi-Fi interfaces that have an IPv4 address. On each one it sends a request frame
 * built by RoModbusTcpProtocol and collects the decoded UdpDiscoveryProperties replies, optionally
 * filtered by serial number. IxlaViaDiscover and its async twin instead send a fixed byte request
 * to a multicast group on port 2362 and return only the source addresses of whatever answers.
 * Every method swallows exceptions and returns what it has gathered, possibly an empty list.
 */
namespace AltaTix.Device.Protocol;

using AltaTix.PortDriver;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using System.Net.NetworkInformation;


public class UdpDiscovery
{
    /// <summary>
    /// MCPORT is the port the DiscoverAsync request is sent to, and MCIP is the group handed to
    /// UDP.OpenMulticast; the IxlaVia methods parse the same group address inline and use their own
    /// port.
    /// </summary>
    private static readonly int MCPORT = 502;
    private static readonly IPAddress MCIP = IPAddress.Parse("224.0.5.128"); //IpAddressDefault Group 224.0.5.128

    /// <summary>
    /// A serial of 0 collects replies from every device on every qualifying interface, while a
    /// positive serial stops at the first interface that yields a match. Interfaces are tried one
    /// after another and a round normally lasts about 5 s, so a serial-0 scan over three adapters
    /// takes roughly 15 s.
    /// </summary>
    public async Task<List<UdpDiscoveryProperties>> DiscoverAsync(int serial)
    {
        var nicE = NetworkInterface.GetAllNetworkInterfaces().Where(x => x.OperationalStatus == OperationalStatus.Up);
        List<UdpDiscoveryProperties> result = [];

        foreach (var nic in nicE)
        {
            if (nic.NetworkInterfaceType != NetworkInterfaceType.Ethernet && nic.NetworkInterfaceType != NetworkInterfaceType.Wireless80211)
            {
                continue;
            }
            // An adapter without IPv4 properties, or without an IPv4 unicast address (checked
            // next), cannot take part in the IPv4 discovery and is skipped.
            if (nic.OperationalStatus != OperationalStatus.Up || nic.GetIPProperties().GetIPv4Properties() == null)
            {
                continue;
            }
            var uap = nic.GetIPProperties().UnicastAddresses.Where(ua => ua.Address.AddressFamily == AddressFamily.InterNetwork).FirstOrDefault();
            if (uap == null)
            {
                continue;
            }
            var res=await DiscoverAsync(nic, serial);
            result.AddRange(res);
            // Only matching replies reach res, so a non-empty result for a positive serial means
            // the device was found; serial 0 or a negative serial keeps scanning.
            if (serial > 0 && res.Count > 0)
            {
                break;
            }
        }
        return result;
    }
    /// <summary>
    /// Runs one request/response round on a single interface, using only its first IPv4 unicast
    /// address. Any exception, including one from opening the socket, ends the round and returns
    /// the replies gathered so far.
    /// </summary>
    public async Task<List<UdpDiscoveryProperties>> DiscoverAsync(NetworkInterface iface, int serial)
    {
        List<UdpDiscoveryProperties> result = new();
        try
        {
            var uap = iface.GetIPProperties().UnicastAddresses.Where(ua => ua.Address.AddressFamily == AddressFamily.InterNetwork).FirstOrDefault();
            var ipp = iface.GetIPProperties().GetIPv4Properties();
            if (uap != null && ipp != null)
            {
                UDP sender = new();
                sender.OpenMulticast(ipp, uap, MCIP);
                sender.ReceiveTimeout1 = 500;
                var prot = new RoModbusTcpProtocol();
                // The default UdpDiscoveryProperties serves only as the template for the read
                // request; each reply is decoded into a new instance in ReceiveDiscoverAsync.
                UdpDiscoveryProperties devprop = new();
                var str = prot.GetTransmitReadStream(devprop);
                await sender.WriteAsync(str, new IPEndPoint(IPAddress.Broadcast, MCPORT));
                // The 4 s listening window is measured from after this 1 s pause, so a round lasts
                // about 5 s unless a serial match ends it sooner.
                await Task.Delay(1000);
                var timeout = DateTime.UtcNow.AddMilliseconds(4000);
                while (DateTime.UtcNow < timeout)
                {
                    var temp = await ReceiveDiscoverAsync(sender, prot, serial);
                    // After a reply the loop reads again at once so that queued answers are
                    // drained quickly; a null (no data, another serial, or a decode error) waits
                    // 10 ms instead.
                    if (temp != null)
                    {
                        result.Add(temp);
                        if (serial > 0)
                        {
                            break;
                        }
                        continue;
                    }
                    await Task.Delay(10);
                }
                sender.Close(0);
            }
        }
        catch (Exception)
        {
        }
        return result;
    }
    /// <summary>
    /// Reads one datagram and turns it into UdpDiscoveryProperties, with prot parsing the Modbus
    /// header before the body is deserialized from the same data. For a nonzero serial the
    /// comparison casts it to ulong, so -1 becomes 18446744073709551615. Empty reads and any
    /// exception yield null.
    /// </summary>
    private async Task<UdpDiscoveryProperties?> ReceiveDiscoverAsync(UDP sender, RoModbusTcpProtocol prot, int serial)
    {
        UdpDiscoveryProperties? result = null;
        try
        {
            UdpDiscoveryProperties discoverData = new();
            var str = await sender.ReadAsync();
            if (str.Length > 0)
            {
                prot.ReadModbusHeader(str);
                discoverData.DeSerialize(str);
                if (serial == 0 || discoverData.Serial == (ulong)serial)
                {
                    result= discoverData;
                }
            }
        }
        catch (Exception)
        {
        }
        return result;
    }


    /// <summary>
    /// Sends the fixed request to the multicast group on port 2362 and records the source IP of
    /// each datagram until waitMs runs out. Reply contents are ignored, and a device that answers
    /// twice is listed twice.
    /// </summary>
    public List<string> IxlaViaDiscover(int waitMs = 5000)
    {
        List<string> devices = [];
        try
        {
            byte[] discoverReq = [0x44, 0x49, 0x47, 0x49, 0x00, 0x01, 0x00, 0x06, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff];
            // The socket is never bound explicitly; the first SendTo gives it an ephemeral local
            // port, and replies arrive on that port.
            using (Socket watt = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp))
            {
                // Each ReceiveFrom blocks for at most 500 ms and then throws a SocketException,
                // which the inner catch absorbs. This lets the waitMs deadline be checked again at
                // least twice a second even when nobody replies.
                watt.ReceiveTimeout = 500;
                EndPoint udpEndPoint = new IPEndPoint(IPAddress.Parse("224.0.5.128"), 2362);
                watt.SendTo(discoverReq, discoverReq.Length, SocketFlags.None, udpEndPoint);

                byte[] receiveBuff = new byte[125];
                var startTicks = Environment.TickCount;

                do
                {
                    try
                    {
                        EndPoint remoteEndpoint = new IPEndPoint(0, 0);
                        watt.ReceiveFrom(receiveBuff, ref remoteEndpoint);
                        IPAddress address = ((IPEndPoint)remoteEndpoint).Address;
                        devices.Add(address.ToString());
                    }
                    catch (Exception)
                    {
                    }
                } while (!Ticks.TimedOut(startTicks, waitMs));

            }
        }
        catch (Exception)
        {
        }
        return devices;
    }

    /// <summary>
    /// Async form of IxlaViaDiscover with the same request, port and result, but with a 256-byte
    /// buffer and a separate cancellation for each receive.
    /// </summary>
    public async Task<List<string>> IxlaViaDiscoverAsync(int waitMs = 5000)
    {
        List<string> devices = [];
        try
        {
            ArraySegment<byte> discoverReq = new(new byte[] { 0x44, 0x49, 0x47, 0x49, 0x00, 0x01, 0x00, 0x06, 0xff, 0xff, 0xff, 0xff, 0xff, 0xff });
            using (Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp))
            {
                socket.ReceiveTimeout = 500;
                EndPoint udpEndPoint = new IPEndPoint(IPAddress.Parse("224.0.5.128"), 2362);
                await socket.SendToAsync(discoverReq, SocketFlags.None, udpEndPoint);

                ArraySegment<byte> receiveBuff = new(new byte[256]);
                var startTicks = Environment.TickCount;
                do
                {
                    try
                    {
                        // This endpoint only tells ReceiveFromAsync which address family to
                        // expect; the actual sender comes back in res.RemoteEndPoint.
                        EndPoint remoteEndpoint = new IPEndPoint(0, 0);
                        // ReceiveTimeout does not apply to ReceiveFromAsync, so this 500 ms token
                        // bounds each wait instead. Its cancellation exception is caught, and the
                        // loop then checks waitMs again.
                        using (var source = new CancellationTokenSource(500))
                        {
                            var res = await socket.ReceiveFromAsync(receiveBuff, SocketFlags.None, remoteEndpoint, source.Token);
                            IPAddress address = ((IPEndPoint)res.RemoteEndPoint).Address;
                            devices.Add(address.ToString());
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                while (!Ticks.TimedOut(startTicks, waitMs));
            }
        }
        catch (Exception)
        {
        }
        return devices;
    }
}
