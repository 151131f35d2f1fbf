/*
 * Presents an HL20 logger's log, device, display, unit, fixed-value and alarm settings as one flat
 * property set. It converts them to and from two inner objects, HL20LogSettings and
 * HL20Properties, which hold the device data format. Reading has two parts, log settings then
 * properties. Writing has one log-settings part plus one part per property write command.
 * SetReadPart and SetWritePart share one index, which DeSerialize and Serialize use to pick the
 * inner object, so each part's Set call must come right before its exchange.
 */
using System.ComponentModel;
using System.Text;
using System.Text.Json.Serialization;
using AltaTix.Interfaces;
using IxlaVia.HL20;
using static IxlaVia.HygroClip;

namespace AltaTix.Device;

public class HL20MultiProperties : PropertyBase
{
    // Logg Settings
    [Category("LogSettings")]
    public DeviceLogSettings.eLogStatus Status { get; set; }
    [Category("LogSettings")]
    public DeviceLogSettings.eLogMode Mode { get; set; }
    [Category("LogSettings")]
    public TimeSpan Intervall { get; set; }
    [Category("LogSettings")]
    public DateTime StartTime { get; private set; }
    [Category("LogSettings")]
    public int Size { get; private set; }

    //Device Settings
    [Category("Device")]
    public bool EnableHumiLimit { get; set; }
    [Category("Device")]
    public string Description { get; set; } = "";
    [Category("Device")]
    public HL20Properties.eHl20Calculation Calculation { get; set; }

    //Display Settings
    [Category("Display")]
    public HL20Properties.eDisplayAccuracy DisplayAccuracy { get; set; }
    [Category("Display")]
    public DeviceProperties.eDisplayMode DisplayMode { get; set; }
    [Category("Display")]
    public HL20Properties.eHl20Backlight BacklightMode { get; set; }
    [Category("Display")]
    public HL20Properties.eDisplayTimeout DisplayTimeout { get; set; }
    [Category("Display")]
    public byte DisplayKontrast { get; set; }

    //Unit Settings
    [Category("Unit")]
    public DeviceProperties.eTempUnit UnitTemp { get; set; }
    [Category("Unit")]
    public string HumiUnit { get; set; } = "";

    //Fix Value 1Settings
    [Category("FixValueHumi")]
    public bool FixValue1Enable { get; set; }
    [Category("FixValueHumi")]
    public float FixValue1 { get; set; }
    //Fix Value 2Settings
    [Category("FixValueTemp")]
    public bool FixValue2Enable { get; set; }
    [Category("FixValueTemp")]
    public float FixValue2 { get; set; }

