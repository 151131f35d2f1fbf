// Stand-in for the serial NFC reader and the device lying on it. It answers the reader frames
// ("50" length-high length-low, the frame, checksum) that the reader drivers send: inventory,
// fast transfer, dynamic configuration, mailbox write and read for a powered device, block read
// and write of the EEPROM of a powerless one, and the power check. It is not a rebuilt reader.
using System.Net.Sockets;

namespace NfcReader;

public class Reader
{
    private const byte ErrorStart = 0xF0;
    private byte[]? _Mailbox;

    /// <summary>The powered device on the reader, or null for a powerless one.</summary>
    public NfcDevice? Device { get; set; }
    /// <summary>EEPROM of a powerless device, in blocks of 4 bytes.</summary>
    public byte[] Eeprom { get; } = new byte[8192];
    /// <summary>Blocks that refuse writes (the reader answers them as an error).</summary>
    public HashSet<int> LockedBlocks { get; } = [];

    /// <summary>
    /// Writes the factory record of a powerless device at block 0: firmware id (ushort), minor and
    /// major version, driver version, EEPROM version, device id, PCB number and version (ushort),
    /// serial (uint).
    /// </summary>
    public void SetFactory(ushort firmwareId, byte major, byte minor, byte driverVersion, uint serial)
    {
        BitConverter.GetBytes(firmwareId).CopyTo(Eeprom, 0);
        (Eeprom[2], Eeprom[3], Eeprom[4], Eeprom[5], Eeprom[6]) = (minor, major, driverVersion, 1, 1);
        BitConverter.GetBytes(serial).CopyTo(Eeprom, 11);
    }

    /// <summary>Answers one reader frame.</summary>
    public byte[] Handle(byte[] frame)
    {
        if (Xor(frame, frame.Length - 1) != frame[^1])
            return Reply([0], ErrorStart);
        var command = frame[3..5];
        switch (command[0], command[1], frame[5])
        {
            case (0xA1, 0x26, _): // inventory
                return Reply([0x00, 0xE0, 0x02]);
            case (0x2E, 0x02, 0xAE): // fast transfer mode on
                return Reply([0x00]);
            case (0x2E, 0x02, 0xAD): // dynamic configuration (02: power state)
                return frame[7] == 0x02 ? Reply([0x00, (byte)(Device is null ? 0x00 : 0x08)]) : Reply([0x00, (byte)(_Mailbox is null ? 0x00 : 0x41)]);
            case (0x2E, 0x02, 0xAA): // mailbox write: the device answers into the mailbox
                _Mailbox = Device?.Handle(frame[8..^1]);
                return Reply([0x00]);
            case (0x2E, 0x02, 0xAC): // mailbox read
                var message = _Mailbox ?? [];
                _Mailbox = null;
                return Reply([0x00, .. message]);
            case (0xA3, 0x02, _): // powerless block read
                var block = BitConverter.ToUInt16(frame, 5);
                return Reply([0x00, 0x00, .. Eeprom.AsSpan(block * 4, 4)]);
            case (0xA4, 0x02, _): // powerless block write
                block = BitConverter.ToUInt16(frame, 5);
                if (LockedBlocks.Contains(block))
                    return Reply([0x00], ErrorStart);
                frame.AsSpan(7, 4).CopyTo(Eeprom.AsSpan(block * 4));
                return Reply([0x00]);
            default:
                return Reply([0x01], ErrorStart);
        }
    }

    private static byte Xor(byte[] data, int length)
    {
        byte xor = 0;
        for (int i = 0; i < length; i++)
            xor ^= data[i];
        return xor;
    }

    /// <summary>A reply: start, length, type, then length + 1 bytes (the data and the checksum).</summary>
    private static byte[] Reply(byte[] data, byte start = 0x50)
    {
        byte[] reply = [start, (byte)(data.Length >> 8), (byte)data.Length, 0x00, .. data, 0];
        reply[^1] = Xor(reply, reply.Length - 1);
        return reply;
    }
}

/// <summary>Loopback TCP listener of the reader: frames of "50" hi lo, then hi·256 + lo + 2 bytes.</summary>
public sealed class ReaderListener(Reader reader, int port = 0) : IxlaViaDevice.LoopbackListener(port)
{
    protected override async Task Serve(NetworkStream stream)
    {
        var header = new byte[3];
        while (true)
        {
            await stream.ReadExactlyAsync(header);
            var frame = new byte[3 + header[1] * 256 + header[2] + 2];
            header.CopyTo(frame, 0);
            await stream.ReadExactlyAsync(frame.AsMemory(3));
            byte[] reply;
            lock (reader)
                reply = reader.Handle(frame);
            await stream.WriteAsync(reply);
        }
    }
}
