// Stand-in for the instruments that speak the ASCII protocol (transmitters, probes, loggers):
// it keeps a byte memory and the values of its probes and answers the commands the drivers
// send. It is a test device, not a rebuilt instrument.
using System.Globalization;
using System.Text;

namespace IxlaViaDevice;

public class Probe
{
    public float Humi { get; set; } = 45.0f;
    public float Temp { get; set; } = 21.5f;
    public float Calc { get; set; } = 9.1f;
    public string CalcType { get; set; } = "Dp";
}

public class AsciiDevice
{
    protected static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    public char IdChar { get; set; } = 'F';
    public int Type { get; set; } = 19;
    public int Serial { get; set; } = 1234567;
    public string Version { get; set; } = "V1.4-2";
    public string Name { get; set; } = "DEVICE";
    public int BusAddress { get; set; } = 1;
    public byte[] Memory { get; } = new byte[0x30000];
    public List<Probe> Probes { get; } = [new()];
    /// <summary>Blocks of 6 fields (type;value;unit;alarm;trend;description) after the probes.</summary>
    public List<string> ExtraBlocks { get; } = [];
    /// <summary>Pressure of a pressure transmitter (a pressure block in RDD), adjusted by its TST commands.</summary>
    public float? Pressure { get; set; }
    /// <summary>Relay states set by TST 21.</summary>
    public string Relays { get; protected set; } = "";
    /// <summary>Device alarm bits of the RDD device block (8: maintenance).</summary>
    public int Alarm { get; set; }
    /// <summary>HC2 probes behind a transmitter, reached with HCC.</summary>
    public List<AsciiDevice> HccProbes { get; } = [];
    public DateTime Time { get; set; } = DateTime.Now;
    public List<string> Received { get; } = [];

    /// <summary>The reply to a frame as the bytes that go out.</summary>
    public virtual byte[] HandleBytes(string frame) => Encoding.UTF8.GetBytes(Handle(frame));

    /// <summary>Answers one request frame ("{" id addr CMD [" " data] checksum CR) with a reply frame.</summary>
    public virtual string Handle(string frame)
    {
        var body = frame.TrimEnd('\r');
        if (body.Length < 7 || body[0] != '{')
            return "";
        body = body.Substring(4, body.Length - 5); // drop "{", id, address and the checksum
        lock (Received)
            Received.Add(body);
        var space = body.IndexOf(' ');
        var command = space < 0 ? body : body[..space];
        var data = space < 0 ? "" : body[(space + 1)..];
        if (command == "HCC")
            return Hcc(data);
        var answer = Answer(command, data);
        return Reply(answer.Command ?? command, answer.Data);
    }

    protected string Reply(string command, string data) =>
        "{" + IdChar + BusAddress.ToString("00") + command.ToLowerInvariant()[..Math.Min(3, command.Length)] + " " + data + "}\r";

    protected virtual (string? Command, string Data) Answer(string command, string data)
    {
        var items = data.Split(';');
        switch (command)
        {
            case "RDD":
                return (null, Measurement());
            case "ERD":
                return (null, Read(int.Parse(items[1]), int.Parse(items[2])));
            case "EWR":
                var address = int.Parse(items[1]);
                for (int i = 2; i < items.Length && items[i].Length > 0; i++)
                    Memory[address + i - 2] = byte.Parse(items[i]);
                return (null, "OK");
            case "REN":
                BusAddress = int.Parse(items[1]);
                return (null, "OK");
            case "TID":
                if (data.Length > 0)
                    Time = StandIn.Epoch2000.AddSeconds(uint.Parse(items[0]));
                return (null, data.Length > 0 ? "OK" : Seconds(Time) + ";");
            case "HCA":
                return (null, Adjust(int.Parse(items[1]), int.Parse(items[2]), items[3]));
            case "RDSX":
            case "RDS":
                return ("rds", $"0;0;{Memory[Acquired.Count]};0;0;0;?;0;?;");
            case "TST":
                return (null, Test(int.Parse(items[0]), items));
            case "FLA":
                return (null, "OK");
            default:
                return ("xxx", "ERR");
        }
    }

    protected static string Seconds(DateTime time) => StandIn.Seconds(time).ToString("D10");

    protected string Read(int address, int length)
    {
        var sb = new StringBuilder();
        for (int i = 0; i < length; i++)
            sb.Append(Memory[address + i].ToString("D3")).Append(';');
        return sb.ToString();
    }

    protected virtual string Measurement()
    {
        var sb = new StringBuilder();
        foreach (var p in HccProbes.Count > 0 ? HccProbes.Select(h => h.Probes[0]) : Probes)
            sb.Append(string.Create(Inv, $"001;{p.Humi:0.00##};%rh;0;=;{p.Temp:0.00};°C;0;=;{p.CalcType};{p.Calc:0.00};°C;0;=;{Type};{Version};{Serial};{Name};0;"));
        if (Pressure is float pressure)
            sb.Append(string.Create(Inv, $"003;{pressure:0.00};Pa;0;=;DP;"));
        foreach (var block in ExtraBlocks)
            sb.Append(block);
        if (HccProbes.Count > 0 || ExtraBlocks.Count > 0 || Pressure is not null)
            sb.Append($"006;{Type};{Version};{Serial};{Name};{Alarm};");
        return sb.ToString();
    }

    /// <summary>Acquired humidity points in memory: count, then raw, reference and temperature tables.</summary>
    protected virtual (int Count, int Raw, int Ref, int Temp) Acquired => (1282, 678, 878, 1078);

