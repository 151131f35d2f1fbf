// The logging instruments of the ASCII device stand-in: an HL20/HL21 logger and an HP32 handheld
// with log files and batches. Each keeps a small log that its commands read, start, stop and delete.
using System.Globalization;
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
    private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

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
