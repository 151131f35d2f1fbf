/*
 * Presents a logger's settings as editable properties and converts them to and from the device's
 * text commands part by part: part 0 holds the general properties and temperature alarm, part 1
 * the log settings, and part 2 the auto-start settings. SetReadPart or SetWritePart must be called
 * before DeSerialize or Serialize, because both pick their part from the index stored there.
 * Helper objects per part do the actual text parsing and formatting, and this class copies values
 * between them and its own properties. Auto-start handling does nothing here and can be overridden
 * by subclasses.
 */
namespace AltaTix.Device;

using AltaTix.Interfaces.Interface;
using IxlaVia.HL1;

using System.ComponentModel;
using System.Text;
using System.Text.Json.Serialization;

public class AzMultiProperties : PropertyBase, IAutoStartSettingsConverter
{
    [Category("Device")]
    public String Description { get; set; } = "";
    [Category("Alarm Temp")]
    public Boolean Alarm2Enable { get; set; } = false;
    [Category("Alarm Temp")]
    public Single Alarm2Hi { get; set; }
    [Category("Alarm Temp")]
    public Single Alarm2Low { get; set; }
    [Category("Alarm Temp")]
    public Single Alarm2Hysterese { get; set; }
    [Category("LogSettings")]
    public Boolean LoggingEnabled { get; set; } = false;
    [Category("LogSettings")]
    public HL1DeviceLogConfig.eLogMode LoggingMode { get; set; }
    [Category("LogSettings")]
    public TimeSpan LoggingInterval { get; set; }
    /// <summary>
    /// LoggingStartTime and LoggingSize are filled only when part 1 is deserialized from the
    /// device; Serialize writes LoggingSize nowhere.
    /// </summary>
    [Category("LogSettings")]
    public DateTime LoggingStartTime { get; private set; }
    [Category("LogSettings")]
    public Int32 LoggingSize { get; private set; }
    [Category("Device")]
    public HL1DeviceProperties.eTempUnit UnitTemp { get; set; }
    [Category("Device")]
    public Boolean MenuKeyOnlyMode { get; set; }

    /// <summary>
    /// Command bytes for the current part, set by SetReadPart and SetWritePart; they stay empty
    /// until one is called, and an index other than 0, 1 or 2 keeps the previous bytes.
    /// </summary>
    private byte[] _ReadCommand = Array.Empty<byte>();
    private byte[] _WriteCommand = Array.Empty<byte>();
    [Browsable(false)] public override int ReadPartsCount => 2;
    [Browsable(false)] public override int WritePartsCount => 2;
    [Browsable(false)] public override Byte[] ReadCommand => _ReadCommand;
    [Browsable(false)] public override Byte[] WriteCommand => _WriteCommand;

    /// <summary>
    /// The per-part helpers are excluded from JSON so only the public properties are serialized.
    /// </summary>
    [JsonIgnore] protected HL1DeviceProperties lu = new HL1DeviceProperties();
    [JsonIgnore] protected HL1DeviceLogConfig _LoggSettings = new HL1DeviceLogConfig();
    [JsonIgnore] protected HL1LogAutoStartStopConfiguration _LoggAutoStartStopConfig = new HL1LogAutoStartStopConfiguration();

    /// <summary>
    /// Shared by both SetReadPart and SetWritePart, so whichever was called last decides what
    /// DeSerialize and Serialize handle.
    /// </summary>
    private Int32 _PartIndex;

    public override void SetWritePart(Int32 index)
    {
        _PartIndex = index;

        // Only the first write command of each helper is used.
        if (index == 0)
            _WriteCommand = Encoding.UTF8.GetBytes(lu.WriteCommand[0]);

        if (index == 1)
            _WriteCommand = Encoding.UTF8.GetBytes(_LoggSettings.WriteCommand[0]);
        
        if (index == 2)
            _WriteCommand = Encoding.UTF8.GetBytes(_LoggAutoStartStopConfig.WriteCommand[0]);
    }

