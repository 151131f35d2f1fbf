/*
 * Holds the HF3A configuration for display in a property grid and converts it to and from a flat
 * binary record in a MemoryStream. DeSerialize and Serialize walk the fields in one fixed
 * sequence, so a field's position in that sequence is its only identity. Reordering, inserting or
 * resizing a step in one method must be repeated in the other. DeSerialize also reads two trailing
 * flags that Serialize never writes, then calls SetHiddenCategories once every value is in place.
 */
using AltaTix.Devices.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;
using System.ComponentModel;
using System.Xml.Serialization;

namespace AltaTix.Device
{
    /// <summary>
    /// The Category attributes group properties under headings in a property grid. Properties
    /// marked Browsable(false) are not shown there, but they still keep their place in the binary
    /// record.
    /// </summary>
    [DisplayName("HF3A Properties")]
    public class HF3AProperties : NfcPropertyBase
    {
        /// <summary>
        /// Character width of DeviceDescription and FreeText in the record. DeSerialize and
        /// Serialize both pass this constant, so changing it shifts every later field in both
        /// directions.
        /// </summary>
        private const int TextLength = 24;
        /// <summary>
        /// Width of UnitHumi in the record. It is passed to both ReadString and Write, so the two
        /// sides stay the same size.
        /// </summary>
        private const int HumiUnitLength = 6;

        [Category("Device")]
        public string DeviceDescription { get; set; } = string.Empty;

        [Category("Device")]

        public string FreeText { get; set; } = string.Empty;

        [Category("Device")]
        public byte DeviceFilter { get; set; }

        [Category("Device")]
        public byte MeasurementFilter { get; set; }

        [Category("Device")]


        public bool HumiLimit { get; set; }

        [Category("Device")]

        public LowPowerMode LowPowerMode { get; set; }

        [Category("Device")]

        public bool CondensationWarning { get; set; }

        [Category("Device")]

        public byte NoOutputChange { get; set; }

        [Category("Device")]

        public byte ProbeAdjustInterval { get; set; }

        [Category("Device")]

        public HF5AEnums.Calculation SelectedCalcType { get; set; }

        [Category("Device")]

        public float AmbiPressure { get; set; }

        [Category("Alarm Humi")]

        public bool Alarm1Enable { get; set; }

        [Category("Alarm Humi")]

        public float Alarm1Hi { get; set; }

        [Category("Alarm Humi")]
        public float Alarm1Low { get; set; }

        [Category("Alarm Humi")]
        public float Alarm1Hysterese { get; set; }

        [Category("Alarm Temp")]
        public bool Alarm2Enable { get; set; }

        [Category("Alarm Temp")]
        public float Alarm2Hi { get; set; }

        [Category("Alarm Temp")]
        public float Alarm2Low { get; set; }

        [Category("Alarm Temp")]
        public float Alarm2Hysterese { get; set; }

        [Category("Alarm Calc")]
        public bool Alarm3Enable { get; set; }

        [Category("Alarm Calc")]
        public float Alarm3Hi { get; set; }

        [Category("Alarm Calc")]
        public float Alarm3Low { get; set; }

        [Category("Alarm Calc")]
        public float Alarm3Hysterese { get; set; }

        /// <summary>
        /// Hidden from the grid but still read and written. It keeps its slot between the Alarm3
        /// block and DisplayBrightness.
        /// </summary>
        [Browsable(false)]
        public HF5AEnums.DisplayOnOff DisplayLine3 { get; set; }

        [Category("Display")]
        public HF5AEnums.DisplayBrightness DisplayBrightness { get; set; }

        [Category("Display")]
        public HF5AEnums.DisplayContrast DisplayContrast { get; set; }

        [Category("Display")]
        public bool DisplayUpsideDown { get; set; }

        [Category("Display")]
        public bool DisplayTrend { get; set; }

        [Category("Display")]
        public HF5AEnums.DispDecimal DisplayDecimal { get; set; }

        [Category("FixValueHumi")]
        public bool Fix1Enabled { get; set; }

        [Category("FixValueHumi")]
        public float Fix1Value { get; set; }

        [Category("FixValueTemp")]
        public bool Fix2Enabled { get; set; }

        [Category("FixValueTemp")]
        public float Fix2Value { get; set; }

