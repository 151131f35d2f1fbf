// Loopback TCP listeners of the RMS stand-in: Modbus RTU frames (reached through the FTDI or the
// serial stand-in) and Modbus TCP frames.
using System.Net;
using System.Net.Sockets;

namespace RmsDevice;

/// <summary>A wrong reply that the next answer carries, for the drivers' error paths.</summary>
public enum Fault { None, WrongCrc, WrongFunction, WrongTransaction }

public abstract class ModbusListener(Device device, int port) : IxlaViaDevice.LoopbackListener(port)
{
    protected readonly Device Device = device;
    public Fault NextFault { get; set; }

    protected Fault TakeFault()
    {
        var fault = NextFault;
        NextFault = Fault.None;
        return fault;
    }
}

/// <summary>RTU: address, function 100, length (big-endian), command, payload, CRC-16 (low byte first).</summary>
public sealed class RtuListener(Device device, int port = 0) : ModbusListener(device, port)
{
    protected override async Task Serve(NetworkStream stream)
    {
        var buffer = new byte[1024];
        while (true)
        {
            if (Device.Bootloader)
            {
                var size = await stream.ReadAsync(buffer);
                if (size == 0)
                    return;
                await stream.WriteAsync(Device.Boot(buffer[..size]));
                continue;
            }
            var header = new byte[4];
            await stream.ReadExactlyAsync(header);
            var rest = new byte[(header[2] << 8 | header[3]) + 3];
            await stream.ReadExactlyAsync(rest);
            byte[] frame = [.. header, .. rest];
            if (Crc16(frame, frame.Length - 2) != BitConverter.ToUInt16(frame, frame.Length - 2))
                continue;
            var answer = Device.Answer(rest[0], rest[1..^2], out var error);
            var fault = TakeFault();
            byte[] reply = [header[0], fault == Fault.WrongFunction ? (byte)3 : header[1], (byte)(answer.Length >> 8), (byte)answer.Length,
                (byte)(error ? rest[0] | 0x80 : rest[0]), .. answer, 0, 0];
            BitConverter.GetBytes((ushort)(Crc16(reply, reply.Length - 2) ^ (fault == Fault.WrongCrc ? 1 : 0))).CopyTo(reply, reply.Length - 2);
            await stream.WriteAsync(reply);
        }
    }

    /// <summary>Modbus CRC-16: polynomial 0xA001 (reflected), initial value 0xFFFF.</summary>
    private static ushort Crc16(byte[] data, int length)
    {
        int crc = 0xFFFF;
        for (int i = 0; i < length; i++)
        {
            crc ^= data[i];
            for (int bit = 0; bit < 8; bit++)
                crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
        }
        return (ushort)crc;
    }
}

/// <summary>
/// TCP: transaction id, protocol id 0, length (big-endian), address, function 100, payload length
/// (big-endian in requests, little-endian in replies), command, payload (in replies followed by 2 bytes).
/// </summary>
public sealed class TcpModbusListener(Device device, int port = 0) : ModbusListener(device, port)
{
    protected override async Task Serve(NetworkStream stream)
    {
        while (true)
        {
            var header = new byte[6];
            await stream.ReadExactlyAsync(header);
            var rest = new byte[header[4] << 8 | header[5]];
            await stream.ReadExactlyAsync(rest);
            var answer = Device.Answer(rest[4], rest[5..], out var error);
            var fault = TakeFault();
            var transaction = (ushort)((header[0] << 8 | header[1]) + (fault == Fault.WrongTransaction ? 1 : 0));
            var length = answer.Length + 5;
            byte[] reply = [(byte)(transaction >> 8), (byte)transaction, 0, 0, (byte)(length >> 8), (byte)length,
                rest[0], fault == Fault.WrongFunction ? (byte)3 : rest[1], (byte)answer.Length, (byte)(answer.Length >> 8),
                (byte)(error ? rest[4] | 0x80 : rest[4]), .. answer, 0, 0];
            await stream.WriteAsync(reply);
        }
    }
}

/// <summary>
/// Answers the discovery request (Modbus TCP frame, command 0x65) that arrives on UDP port 502 with
/// the device's type, serial and network settings.
/// </summary>
public sealed class DiscoveryResponder : IDisposable
{
    private readonly UdpClient _Udp;
    private readonly Device _Device;
    public byte DeviceType { get; set; } = 1;
    public IPAddress Address { get; set; } = IPAddress.Parse("10.77.0.50");

    public DiscoveryResponder(Device device, int port = 502)
    {
        _Device = device;
        _Udp = new UdpClient(new IPEndPoint(IPAddress.Any, port)) { EnableBroadcast = true };
        _ = ServeAsync();
    }

    private async Task ServeAsync()
    {
        while (true)
        {
            UdpReceiveResult request;
            try
            {
                request = await _Udp.ReceiveAsync();
            }
            catch (Exception)
            {
                return;
            }
            var r = request.Buffer;
            if (r.Length < 11 || r[10] != 0x65)
                continue;
            var ms = new MemoryStream();
            var w = new BinaryWriter(ms);
            w.Write(DeviceType); w.Write((uint)_Device.Serial); w.Write(false);
            foreach (var address in new[] { Address, IPAddress.Parse("255.255.255.0"), IPAddress.Parse("10.77.0.254"), IPAddress.Parse("10.77.0.253"), IPAddress.Any })
                w.Write(address.GetAddressBytes());
            var answer = ms.ToArray();
            var length = answer.Length + 5;
            byte[] reply = [r[0], r[1], 0, 0, (byte)(length >> 8), (byte)length, r[6], r[7], (byte)answer.Length, (byte)(answer.Length >> 8), 0x65, .. answer];
            await _Udp.SendAsync(reply, request.RemoteEndPoint);
        }
    }

    public void Dispose() => _Udp.Dispose();
}
