// Stand-in for the AZ instruments (CF1, HF1 handhelds, CL11 and CP11 loggers) on a loopback TCP
// port (served by the ASCII stand-in's CR-framed listener) that the serial stand-in puts behind a
// serial port. It answers their requests (command letter, parameters, CR) with ASCII text ending
// in CR, keeps what is written, and sends its log as raw blocks. It is a test device, not a rebuilt instrument.
using System.Globalization;
using System.Text;
using IxlaViaDevice;

namespace AzInstrument;

public class Instrument
{
    private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    /// <summary>cf1, hf1, cl11 or cp11.</summary>
    public string Kind { get; set; } = "cf1";
    public float Temp { get; set; } = 22.5f;
    public float Humi { get; set; } = 41.0f;
    public float CO2 { get; set; } = 650f;
    public string Settings { get; set; } = "0;1000";
    public int StartMode { get; set; }
    public int Interval { get; set; } = 60;
    public bool Logging { get; set; }
    public DateTime Time { get; set; } = DateTime.Now;
    /// <summary>The log: time, humidity, temperature (°F for a CL11, °C for a CP11), CO2.</summary>
    public List<(DateTime Time, float Humi, float Temp, float CO2)> Log { get; } = [];

    private int RecordSize => Kind == "cl11" ? 12 : 10;

    /// <summary>Answers one request; the log download answers with its blocks.</summary>
    public byte[] Handle(string request)
    {
        var command = request[0];
        var data = request[1..].TrimEnd('\r');
        var f = data.Split(';');
        string answer = command switch
        {
            'V' => $"{Kind.ToUpperInvariant()};1.05",
            'M' when Kind == "hf1" => string.Create(Inv, $"{Temp:0.0};{Humi:0.0}"),
            'M' => string.Create(Inv, $"{Temp:0.0};{Humi:0.0};{CO2:0}"),
            'P' => Settings,
            'Q' => Set(() => Settings = data),
            'S' => $"{StartMode};{Interval};{Log.Count}",
            'W' => Set(() => (StartMode, Interval, Logging) = (int.Parse(f[0]), int.Parse(f[1]), f[0] != "0")),
            'X' => Set(() => Logging = false),
            'T' => $"{Time:yyyy-MM-dd HH:mm:ss}",
            'C' => Set(() => Time = DateTime.ParseExact(data, "yyyy-MM-dd HH:mm:ss", Inv)),
            'A' => Set(() => Humi = float.Parse(data, Inv)),
            'D' => "",
            _ => "ERR",
        };
        return command == 'D' ? Blocks() : Encoding.ASCII.GetBytes(answer + "\r");
    }

    private static string Set(Action set)
    {
        set();
        return "OK";
    }

    /// <summary>The log as blocks: start byte 0x02, 20 records (unused ones 0xFF), XOR checksum.</summary>
    private byte[] Blocks()
    {
        var ms = new MemoryStream();
        for (int first = 0; first < Log.Count; first += 20)
        {
            var block = new byte[1 + 20 * RecordSize + 1];
            block[0] = 0x02;
            Array.Fill(block, (byte)0xFF, 1, 20 * RecordSize);
            for (int i = 0; i < 20 && first + i < Log.Count; i++)
            {
                var (time, humi, temp, co2) = Log[first + i];
                var at = 1 + i * RecordSize;
                BitConverter.GetBytes(StandIn.Seconds(time)).CopyTo(block, at);
                BitConverter.GetBytes((ushort)Math.Round(humi * 10)).CopyTo(block, at + 4);
                BitConverter.GetBytes((short)Math.Round(temp * 10)).CopyTo(block, at + 6);
                BitConverter.GetBytes((ushort)co2).CopyTo(block, at + 8);
            }
            block[^1] = block.Take(block.Length - 1).Aggregate((byte)0, (x, b) => (byte)(x ^ b));
            ms.Write(block);
        }
        return ms.ToArray();
    }
}
