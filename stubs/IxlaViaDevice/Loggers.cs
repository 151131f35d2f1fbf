// The logging instruments of the ASCII device stand-in: an HL20/HL21 logger and an HP32 handheld
// with log files and batches. Each keeps a small log that its commands read, start, stop and delete.
using System.Text;

namespace IxlaViaDevice;

/// <summary>HL20/HL21: LGC log settings, RDSX status with the device time, HRD log download.</summary>
public class Hl20Device : AsciiDevice
{
    public int LogStatus { get; set; }
    public int LogMode { get; set; }
    public int Interval5 { get; set; } = 12;
    public uint Start5 { get; set; }
    public List<(float Humi, float Temp)> Log { get; } = [];

    protected override (string? Command, string Data) Answer(string command, string data)
    {
        var items = data.Split(';');
        switch (command)
        {
            case "LGC" when data.Length > 0:
                (LogStatus, LogMode, Interval5, Start5) = (int.Parse(items[0]), int.Parse(items[1]), int.Parse(items[2]), uint.Parse(items[3]));
                return (null, "OK");
            case "LGC":
                return (null, $"{LogStatus};{LogMode};{Interval5};{Start5};{Log.Count};");
            case "RDSX":
                return ("rds", $"4050;0;0;0;{(LogStatus is 1 or 2 ? 1 : 0)};0;?;0;{Seconds(Time)};?;");
            case "HRD":
                var sb = new StringBuilder();
                foreach (var (humi, temp) in Log)
                {
                    // 24 bits, low byte first: humidity in tenths (10 bits), temperature as (t + 100) * 20
                    var value = (int)Math.Round(humi * 10) | (int)Math.Round((temp + 100) * 20) << 10;
                    sb.Append($"{value & 0xFF:X2}{value >> 8 & 0xFF:X2}{value >> 16:X2}");
                }
                return (null, sb.ToString());
            default:
                return base.Answer(command, data);
        }
    }
}

/// <summary>
/// HP32: RDS status, LGC logging switch, RDSL/LRD/DLL for the 8 log files and RDSB/BRD/DLB for the
/// 8 batches; settings and file names lie in its memory.
/// </summary>
public class Hp32Device : AsciiDevice
{
    public bool LoggingEnabled { get; set; }
    public int LoggingInterval { get; set; } = 60;
    public int LoggingFileIndex { get; set; }
    public List<(DateTime Time, float Humi, float Temp)>[] LogFiles { get; } = Enumerable.Range(0, 8).Select(_ => new List<(DateTime, float, float)>()).ToArray();
    public List<(DateTime Time, float Humi, float Temp)>[] Batches { get; } = Enumerable.Range(0, 8).Select(_ => new List<(DateTime, float, float)>()).ToArray();

    protected override (string? Command, string Data) Answer(string command, string data)
    {
        var items = data.Split(';');
        int Index() => int.Parse(items[0]);
        switch (command)
        {
            case "RDS":
                return (null, $"{Seconds(Time)};92%;");
            case "LGC" when data.Length > 0:
                (LoggingEnabled, LoggingInterval, LoggingFileIndex) = (items[0] == "1", int.Parse(items[1]), int.Parse(items[2]));
                if (LoggingEnabled)
                    LogFiles[LoggingFileIndex].Clear();
                return (null, "OK");
            case "LGC":
                return (null, $"{(LoggingEnabled ? 1 : 0)};{LoggingInterval};{LoggingFileIndex};");
            case "RDSL":
                var file = LogFiles[Index()];
                return (null, $"{Index()};{file.Count};{(file.Count > 0 ? Seconds(file[0].Time) : "0")};");
            case "RDSB":
                return (null, $"b {Index()};{Batches[Index()].Count};");
            case "LRD":
                return (null, $"{Index()};" + string.Concat(LogFiles[Index()].Select(e => string.Create(Inv, $"{Seconds(e.Time)};{e.Humi:0.00};{e.Temp:0.00};"))));
            case "BRD":
                return (null, $"{Index()};{Encoding.ASCII.GetString(Memory, 203 + (8 + Index()) * 12, 12).Trim()};" + string.Concat(Batches[Index()].Select((e, n) =>
                    string.Create(Inv, $"{n + 1};{Seconds(e.Time)};Humi;Temp;-;-;{e.Humi:0.00};{e.Temp:0.00};0;0;%rh;°C;-;-;"))));
            case "DLL":
                LogFiles[Index()].Clear();
                return (null, "OK");
            case "DLB":
                Batches[Index()].Clear();
                return (null, "OK");
            default:
                return base.Answer(command, data);
        }
    }
}

/// <summary>
/// DralaRix: RDD in the ASCII frame, settings in its own frame "{Aw" + 2-digit command
/// [";" data] "}" CR: 01 reads them, 02 (unit;setpoint) to 10 write one each.
/// </summary>
public class DralaRixDevice : AsciiDevice
{
    public string TempUnit { get; set; } = "C";
    public string Setpoint { get; set; } = "021.5";
    public string[] Settings { get; } = ["1", "0", "2", "050", "3", "", "", "1"];

