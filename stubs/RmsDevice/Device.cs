// Stand-in for an RMS probe (HCD, HF3A/TF5A/TF52A on USB) and an RMS LAN logger: it answers the
// commands of the Modbus records the drivers send and keeps what is written. After the firmware
// update command it plays the STM32 system bootloader. It is a test device, not a rebuilt one.
using static IxlaViaDevice.StandIn;

namespace RmsDevice;

public class AdjustState
{
    public int UserCount;
    public DateTime UserDate = new(2000, 1, 1);
    public List<float> UserRefs = [];
    public List<(DateTime Time, float Reference, float Measured)> Acquired = [];
}

public class Device
{
    private const byte MaxAcquire = 10;

    public ushort FirmwareId { get; set; } = 4;
    public ushort PropertyId { get; set; } = 1;
    public int Serial { get; set; } = 40000001;
    public ushort FirmwareVersion { get; set; } = 0x0102;
    /// <summary>Measured values by type (1 humidity, 2 temperature, …).</summary>
    public Dictionary<ushort, float> Values { get; } = new() { [1] = 45.0f, [2] = 21.0f };
    public byte[] Properties { get; set; } = new byte[256];
    public Dictionary<byte, AdjustState> Adjust { get; } = new() { [1] = new(), [2] = new() };
    public string Password { get; private set; } = "";
    public bool Bootloader { get; set; }
    /// <summary>Flash written through the bootloader, by address.</summary>
    public SortedDictionary<int, byte[]> Flash { get; } = [];
    public bool Erased { get; private set; }
    public bool Started { get; private set; }

    /// <summary>Answers a command with its payload, or with a device error: 1 command not supported, 3 write protected.</summary>
    public byte[] Answer(byte command, byte[] p, out bool error)
    {
        var answer = Answer(command, p);
        error = answer is null;
        return answer ?? [(byte)(command == 0x04 ? 3 : 1)];
    }

    private byte[]? Answer(byte command, byte[] p)
    {
        var ms = new MemoryStream();
        var w = new BinaryWriter(ms);
        switch (command)
        {
            case 0x00: // identify: format, firmware id, property id, factory id, status id
                w.Write((byte)1); w.Write(FirmwareId); w.Write(PropertyId); w.Write((ushort)1); w.Write((ushort)1);
                break;
            case 0x01: // measurement: serial, count, (type, flags, value)…
                w.Write((uint)Serial); w.Write((byte)Values.Count);
                foreach (var (type, value) in Values)
                {
                    w.Write(type); w.Write((byte)0); w.Write(value);
                }
                break;
            case 0x03:
                w.Write(Properties);
                break;
            case 0x04:
                if (Password.Length > 0)
                    return null;
                Properties = p;
                break;
            case 0x07: // status: LAN firmware id (5 bytes), firmware version, RMS online, write protected
                w.Write(new byte[5]); w.Write(FirmwareVersion); w.Write(false); w.Write(Password.Length > 0);
                break;
            case 0x09: // factory: LAN firmware id (5 bytes), serial
                w.Write(new byte[5]); w.Write(Serial);
                break;
            case 0x12: // firmware update: the bootloader answers from now on
                Bootloader = true;
                w.Write((byte)0);
                break;
            case 0x20:
                WriteAdjustInfo(w, Adjust[p[0]], p[0]);
                break;
            case 0x21: // acquire: type, index, info, reference, date
                Adjust[p[0]].Acquired.Add((Date(p, 7), BitConverter.ToSingle(p, 3), Values[p[0]]));
                break;
            case 0x23: // adjust: type, index, info, delete acquired, date
                var state = Adjust[p[0]];
                if (state.Acquired.Count > 0)
                {
                    Values[p[0]] += state.Acquired.Average(a => a.Reference - a.Measured);
                    (state.UserCount, state.UserDate, state.UserRefs) = (state.Acquired.Count, Date(p, 4), state.Acquired.Select(a => a.Reference).ToList());
                    if (p[3] != 0)
                        state.Acquired.Clear();
                }
                break;
            case 0x24: // delete acquired: type, index, info, index to delete (255: all)
                state = Adjust[p[0]];
                if (p[3] == 255)
                    state.Acquired.Clear();
                else if (p[3] < state.Acquired.Count)
                    state.Acquired.RemoveAt(p[3]);
                break;
            case 0x25: // reset adjust: type, index, info, date
                Adjust[p[0]] = new AdjustState { Acquired = Adjust[p[0]].Acquired };
                break;
            case 0x44: // write protection on (1) or off (0) with the password
                var password = System.Text.Encoding.UTF8.GetString(p, 1, 10).TrimEnd('\0');
                if (p[0] == 1 && Password.Length == 0)
                    Password = password;
                else if (p[0] == 0 && password == Password)
                    Password = "";
                break;
            default:
                return null;
        }
        return ms.ToArray();
    }

