// The powered NFC device of the reader stand-in (HF5A family): it answers the requests of the NFC
// protocol (11-byte header, payload, CRC-32/MPEG-2) with a 15-byte header, payload and CRC. Settings
// and factory data are kept as written; an HC2 probe behind the device answers ASCII commands.
using System.Text;
using IxlaViaDevice;
using static IxlaViaDevice.StandIn;

namespace NfcReader;

public class NfcDevice
{
    private const byte WriteProtectedFlag = 64;
    private const byte StateNotSupported = 2, StateWriteProtected = 8;

    public ushort FirmwareId { get; set; } = 0x20;
    public int Serial { get; set; } = 20000001;
    public ushort FirmwareVersion { get; set; } = 0x0104;
    public byte DriverVersion { get; set; } = 1;
    public float Humi { get; set; } = 45.5f;
    public float Temp { get; set; } = 22.5f;
    public string Password { get; private set; } = "";
    /// <summary>Stored payloads by read command: settings (3), factory data (9).</summary>
    public Dictionary<byte, byte[]> Records { get; } = new() { [3] = new byte[160], [9] = new byte[160] };
    /// <summary>Audit trail events: time, type, data.</summary>
    public List<(DateTime Time, ushort Type, byte[] Data)> Events { get; } = [];
    /// <summary>DAC adjustment record: low/high acquired (date, reference, measured) and date, gain, offset, for DAC 1 and 2.</summary>
    public byte[] DacRecord { get; } = new byte[72];
    public Dictionary<ushort, byte[]> FlashPages { get; } = [];
    public byte LastTest { get; private set; } = 0xFF;
    /// <summary>The HC2 probe behind the device (ASCII commands in the NFC wrapper, command 0x1A).</summary>
    public AsciiDevice Probe { get; } = new() { Serial = 61000002, Name = "HC2-S" };
    public MemoryStream Firmware { get; } = new();
    /// <summary>
    /// The sensor of an HF3A/TF5A: its adjust commands (0x28 to 0x2C) carry the records of the RMS
    /// probes, so the RMS stand-in's device answers them.
    /// </summary>
    public RmsDevice.Device Sensor { get; } = new();
    private static readonly byte[] SensorCommands = [0x20, 0x21, 0x23, 0x24, 0x25];

    private byte _State;

    /// <summary>Answers one NFC protocol request.</summary>
    public byte[] Handle(byte[] request)
    {
        _State = 0;
        var payloadLength = BitConverter.ToUInt16(request, 3);
        var command = request[5];
        var payload = request.AsSpan(request[0], payloadLength).ToArray();
        var crc = BitConverter.ToUInt32(request, request[0] + payloadLength);
        var answer = crc == Crc(request, request[0] + payloadLength) ? Answer(command, payload) : Fail(1);
        return Response(command, request[6], answer);
    }

    private byte[] Fail(byte state)
    {
        _State = state;
        return [];
    }

    private bool Protected => Password.Length > 0;