    /// <summary>Decimals of the last acquired reference as it was sent.</summary>
    private int _ReferenceDecimals = 2;

    /// <summary>Reference as stored in the acquired table: in units of its last decimal ("45.00" in hundredths, "00.7530" in ten-thousandths).</summary>
    protected virtual ushort EncodeReference(float humi) => (ushort)Math.Round(humi * Math.Pow(10, _ReferenceDecimals));

    protected virtual float DecodeReference(ushort value) => (float)(value / Math.Pow(10, _ReferenceDecimals));

    /// <summary>HCA probe;parameter;action;value: humidity (1) acquire, adjust, clear; temperature (2) adjust.</summary>
    private string Adjust(int parameter, int action, string text)
    {
        var value = float.Parse(text, Inv);
        var probe = Probes[0];
        var (countAddress, raw, reference, temp) = Acquired;
        int count = Memory[countAddress];
        switch (parameter, action)
        {
            case (1, 0):
                _ReferenceDecimals = text.Contains('.') ? text.Length - text.IndexOf('.') - 1 : 0;
                BitConverter.GetBytes((short)(probe.Humi * 100)).CopyTo(Memory, raw + count * 2);
                BitConverter.GetBytes(EncodeReference(value)).CopyTo(Memory, reference + count * 2);
                BitConverter.GetBytes((short)(probe.Temp * 100)).CopyTo(Memory, temp + count * 2);
                Memory[countAddress] = (byte)(count + 1);
                break;
            case (1, 1) when count > 0:
                probe.Humi += DecodeReference(BitConverter.ToUInt16(Memory, reference)) - BitConverter.ToInt16(Memory, raw) / 100f;
                Memory[countAddress] = 0;
                break;
            case (1, 3):
                Memory[countAddress] = 0;
                break;
            case (2, 1):
                probe.Temp = value;
                break;
        }
        return "OK";
    }

    // Acquired pressure points of a pressure transmitter: count (ushort), then per point the raw,
    // measured, reference and ambient pressure as floats
    private const int PressurePoints = 19456;

    /// <summary>TST number;parameters: the pressure adjust and relay tests; any other test answers OK.</summary>
    protected virtual string Test(int number, string[] items)
    {
        int count = BitConverter.ToUInt16(Memory, PressurePoints);
        switch (number)
        {
            case 21:
                Relays = items[1];
                break;
            case 41 or 42:
                Pressure = 0;
                break;
            case 45:
                Probes[0].Temp = float.Parse(items[2], Inv);
                break;
            case 51:
                var point = PressurePoints + 2 + count * 16;
                BitConverter.GetBytes(Pressure ?? 0).CopyTo(Memory, point);
                BitConverter.GetBytes(Pressure ?? 0).CopyTo(Memory, point + 4);
                BitConverter.GetBytes(float.Parse(items[2], Inv)).CopyTo(Memory, point + 8);
                BitConverter.GetBytes((ushort)(count + 1)).CopyTo(Memory, PressurePoints);
                break;
            case 52 when count > 0:
                var offset = 0f;
                for (int i = 0; i < count; i++)
                    offset += BitConverter.ToSingle(Memory, PressurePoints + 2 + i * 16 + 8) - BitConverter.ToSingle(Memory, PressurePoints + 2 + i * 16 + 4);
                Pressure += offset / count;
                BitConverter.GetBytes((ushort)0).CopyTo(Memory, PressurePoints);
                break;
            case 53:
                var index = int.Parse(items[1]);
                if (index == 255)
                    count = 0;
                else if (index < count)
                {
                    Array.Copy(Memory, PressurePoints + 2 + (index + 1) * 16, Memory, PressurePoints + 2 + index * 16, (count - index - 1) * 16);
                    count--;
                }
                BitConverter.GetBytes((ushort)count).CopyTo(Memory, PressurePoints);
                break;
        }
        return "OK;";
    }

    /// <summary>HCC n;COMMAND data: the command goes to probe n ('0'.. or 'A'..), which answers itself.</summary>
    private string Hcc(string data)
    {
        var index = data[0] >= 'A' ? data[0] - 'A' : data[0] - '0';
        if (index >= HccProbes.Count)
            return Reply("hcc", "ERR");
        var probe = HccProbes[index];
        return probe.Handle("{" + probe.IdChar + "99" + data[2..] + "}\r");
    }
}

/// <summary>A CRP5: its own numbering of the relay, maintenance and pressure adjust tests.</summary>
public class Crp5Device : AsciiDevice
{
    protected override string Test(int number, string[] items)
    {
        switch (number)
        {
            case 5:
                Alarm = items[1] == "1" ? Alarm | 8 : Alarm & ~8;
                break;
            case 21:
                Relays = items[1] + ";" + items[2];
                break;
            case 45:
                Pressure = float.Parse(items[3], Inv);
                break;
            case 46:
                Pressure = 0;
                break;
        }
        return "OK;";
    }
}

/// <summary>
/// An HC2-LDP: its acquired points lie at 270 (count), 305, 505 and 705; a reference below 10 %rh
/// is stored in thousandths, from 10 %rh on as 10000 + hundredths.
/// </summary>
public class LowDpDevice : AsciiDevice
{
    protected override (int Count, int Raw, int Ref, int Temp) Acquired => (270, 305, 505, 705);

    protected override ushort EncodeReference(float humi) => (ushort)(humi < 10 ? humi * 1000 : 10000 + humi * 100);

    protected override float DecodeReference(ushort value) => value > 10000 ? (value - 10000) / 100f : value / 1000f;
}