    public override void SetReadPart(Int32 index)
    {
        _PartIndex = index;

        if (index == 0)
            _ReadCommand = Encoding.UTF8.GetBytes(lu.ReadCommand);

        if (index == 1)
            _ReadCommand = Encoding.UTF8.GetBytes(_LoggSettings.ReadCommand);
        
        if (index == 2)
            _ReadCommand = Encoding.UTF8.GetBytes(_LoggAutoStartStopConfig.ReadCommand);
    }

    public override void DeSerialize(MemoryStream data)
    {
        // The rest of the stream is read as text, and carriage returns and closing braces are
        // stripped before any helper parses it.
        var lm_data = data.ReadString((Int32)(data.Length - data.Position));
		if (lm_data.Contains('\r')) lm_data = lm_data.Replace("\r", "");
		if (lm_data.Contains('}')) lm_data = lm_data.Replace("}", "");

		if (_PartIndex == 0)        // First Part
			DeSerializeProperties(ref lm_data);
        else if (_PartIndex == 1)   // Second Part LogSettings
        {
            _LoggSettings.SetData(ref lm_data);
            LoggingEnabled = _LoggSettings.LoggingEnabled;
            LoggingMode = _LoggSettings.LoggingMode;
            // The device gives the interval in seconds, so 600 becomes 10 minutes; Serialize
            // converts back and truncates fractions, so 90.7 seconds go out as 90.
            LoggingInterval = TimeSpan.FromSeconds(_LoggSettings.LoggingInterval);
            LoggingStartTime = _LoggSettings.LoggingStartTime;
            LoggingSize = _LoggSettings.LoggingSize;
        }
        else if (_PartIndex == 2)   // Third Part AutoStart Settings
        {
            // Does nothing in this class; a subclass that handles auto-start overrides it.
            DeSerializeAutoStart(ref lm_data);
        }
    }

    protected virtual void DeSerializeProperties(ref string rx)
    {
        lu.SetData(ref rx);

        Alarm2Enable = lu.Alarm2Enable;
        Alarm2Hi = lu.Alarm2Hi;
        Alarm2Low = lu.Alarm2Low;
        Alarm2Hysterese = lu.Alarm2Hy;
        Description = lu.Description;
        UnitTemp = lu.UnitTemp;
        MenuKeyOnlyMode = lu.MenuKeyOnlyMode;
    }

    public virtual void DeSerializeAutoStart(ref string rx)
    {
    }

    public override void Serialize(MemoryStream ms)
    {
        // A one-element placeholder that the branch for the current part replaces.
        string[] lm_datas = new string[1];

		if (_PartIndex == 0)       // First Part
            lm_datas = SerializeProperties();
        else if (_PartIndex == 1)  // Second Part LogSettings
        {
            _LoggSettings.LoggingEnabled = LoggingEnabled;
            _LoggSettings.LoggingMode = LoggingMode;
            _LoggSettings.LoggingInterval = (Int32)LoggingInterval.TotalSeconds;
            _LoggSettings.LoggingStartTime = LoggingStartTime;
            lm_datas = _LoggSettings.GetData();
        }
        else if (_PartIndex == 2)  // Third Part AutoStart Settings
            lm_datas = SerializeAutoStart();

         // Only the first string from the helper is written to the stream.
         byte[] lm_Result = Encoding.UTF8.GetBytes(lm_datas[0]);
        ms.Write(lm_Result, 0, lm_Result.Length);
    }

    public virtual string[] SerializeAutoStart()
    {
        return [];
    }

    protected virtual string[] SerializeProperties()
    {
        // The edited values are copied into lu before formatting, so GetData uses them while every
        // other field of lu keeps what the last read put there.
        lu.Alarm2Enable = Alarm2Enable;
        lu.Alarm2Hi = Alarm2Hi;
        lu.Alarm2Low = Alarm2Low;
        lu.Alarm2Hy = Alarm2Hysterese;
        lu.Description = Description;
        lu.UnitTemp = UnitTemp;
        lu.MenuKeyOnlyMode = MenuKeyOnlyMode;

        return lu.GetData();
    }
}