    private byte[] Answer(byte command, byte[] payload)
    {
        var ms = new MemoryStream();
        var w = new BinaryWriter(ms);
        switch (command)
        {
            case 0x01: // measurement: display has data, serial, count, (type, flag, value)…
                w.Write((byte)1); w.Write((uint)Serial); w.Write((byte)2);
                w.Write((byte)1); w.Write((byte)0); w.Write(Humi);
                w.Write((byte)2); w.Write((byte)0); w.Write(Temp);
                break;
            case 0x03 or 0x09:
                w.Write(Records[command]);
                break;
            case 0x04 or 0x0A when Protected:
                return Fail(StateWriteProtected);
            case 0x04 or 0x0A:
                Records[(byte)(command - 1)] = payload;
                break;
            case 0x07: // identify / device information
                w.Write(FirmwareVersion); w.Write(DriverVersion); w.Write((ushort)Events.Count); w.Write((ushort)Events.Count);
                w.Write((byte)1); w.Write((ushort)0x0101); w.Write(Seconds(new DateTime(2027, 6, 1)));
                break;
            case 0x0C when Protected:
                return Fail(StateWriteProtected);
            case 0x0C:
                Password = Encoding.UTF8.GetString(payload).TrimEnd('\0');
                break;
            case 0x0D: // a wrong password leaves the protection on
                if (Encoding.UTF8.GetString(payload).TrimEnd('\0') == Password)
                    Password = "";
                break;
            case 0x10: // firmware update start: state, package size, packages
                Firmware.SetLength(0);
                w.Write((byte)0); w.Write((ushort)128); w.Write((ushort)2048);
                break;
            case 0x11: // firmware package: total, number, 128 bytes
                var number = BitConverter.ToUInt16(payload, 2);
                Firmware.Position = (number - 1) * 128;
                Firmware.Write(payload, 4, payload.Length - 4);
                w.Write((byte)0); w.Write(number);
                break;
            case 0x12: // execute: the CRC of the received image must match
                var image = Firmware.ToArray();
                if (BitConverter.ToUInt32(payload) != Crc(image, image.Length))
                    return Fail(StateNotSupported);
                FirmwareVersion++;
                break;
            case 0x18: // audit trail
                foreach (var (time, type, data) in Events)
                {
                    w.Write(Seconds(time)); w.Write(type); w.Write((byte)data.Length); w.Write(data);
                }
                w.Write(uint.MaxValue);
                for (int i = 0; i < 10; i++)
                    w.Write((byte)0xFF);
                break;
            case 0x1A: // ASCII command for the probe behind the device
                w.Write(Encoding.UTF8.GetBytes(Probe.Handle(Encoding.UTF8.GetString(payload))));
                break;
            case 0x20:
                w.Write(DacRecord);
                break;
            case 0x21: // DAC acquire: data kind, DAC, range, level, reference, measured
                var slot = payload[1] * 36 + payload[3] * 12;
                BitConverter.GetBytes(Seconds(DateTime.Now)).CopyTo(DacRecord, slot);
                payload.AsSpan(4, 8).CopyTo(DacRecord.AsSpan(slot + 4));
                w.Write((byte)0);
                break;
            case 0x22: // DAC adjust (gain and offset from the acquired points) or clear
                for (int dac = 0; dac < 2; dac++)
                {
                    var b = dac * 36;
                    if (payload[1] == 85)
                    {
                        Array.Clear(DacRecord, b, 36);
                        continue;
                    }
                    float F(int at) => BitConverter.ToSingle(DacRecord, b + at);
                    var gain = F(20) == F(8) ? 1 : (F(16) - F(4)) / (F(20) - F(8));
                    BitConverter.GetBytes(Seconds(DateTime.Now)).CopyTo(DacRecord, b + 24);
                    BitConverter.GetBytes(gain).CopyTo(DacRecord, b + 28);
                    BitConverter.GetBytes(F(4) - gain * F(8)).CopyTo(DacRecord, b + 32);
                }
                w.Write((ushort)0);
                break;
            case >= 0x28 and <= 0x2C:
                var answer = Sensor.Answer(SensorCommands[command - 0x28], payload, out var error);
                return error ? Fail(StateNotSupported) : answer;
            case 0x60:
                return Test(payload);
            default:
                return Fail(StateNotSupported);
        }
        return ms.ToArray();
    }

    /// <summary>Test commands: test number, parameter count, parameters; answered with number, length, data.</summary>
    private byte[] Test(byte[] payload)
    {
        LastTest = payload[0];
        byte[] data = [];
        switch (payload[0])
        {
            case 1: // delete flash pages: address, count
                for (int i = 0; i < payload[4]; i++)
                    FlashPages.Remove((ushort)(BitConverter.ToUInt16(payload, 2) + i));
                break;
            case 3: // read flash page: level, address
                data = FlashPages.GetValueOrDefault(BitConverter.ToUInt16(payload, 3)) ?? Enumerable.Repeat((byte)0xFF, 16).ToArray();
                break;
            case 4: // write flash page: level, address, data
                FlashPages[BitConverter.ToUInt16(payload, 3)] = payload[5..];
                break;
            case 5: // errors
                data = [0, 0, 0, 0, 0, 0, 0];
                break;
            case 7: // revision
                data = Encoding.ASCII.GetBytes($"V{FirmwareVersion >> 8}.{FirmwareVersion & 0xFF}");
                break;
        }
        return [payload[0], (byte)data.Length, .. data];
    }

    private byte[] Response(byte command, byte version, byte[] payload)
    {
        var ms = new MemoryStream();
        var w = new BinaryWriter(ms);
        w.Write((byte)15); w.Write((byte)2); w.Write((byte)1); w.Write((ushort)payload.Length);
        w.Write(_State); w.Write(Protected ? WriteProtectedFlag : (byte)0); w.Write(FirmwareId); w.Write(Serial);
        w.Write(command); w.Write(version); w.Write(payload);
        w.Write(Crc(ms.ToArray(), (int)ms.Length));
        return ms.ToArray();
    }

    /// <summary>CRC-32/MPEG-2 (polynomial 0x04C11DB7, initial value all ones, no reflection, no final XOR).</summary>
    public static uint Crc(byte[] data, int length)
    {
        uint crc = 0xFFFFFFFF;
        for (int i = 0; i < length; i++)
        {
            crc ^= (uint)data[i] << 24;
            for (int bit = 0; bit < 8; bit++)
                crc = (crc & 0x80000000) != 0 ? (crc << 1) ^ 0x04C11DB7 : crc << 1;
        }
        return crc;
    }
}