    public override string Handle(string frame)
    {
        if (!frame.StartsWith("{Aw"))
            return base.Handle(frame);
        var body = frame.TrimEnd('\r').TrimEnd('}')[3..];
        var command = int.Parse(body[..2]);
        var items = body.Length > 3 ? body[3..].Split(';') : [];
        if (command == 1)
            return "{Aw01;" + string.Join(";", [TempUnit, Setpoint, .. Settings[..5], Time.ToString("HH:mm:ss"),
                Time.ToString("dd'/'MM'/'yy"), Settings[7], Serial.ToString(), Version.TrimStart('V')]) + "}\r";
        if (command == 2)
            (TempUnit, Setpoint) = (items[0], items[1]);
        else if (command is >= 3 and <= 10)
            Settings[command - 3] = items[0];
        return $"{{Aw{command:00};OK}}\r";
    }
}

/// <summary>
/// BL-1D (HL1 family): RDD with humidity, temperature (°F) and pressure, settings (RPR/PPR), log
/// configuration (LGC) and auto start/stop (LGA), status (RDS), clock (TID), humidity adjust (L),
/// clear (CLR), and the log download (HRD) as raw 12-byte records (big-endian humidity,
/// temperature, unused and pressure in tenths, then the time in seconds since 2000-01-01).
/// </summary>
public class Bl1dDevice : AsciiDevice
{
    private const string TimeFormat = "yyyy-MM-dd-HH.mm.ss";

    public float Humi { get; set; } = 45.0f;
    public float TempF { get; set; } = 71.6f;
    public float Pressure { get; set; } = 1013.2f;
    public string Settings { get; set; } = "1;10.0;80.0;1.0;1;20.0;90.0;1.0;BL-1D;1;0;1;0000;0;0.0;0.0;1.0;1;900.0;1100.0;1.0;10;";
    public string AutoStart { get; set; } = "0;0;0;0;";
    public bool LoggingEnabled { get; set; }
    public int LogMode { get; set; }
    public int LogInterval { get; set; } = 60;
    public DateTime LogStart { get; set; } = new(2026, 1, 1);
    public List<(DateTime Time, float Humi, float TempF, float Pressure)> Log { get; } = [];
    /// <summary>Bytes that the next download leaves out at its end, as a cut-off transfer.</summary>
    public int CutNextDownload { get; set; }

    public override byte[] HandleBytes(string frame) =>
        frame.Length > 7 && frame[4..7] == "HRD" ? Download() : base.HandleBytes(frame);

    protected override (string? Command, string Data) Answer(string command, string data)
    {
        var items = data.Split(';');
        switch (command)
        {
            case "RDD":
                return (null, string.Create(Inv, $"001;{Humi:0.0};%rh;0;=;{TempF:0.0};°F;0;=;{TempF - 20:0.0};°F;0;=;{Pressure:0.0};hPa;0;=;{Type};{Version};S{Serial};{Name};{Type};"));
            case "RPR":
                return (null, Settings);
            case "PPR":
                Settings = data;
                return (null, "OK");
            case "LGC" when data.Length > 0:
                (LoggingEnabled, LogMode, LogInterval) = (items[0] == "0", int.Parse(items[1]), int.Parse(items[2]));
                return (null, "OK");
            case "LGC":
                return (null, $"{(LoggingEnabled ? 0 : 1)};{LogMode};{LogInterval};{LogStart.ToString(TimeFormat, Inv)};{Log.Count};");
            case "LGA" when data.Length > 0:
                AutoStart = data;
                return (null, "OK");
            case "LGA":
                return (null, AutoStart);
            case "RDS":
                return (null, $"92%;{Time.ToString(TimeFormat, Inv)};{(LoggingEnabled ? 0 : 1)};1;");
            case "L": // reference in tenths (2 bytes, high first), then the period
                Humi = ((data[0] << 8) | data[1]) / 10f;
                return ("l  ", "OK");
            case "CLR":
                Log.Clear();
                return (null, "OK");
            default:
                return base.Answer(command, data);
        }
    }

    private byte[] Download()
    {
        var ms = new MemoryStream();
        foreach (var (time, humi, temp, pressure) in Log)
        {
            foreach (var value in new[] { humi, temp, 0f, pressure })
            {
                var tenths = (ushort)Math.Round(value * 10);
                ms.WriteByte((byte)(tenths >> 8));
                ms.WriteByte((byte)tenths);
            }
            var seconds = BitConverter.GetBytes(StandIn.Seconds(time));
            Array.Reverse(seconds);
            ms.Write(seconds);
        }
        var bytes = ms.ToArray()[..^CutNextDownload];
        CutNextDownload = 0;
        return bytes;
    }
}