    //Alarm 1 Settings
    [Category("Alarm Humi")]
    public bool Alarm1Enable { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Low { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Hi { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Hy { get; set; }
    //Alarm 2 Settings
    [Category("Alarm Temp")]
    public bool Alarm2Enable { get; set; }
    [Category("Alarm Temp")]
    public float Alarm2Low { get; set; }
    [Category("Alarm Temp")]
    public float Alarm2Hi { get; set; }
    [Category("Alarm Temp")]
    public float Alarm2Hy { get; set; }
    //Alarm 3 Settings
    [Category("Alarm Calc")]
    public bool Alarm3Enable { get; set; }
    [Category("Alarm Calc")]
    public float Alarm3Low { get; set; }
    [Category("Alarm Calc")]
    public float Alarm3Hi { get; set; }
    [Category("Alarm Calc")]
    public float Alarm3Hy { get; set; }

    private byte[] _ReadCommand = [];
    private byte[] _WriteCommand = [];
    private int _PartIndex = 0;

    /// <summary>
    /// Inner objects that hold the device-side data and command strings; JsonIgnore leaves them
    /// out, so only the flat properties are saved.
    /// </summary>
    [JsonIgnore] protected HL20Properties _Properties = new();
    [JsonIgnore] protected HL20LogSettings _LoggSettings = new();
    [Browsable(false)] public override int ReadPartsCount => 2;

    [Browsable(false)] public override int WritePartsCount => _WriteParts;
    private readonly int _WriteParts;


    [Browsable(false)] public override byte[] ReadCommand => _ReadCommand;

    [Browsable(false)] public override byte[] WriteCommand => _WriteCommand;

    public HL20MultiProperties()
    {
        // Write part 0 is the log settings, so there is one part more than there are property
        // write commands: three commands give four parts.
        _WriteParts = _Properties.WriteCommand.Length + 1;
    }

    public override void SetWritePart(int index)
    {
        _PartIndex = index;

        if (index == 0)
        {
            // Index 0 always sends the first log-settings write command; index n sends property
            // write command n-1.
            _WriteCommand = Encoding.UTF8.GetBytes(_LoggSettings.WriteCommand[0]);
        }
        else
        {
            _WriteCommand = Encoding.UTF8.GetBytes(_Properties.WriteCommand[index - 1]);
        }
    }

    public override void SetReadPart(int index)
    {
        _PartIndex = index;

        if (index == 0)
        {
            _ReadCommand = Encoding.UTF8.GetBytes(_LoggSettings.ReadCommand);
        }
        else if (index == 1)
        {
            _ReadCommand = Encoding.UTF8.GetBytes(_Properties.ReadCommand);
        }
    }

    public override void DeSerialize(MemoryStream data)
    {
        // Reads every byte from the current stream position to the end.
        var rx = data.ReadString((int)(data.Length - data.Position));

        // Carriage returns and closing braces are removed anywhere in the reply, not just at its
        // end, before the text goes to the inner parser.
        if (rx.Contains('\r'))
        {
            rx = rx.Replace("\r", "");
        }
        if (rx.Contains('}'))
        {
            rx = rx.Replace("}", "");
        }

        // Part indexes other than 0 and 1 leave every property unchanged.
        if (_PartIndex == 0)
        {
            DeSerializeLoggSettings(ref rx);
        }
        else if (_PartIndex == 1)
        {
            DeSerializeProperties(ref rx);
        }
    }

    /// <summary>
    /// Lets the inner object parse the reply, then copies its fields one by one onto the flat
    /// properties.
    /// </summary>
    protected void DeSerializeProperties(ref string rx)
    {
        _Properties.SetData(ref rx);

        Description = _Properties.Description;
        EnableHumiLimit = _Properties.EnableHumiLimit;
        // These casts convert enums by numeric value, so the inner and outer enum members must
        // match by number; the same holds for the casts in SerializeProperties.
        Calculation = (HL20Properties.eHl20Calculation)_Properties.Calculation;
        DisplayMode = _Properties.DisplayMode;
        DisplayAccuracy = (HL20Properties.eDisplayAccuracy)_Properties.DisplayAccuracy;
        DisplayKontrast = _Properties.DisplayKontrast;
        BacklightMode = (HL20Properties.eHl20Backlight)_Properties.BacklightMode;
        DisplayTimeout = _Properties.DisplayTimeout;
        UnitTemp = _Properties.UnitTemp;
        HumiUnit = _Properties.HumiUnit;

        FixValue1Enable = _Properties.FixValue1Enable;
        FixValue1 = _Properties.FixValue1;
        FixValue2Enable = _Properties.FixValue2Enable;
        FixValue2 = _Properties.FixValue2;

        Alarm1Enable = _Properties.Alarm1Enable;
        Alarm1Hi = _Properties.Alarm1Hi;
        Alarm1Low = _Properties.Alarm1Low;
        Alarm1Hy = _Properties.Alarm1Hy;

        Alarm2Enable = _Properties.Alarm2Enable;
        Alarm2Hi = _Properties.Alarm2Hi;
        Alarm2Low = _Properties.Alarm2Low;
        Alarm2Hy = _Properties.Alarm2Hy;

        Alarm3Enable = _Properties.Alarm3Enable;
        Alarm3Hi = _Properties.Alarm3Hi;
        Alarm3Low = _Properties.Alarm3Low;
        Alarm3Hy = _Properties.Alarm3Hy;
    }

    /// <summary>
    /// Within this class, Size and StartTime are set only here, after the inner object parses the
    /// reply.
    /// </summary>
    protected void DeSerializeLoggSettings(ref string rx)
    {
        _LoggSettings.SetData(ref rx);

        // Weird but Logg Settings Start Time needs 90 seconds adding and seconds reseting
        Status = _LoggSettings.Status;
        Mode = _LoggSettings.Mode;
        Intervall = _LoggSettings.Intervall;
        StartTime = FixIncorrectlyWrittenDateTime(_LoggSettings.StartTime);
        Size = _LoggSettings.Size;
    }

    private static DateTime FixIncorrectlyWrittenDateTime(DateTime loggSettingsStartTime)
    {
        // Example: a stored 10:15:45 becomes 10:17:15 and then 10:17:00. Milliseconds are dropped
        // too, and the result's Kind is Unspecified.
        var correctedTime = loggSettingsStartTime.AddSeconds(90);

        return new DateTime(correctedTime.Year, correctedTime.Month, correctedTime.Day, correctedTime.Hour, correctedTime.Minute, 00);
    }

    public override void Serialize(MemoryStream ms)
    {
        string data;

        if (_PartIndex == 0)
        {
            // Parts 0 and 1 first copy the flat properties into the inner object, then send its
            // first data string.
            data = SerializeLoggSettings()[0];
        }
        else if (_PartIndex == 1)
        {
            data = SerializeProperties()[0];
        }
        else
        {
            // Later parts use the inner properties without copying, so they carry the values
            // copied during part 1; part 1 must be serialized before them in the same write.
            data = _Properties.GetData()[_PartIndex-1];
        }

        var rx = Encoding.UTF8.GetBytes(data);

        ms.Write(rx, 0, rx.Length);
    }

    protected virtual string[] SerializeProperties()
    {
        _Properties.Description = Description;
        _Properties.EnableHumiLimit = EnableHumiLimit;
        _Properties.Calculation = (DeviceProperties.eCalculation)Calculation;
        _Properties.BacklightMode = (DeviceProperties.eBacklight)BacklightMode;
        _Properties.DisplayTimeout = DisplayTimeout;
        _Properties.DisplayMode = DisplayMode;
        _Properties.DisplayAccuracy = (byte)DisplayAccuracy;
        _Properties.DisplayKontrast = DisplayKontrast;
        _Properties.UnitTemp = UnitTemp;
        _Properties.HumiUnit = HumiUnit;

        _Properties.FixValue1Enable = FixValue1Enable;
        _Properties.FixValue1 = FixValue1;
        _Properties.FixValue2Enable = FixValue2Enable;
        _Properties.FixValue2 = FixValue2;

        _Properties.Alarm1Enable = Alarm1Enable;
        _Properties.Alarm1Hi = Alarm1Hi;
        _Properties.Alarm1Low = Alarm1Low;
        _Properties.Alarm1Hy = Alarm1Hy;

        _Properties.Alarm2Enable = Alarm2Enable;
        _Properties.Alarm2Hi = Alarm2Hi;
        _Properties.Alarm2Low = Alarm2Low;
        _Properties.Alarm2Hy = Alarm2Hy;

        _Properties.Alarm3Enable = Alarm3Enable;
        _Properties.Alarm3Hi = Alarm3Hi;
        _Properties.Alarm3Low = Alarm3Low;
        _Properties.Alarm3Hy = Alarm3Hy;

        // The returned array is indexed by write part minus one, matching the order of the
        // property write commands.
        return _Properties.GetData();
    }

    protected virtual string[] SerializeLoggSettings()
    {
        _LoggSettings.Status = Status;
        _LoggSettings.Mode = Mode;
        _LoggSettings.Intervall = Intervall;
        // Sends the corrected start time from the last read, not the raw device value.
        _LoggSettings.StartTime = StartTime;

        return _LoggSettings.GetData();
    }
}