    private static DateTime Date(byte[] p, int at) => Epoch2000.AddSeconds(BitConverter.ToUInt32(p, at));

    /// <summary>Adjust information with the factor 0 (values as floats).</summary>
    private static void WriteAdjustInfo(BinaryWriter w, AdjustState state, byte type)
    {
        w.Write(MaxAcquire); w.Write((byte)1); w.Write((byte)0); w.Write(Seconds(new DateTime(2025, 1, 10)));
        for (int i = 0; i < MaxAcquire; i++)
            w.Write(i == 0 ? (type == 1 ? 50f : 25f) : 0f);
        w.Write((byte)state.UserCount); w.Write((byte)0); w.Write(Seconds(state.UserDate));
        for (int i = 0; i < MaxAcquire; i++)
            w.Write(i < state.UserRefs.Count ? state.UserRefs[i] : 0f);
        w.Write((byte)state.Acquired.Count); w.Write((byte)0);
        foreach (var (time, reference, measured) in state.Acquired)
        {
            w.Write(Seconds(time)); w.Write(reference); w.Write(measured);
        }
    }

    private enum BootState { Idle, Erase, WriteAddress, WriteData, GoAddress }

    private readonly List<byte> _BootInput = [];
    private BootState _BootState;
    private int _WriteAddress;

    /// <summary>
    /// STM32 system bootloader on raw bytes: 0x7F, then a command and its complement, then its
    /// parameters (extended erase: count and page numbers; write memory: address, then length and
    /// data; go: address), each part ending in its XOR checksum and answered with ACK (0x79).
    /// </summary>
    public byte[] Boot(byte[] data)
    {
        var acks = new List<byte>();
        foreach (var b in data)
        {
            _BootInput.Add(b);
            var input = _BootInput;
            var next = (_BootState, input.Count) switch
            {
                (BootState.Idle, 1) when input[0] == 0x7F => BootState.Idle,
                (BootState.Idle, 2) when (byte)~input[0] == input[1] => input[0] switch
                {
                    0x44 => BootState.Erase,
                    0x31 => BootState.WriteAddress,
                    0x21 => BootState.GoAddress,
                    _ => (BootState?)null,
                },
                (BootState.Erase, > 2) when input.Count == 2 + (input[1] + 1) * 2 + 1 => BootState.Idle,
                (BootState.WriteAddress, 5) => BootState.WriteData,
                (BootState.WriteData, > 1) when input.Count == input[0] + 3 => BootState.Idle,
                (BootState.GoAddress, 5) => BootState.Idle,
                _ => (BootState?)null,
            };
            if (next is not BootState state)
                continue;
            switch (_BootState)
            {
                case BootState.Erase:
                    Erased = true;
                    break;
                case BootState.WriteAddress:
                    _WriteAddress = (input[0] << 24) | (input[1] << 16) | (input[2] << 8) | input[3];
                    break;
                case BootState.WriteData:
                    Flash[_WriteAddress] = input.Skip(1).Take(input[0] + 1).ToArray();
                    break;
                case BootState.GoAddress:
                    (Started, Bootloader) = (true, false);
                    break;
            }
            _BootState = state;
            _BootInput.Clear();
            acks.Add(0x79);
        }
        return acks.ToArray();
    }
}
