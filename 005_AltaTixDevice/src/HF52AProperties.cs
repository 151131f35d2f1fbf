/*
 * Holds the device settings block and converts it to and from the byte stream used by read command
 * 3,1 and write command 4,1. DeSerialize and Serialize walk the same fields in one fixed order, so
 * a value's position in the stream decides which property it fills. The System.ComponentModel
 * attributes only group properties in a property grid or hide them from it. DeSerialize also reads
 * two availability flags that Serialize never writes, and it calls SetHiddenCategories only after
 * those flags are set.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using System.ComponentModel;

namespace AltaTix.Device;

public class HF52AProperties : NfcPropertyBase
{
    /// <summary>
    /// Category only groups properties in the grid. The wire order comes from DeSerialize and
    /// Serialize, not from the order of declaration here.
    /// </summary>
    [Category("Device")]
    public string DeviceDescription { get; set; } = string.Empty;

    [Category("Device")]
    public byte DeviceFilter { get; set; }

    [Category("Device")]
    public bool ShowDetails { get; set; }

    [Category("Device")]
    public byte NoOutputChange { get; set; }

    [Category("Device")]
    public byte ProbeAdjustInterval { get; set; }

    [Category("Device")]
    public HF5AEnums.Calculation SelectedCalcType { get; set; }

    [Category("Device")]
    public float AmbiPressure { get; set; }

    // Alarm 1
    [Category("Alarm 1")]
    public bool Alarm1Enable { get; set; }
    [Category("Alarm 1")]
    public float Alarm1Hi { get; set; }
    [Category("Alarm 1")]
    public float Alarm1Low { get; set; }
    [Category("Alarm 1")]
    public float Alarm1Hysterese { get; set; }

    // Alarm 2
    [Category("Alarm 2")]
    public bool Alarm2Enable { get; set; }
    [Category("Alarm 2")]
    public float Alarm2Hi { get; set; }
    [Category("Alarm 2")]
    public float Alarm2Low { get; set; }
    [Category("Alarm 2")]
    public float Alarm2Hysterese { get; set; }

    // Alarm 3
    [Category("Alarm 3")]
    public bool Alarm3Enable { get; set; }
    [Category("Alarm 3")]
    public float Alarm3Hi { get; set; }
    [Category("Alarm 3")]
    public float Alarm3Low { get; set; }
    [Category("Alarm 3")]
    public float Alarm3Hysterese { get; set; }

    // Display
    [Browsable(false)]
    public HF5AEnums.DisplayOnOff DisplayLine3 { get; set; }
    [Browsable(false)]
    public HF5AEnums.DisplayBrightness DisplayBrightness { get; set; }
    [Category("Display")]
    public HF5AEnums.DisplayContrast DisplayContrast { get; set; }
    [Category("Display")]
    public bool DisplayUpsideDown { get; set; }
    [Category("Display")]
    public bool DisplayTrend { get; set; }
    [Category("Display")]
    public HF5AEnums.DispDecimal DisplayDecimal { get; set; }

    // Fixed Values
    [Category("Fixed Values")]
    public bool Fix1Enabled { get; set; }
    [Category("Fixed Values")]
    public float Fix1Value { get; set; }
    [Category("Fixed Values")]
    public bool Fix2Enabled { get; set; }
    [Category("Fixed Values")]
    public float Fix2Value { get; set; }
    [Category("Fixed Values")]
    public bool Fix3Enabled { get; set; }
    [Category("Fixed Values")]
    public float Fix3Value { get; set; }
    [Category("Fixed Values")]
    public HF5AEnums.ErrorValue ValueOnError { get; set; }

    // Analog Out 1
    [Category("Analog Out 1")]
    public HF5AEnums.OutputSource Output1Select { get; set; }
    [Browsable(false)]
    public HF5AEnums.OutputRange Output1Range { get; set; }
    [Category("Analog Out 1")]
    public float Output1ScaleLow { get; set; }
    [Category("Analog Out 1")]
    public float Output1ScaleHi { get; set; }

    // Analog Out 2
    [Category("Analog Out 2")]
    public HF5AEnums.OutputSource Output2Select { get; set; }
    [Browsable(false)]
    public HF5AEnums.OutputRange Output2Range { get; set; }
    [Category("Analog Out 2")]
    public float Output2ScaleLow { get; set; }
    [Category("Analog Out 2")]
    public float Output2ScaleHi { get; set; }

    // Units
    [Category("Units")]
    public string UnitHumi { get; set; } = string.Empty;
    [Category("Units")]
    public HF5AEnums.OutputUnit UnitValue1 { get; set; }
    [Category("Units")]
    public HF5AEnums.OutputUnit UnitValue2 { get; set; }
    [Category("Units")]
    public HF5AEnums.OutputUnit UnitValue3 { get; set; }

    // Interface
    [Browsable(false)]
    public ushort ModbusRTUAdress { get; set; }
    [Browsable(false)]
    public HF5AEnums.ModbusByteOrder ModbusByteOrder { get; set; }
    [Browsable(false)]
    public HF5AEnums.ModbusBaudrate ModbusBaudrate { get; set; }
    [Browsable(false)]
    public HF5AEnums.ModbusParityBit ModbusParityBit { get; set; }
    [Browsable(false)]
    public HF5AEnums.ModbusStopBit ModbusStopBit { get; set; }

    [Browsable(false)]
    public object ObjectData => this;

    [Browsable(false)]
    public int PartCount => 1;

    #region nfc command:
    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 3, 1 };
    [Browsable(false)]
    public override byte[] WriteCommand => new byte[] { 4, 1 };
    #endregion /nfc command

    #region nfc ExternalMethods
    /// <summary>
    /// Reads every field from the stream's current position in exactly the order Serialize writes
    /// them. Inserting, removing or resizing one read shifts every later value. Enumerations arrive
    /// as single bytes and are cast with no range check, so an unknown byte becomes an undefined
    /// enum value rather than an error.
    /// </summary>
    public override void DeSerialize(System.IO.MemoryStream ms)
    {
        DeviceDescription = ms.ReadString(24);
        // DeviceFilter, NoOutputChange and ProbeAdjustInterval are kept as raw bytes with no range
        // check.
        DeviceFilter = ms.ReadBYTE();
        ShowDetails = ms.ReadBool();
        NoOutputChange = ms.ReadBYTE();
        ProbeAdjustInterval = ms.ReadBYTE();

        // For example, byte 2 becomes (Calculation)2 whether or not the enum defines that member.
        SelectedCalcType = (HF5AEnums.Calculation)(byte)ms.ReadBYTE();
        AmbiPressure = ms.ReadFloat();

        Alarm1Enable = ms.ReadBool();
        Alarm1Hi = ms.ReadFloat();
        Alarm1Low = ms.ReadFloat();
        Alarm1Hysterese = ms.ReadFloat();

        Alarm2Enable = ms.ReadBool();
        Alarm2Hi = ms.ReadFloat();
        Alarm2Low = ms.ReadFloat();
        Alarm2Hysterese = ms.ReadFloat();

        Alarm3Enable = ms.ReadBool();
        Alarm3Hi = ms.ReadFloat();
        Alarm3Low = ms.ReadFloat();
        Alarm3Hysterese = ms.ReadFloat();

        DisplayLine3 = (HF5AEnums.DisplayOnOff)(byte)ms.ReadBYTE();
        DisplayBrightness = (HF5AEnums.DisplayBrightness)(byte)ms.ReadBYTE();
        DisplayContrast = (HF5AEnums.DisplayContrast)(byte)ms.ReadBYTE();
        DisplayUpsideDown = ms.ReadBool();
        DisplayTrend = ms.ReadBool();
        DisplayDecimal = (HF5AEnums.DispDecimal)ms.ReadBYTE();

        Fix1Enabled = ms.ReadBool();
        Fix1Value = ms.ReadFloat();
        Fix2Enabled = ms.ReadBool();
        Fix2Value = ms.ReadFloat();
        Fix3Enabled = ms.ReadBool();
        Fix3Value = ms.ReadFloat();
        ValueOnError = (HF5AEnums.ErrorValue)(byte)ms.ReadBYTE();

        Output1Select = (HF5AEnums.OutputSource)(byte)ms.ReadBYTE();
        Output1Range = (HF5AEnums.OutputRange)(byte)ms.ReadBYTE();
        // The high scale value comes before the low one here and in Serialize, although the
        // properties declare Low first. Follow this order, not the class layout, when changing the
        // format.
        Output1ScaleHi = ms.ReadFloat();
        Output1ScaleLow = ms.ReadFloat();

        Output2Select = (HF5AEnums.OutputSource)(byte)ms.ReadBYTE();
        Output2Range = (HF5AEnums.OutputRange)(byte)ms.ReadBYTE();
        Output2ScaleHi = ms.ReadFloat();
        Output2ScaleLow = ms.ReadFloat();

        // The width of 6 must match Write(UnitHumi, 6) in Serialize.
        UnitHumi = ms.ReadString(6);
        UnitValue1 = (HF5AEnums.OutputUnit)(byte)ms.ReadBYTE();
        UnitValue2 = (HF5AEnums.OutputUnit)(byte)ms.ReadBYTE();
        UnitValue3 = (HF5AEnums.OutputUnit)(byte)ms.ReadBYTE();

        ModbusRTUAdress = ms.ReadUShort();
        ModbusByteOrder = (HF5AEnums.ModbusByteOrder)(byte)ms.ReadBYTE();
        ModbusBaudrate = (HF5AEnums.ModbusBaudrate)(byte)ms.ReadBYTE();
        ModbusParityBit = (HF5AEnums.ModbusParityBit)(byte)ms.ReadBYTE();
        ModbusStopBit = (HF5AEnums.ModbusStopBit)(byte)ms.ReadBYTE();

        // These two flags close the block and are only read. Serialize stops after ModbusStopBit,
        // so a written block carries two fewer values than a read one.
        DisplayAvailable = ms.ReadBool();
        RS485Available = ms.ReadBool();

        // Runs last so that it sees the DisplayAvailable and RS485Available values just read.
        SetHiddenCategories();
    }

    /// <summary>
    /// Writes the fields from the stream's current position in the same order DeSerialize reads
    /// them. Each enum is cast to byte first, so it goes through the byte overload of Write.
    /// </summary>
    public override void Serialize(System.IO.MemoryStream ms)
    {
        // The width of 24 must match ReadString(24) in DeSerialize, or every later field moves.
        ms.Write(DeviceDescription, 24);
        ms.Write(DeviceFilter);
        ms.Write(ShowDetails);
        ms.Write(NoOutputChange);
        ms.Write(ProbeAdjustInterval);

        ms.Write((byte)SelectedCalcType);
        ms.Write(AmbiPressure);

        ms.Write(Alarm1Enable);
        ms.Write(Alarm1Hi);
        ms.Write(Alarm1Low);
        ms.Write(Alarm1Hysterese);

        ms.Write(Alarm2Enable);
        ms.Write(Alarm2Hi);
        ms.Write(Alarm2Low);
        ms.Write(Alarm2Hysterese);

        ms.Write(Alarm3Enable);
        ms.Write(Alarm3Hi);
        ms.Write(Alarm3Low);
        ms.Write(Alarm3Hysterese);

        ms.Write((byte)DisplayLine3);
        ms.Write((byte)DisplayBrightness);
        ms.Write((byte)DisplayContrast);
        ms.Write(DisplayUpsideDown);
        ms.Write(DisplayTrend);
        ms.Write((byte)DisplayDecimal);

        ms.Write(Fix1Enabled);
        ms.Write(Fix1Value);
        ms.Write(Fix2Enabled);
        ms.Write(Fix2Value);
        ms.Write(Fix3Enabled);
        ms.Write(Fix3Value);
        ms.Write((byte)ValueOnError);

        ms.Write((byte)Output1Select);
        ms.Write((byte)Output1Range);
        // Hi before Low, mirroring DeSerialize.
        ms.Write(Output1ScaleHi);
        ms.Write(Output1ScaleLow);

        ms.Write((byte)Output2Select);
        ms.Write((byte)Output2Range);
        ms.Write(Output2ScaleHi);
        ms.Write(Output2ScaleLow);

        ms.Write(UnitHumi, 6);
        ms.Write((byte)UnitValue1);
        ms.Write((byte)UnitValue2);
        ms.Write((byte)UnitValue3);

        // The static type ushort selects the ushort overload of Write, which pairs with
        // ReadUShort.
        ms.Write(ModbusRTUAdress);
        ms.Write((byte)ModbusByteOrder);
        ms.Write((byte)ModbusBaudrate);
        ms.Write((byte)ModbusParityBit);
        ms.Write((byte)ModbusStopBit);
    }
    #endregion //nfc ExternalMethoden
}