        [Category("FixValueCalc")]
        public bool Fix3Enabled { get; set; }

        [Category("FixValueCalc")]
        public float Fix3Value { get; set; }

        [Category("Fixed Values")]
        public HF5AEnums.ErrorValue ValueOnError { get; set; }

        [Category("Analog Out 1")]
        public HF5AEnums.OutputSourceTypePredefined Output1Select { get; set; }

        [Category("Analog Out 1")]
        public HF5AEnums.OutputRangeExtended Output1Range { get; set; }

        /// <summary>
        /// Declared Low before Hi, but the record stores Hi first. DeSerialize and Serialize both
        /// keep that Hi-then-Low order.
        /// </summary>
        [Category("Analog Out 1")]
        public float Output1ScaleLow { get; set; }

        [Category("Analog Out 1")]
        public float Output1ScaleHi { get; set; }

        [Category("Analog Out 2")]
        public HF5AEnums.OutputSourceTypePredefined Output2Select { get; set; }

        [Category("Analog Out 2")]
        public HF5AEnums.OutputRangeExtended Output2Range { get; set; }

        [Category("Analog Out 2")]
        public float Output2ScaleLow { get; set; }

        [Category("Analog Out 2")]
        public float Output2ScaleHi { get; set; }

        [Category("Analog Out")]
        public bool LoadCompensationEnable { get; set; }

        [Category("Analog Out")]
        public bool OutputEnable { get; set; }

        [Category("Units")]
        public string UnitHumi { get; set; } = string.Empty;

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionHumi { get; set; }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionTemp { get; set; }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionCalc { get; set; }


        /// <summary>
        /// These Modbus settings are virtual so a derived class can override them, for example to
        /// change their attributes. DeSerialize and Serialize use the properties rather than
        /// fields, so an override's accessors are the ones that run.
        /// </summary>
        [Category("RS485 Settings")]
        public virtual ushort ModbusRTUAdress { get; set; }

        [Category("RS485 Settings")]
        public virtual HF5AEnums.ModbusByteOrder ModbusByteOrder { get; set; }

        [Category("RS485 Settings")]
        public virtual HF5AEnums.ModbusBaudrate ModbusBaudrate { get; set; }

        [Category("RS485 Settings")]
        public virtual HF5AEnums.ModbusParityBit ModbusParityBit { get; set; }

        [Category("RS485 Settings")]
        public virtual HF5AEnums.ModbusStopBit ModbusStopBit { get; set; }

        /// <summary>
        /// Returns the instance itself, for callers that take the settings as a plain object.
        /// </summary>
        [Browsable(false)]
        public object ObjectData => this;

        [Browsable(false)]
        public int PartCount => 1;

        /// <summary>
        /// The read and write commands share their second byte and differ only in the first. Each
        /// access builds a new array, so a caller that changes the returned bytes does not affect
        /// later reads.
        /// </summary>
        [Browsable(false)]
        public override byte[] ReadCommand => new byte[] { 0x03, 0x01 };

        [Browsable(false)]
        public override byte[] WriteCommand => new byte[] { 0x04, 0x01 };

        /// <summary>
        /// Fills every property from the stream's current position, in the order Serialize also
        /// uses, and leaves the position just past the two availability flags. Each enum field is
        /// cast straight from the byte read, so a byte with no matching enum member still becomes a
        /// value of that enum type without any error.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            DeviceDescription = ms.ReadString(TextLength);
            FreeText = ms.ReadString(TextLength);
            DeviceFilter = ms.ReadBYTE();
            MeasurementFilter = ms.ReadBYTE();
            HumiLimit = ms.ReadBool();
            // Unlike the neighbouring ReadBYTE calls, this uses Stream.ReadByte, which returns an
            // int and -1 at end of stream. In an unchecked context the byte cast turns -1 into 255
            // before the enum cast.
            LowPowerMode = (LowPowerMode)(byte)ms.ReadByte();
            CondensationWarning = ms.ReadBool();
            NoOutputChange = ms.ReadBYTE();
            ProbeAdjustInterval = ms.ReadBYTE();
            SelectedCalcType = (HF5AEnums.Calculation)ms.ReadBYTE();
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
            DisplayLine3 = (HF5AEnums.DisplayOnOff)ms.ReadBYTE();
            DisplayBrightness = (HF5AEnums.DisplayBrightness)ms.ReadBYTE();
            DisplayContrast = (HF5AEnums.DisplayContrast)ms.ReadBYTE();
            DisplayUpsideDown = ms.ReadBool();
            DisplayTrend = ms.ReadBool();
            DisplayDecimal = (HF5AEnums.DispDecimal)ms.ReadBYTE();
            Fix1Enabled = ms.ReadBool();
            Fix1Value = ms.ReadFloat();
            Fix2Enabled = ms.ReadBool();
            Fix2Value = ms.ReadFloat();
            Fix3Enabled = ms.ReadBool();
            Fix3Value = ms.ReadFloat();
            ValueOnError = (HF5AEnums.ErrorValue)ms.ReadBYTE();
            Output1Select = (HF5AEnums.OutputSourceTypePredefined)ms.ReadBYTE();
            Output1Range = (HF5AEnums.OutputRangeExtended)ms.ReadBYTE();
            // For both analog outputs, Hi is read before Low, which reverses the declaration
            // order. Serialize writes them in the same Hi-then-Low order.
            Output1ScaleHi = ms.ReadFloat();
            Output1ScaleLow = ms.ReadFloat();
            Output2Select = (HF5AEnums.OutputSourceTypePredefined)ms.ReadBYTE();
            Output2Range = (HF5AEnums.OutputRangeExtended)ms.ReadBYTE();
            Output2ScaleHi = ms.ReadFloat();
            Output2ScaleLow = ms.ReadFloat();
            LoadCompensationEnable = ms.ReadBool();
            OutputEnable = ms.ReadBool();
            UnitHumi = ms.ReadString(HumiUnitLength);
            UnitSelectionHumi = (HF5AEnums.OutputUnit)ms.ReadBYTE();
            UnitSelectionTemp = (HF5AEnums.OutputUnit)ms.ReadBYTE();
            UnitSelectionCalc = (HF5AEnums.OutputUnit)ms.ReadBYTE();
            ModbusRTUAdress = ms.ReadUShort();
            ModbusByteOrder = (HF5AEnums.ModbusByteOrder)ms.ReadBYTE();
            ModbusBaudrate = (HF5AEnums.ModbusBaudrate)ms.ReadBYTE();
            ModbusParityBit = (HF5AEnums.ModbusParityBit)ms.ReadBYTE();
            ModbusStopBit = (HF5AEnums.ModbusStopBit)ms.ReadBYTE();
            // These two flags end the record read from the device but have no counterpart in
            // Serialize. A written record is therefore shorter than a read one by exactly these
            // two fields.
            DisplayAvailable = ms.ReadBool();
            RS485Available = ms.ReadBool();

            // Runs only after every field, including DisplayAvailable and RS485Available, has been
            // assigned.
            SetHiddenCategories();
        }

        /// <summary>
        /// Writes the properties in the order DeSerialize reads them, stopping after ModbusStopBit.
        /// The strings use the same length constants as DeSerialize. Each enum is cast to byte,
        /// which keeps only the low eight bits of its underlying value.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            ms.Write(DeviceDescription, TextLength);
            ms.Write(FreeText, TextLength);
            ms.Write(DeviceFilter);
            ms.Write(MeasurementFilter);
            ms.Write(HumiLimit);
            ms.Write((byte)LowPowerMode);
            ms.Write(CondensationWarning);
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
            ms.Write(Output1ScaleHi);
            ms.Write(Output1ScaleLow);
            ms.Write((byte)Output2Select);
            ms.Write((byte)Output2Range);
            ms.Write(Output2ScaleHi);
            ms.Write(Output2ScaleLow);
            ms.Write(LoadCompensationEnable);
            ms.Write(OutputEnable);
            ms.Write(UnitHumi, HumiUnitLength);
            ms.Write((byte)UnitSelectionHumi);
            ms.Write((byte)UnitSelectionTemp);
            ms.Write((byte)UnitSelectionCalc);
            // The address goes through the ushort overload, matching ReadUShort on the read side.
            ms.Write(ModbusRTUAdress);
            ms.Write((byte)ModbusByteOrder);
            ms.Write((byte)ModbusBaudrate);
            ms.Write((byte)ModbusParityBit);
            ms.Write((byte)ModbusStopBit);

        }
    }
}
