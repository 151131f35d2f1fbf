/*
 * Holds the settings of one TF5A device and moves them to and from a fixed binary record in a
 * MemoryStream. DeSerialize reads every field in one set order and Serialize writes the same
 * fields in the same order, so the two methods must change together, field for field. Properties
 * marked Browsable(false) are hidden from the property dialog but still travel in the record.
 * After the Modbus fields, DeSerialize reads two more flags that Serialize does not write. Those
 * flags decide which dialog categories end up in HiddenCategories.
 */
using AltaTix.Devices.Attributes;
using AltaTix.Devices.ZalroTro.CommandBase;

using System.ComponentModel;
using System.IO;
using AltaTix.Device;
using AltaTix.Devices.Enums;
using IxlaVia;

namespace AltaTix.Device.TF5A
{
    /// <summary>
    /// TF5AProperties is the class that contains the device properties,
    /// both as displayed in the property dialog and as read from and written to the device.
    /// </summary>
    public class TF5AProperties : NfcPropertyBase
    {

        #region NFC Properties
        // To work with Device Manager Nfc implementation
        private const int TextLength = 24;
        /// <summary>
        /// Fixed width of the UnitHumi field. Both DeSerialize and Serialize use it, so changing it
        /// shifts every field that follows in the record.
        /// </summary>
        private const int HumiUnitLength = 6;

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
        /// <summary>
        /// Alarm 1 and alarm 3 are hidden from the dialog, but their values are still read and
        /// written in their record slots. Removing them would shift the alarm 2 fields and
        /// everything after them.
        /// </summary>
        [Browsable(false)]
        public bool Alarm1Enable { get; set; }
        [Browsable(false)]
        public float Alarm1Hi { get; set; }
        [Browsable(false)]
        public float Alarm1Low { get; set; }
        [Browsable(false)]
        public float Alarm1Hysterese { get; set; }
        /// <summary>
        /// Of the three alarm blocks, only alarm 2 is shown in the dialog, under "Alarm Temp".
        /// </summary>
        [Category("Alarm Temp")]
        public bool Alarm2Enable { get; set; }
        [Category("Alarm Temp")]
        public float Alarm2Hi { get; set; }
        [Category("Alarm Temp")]
        public float Alarm2Low { get; set; }
        [Category("Alarm Temp")]
        public float Alarm2Hysterese { get; set; }
        [Browsable(false)]
        public bool Alarm3Enable { get; set; }
        [Browsable(false)]
        public float Alarm3Hi { get; set; }
        [Browsable(false)]
        public float Alarm3Low { get; set; }
        [Browsable(false)]
        public float Alarm3Hysterese { get; set; }
        [Browsable(false)]
        public HF5AEnums.DisplayOnOff DisplayLine3 { get; set; }
        /// <summary>
        /// The category text "Display" must stay identical to the string DeSerialize puts into
        /// HiddenCategories. Otherwise the device flag cannot hide this group.
        /// </summary>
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
        [Browsable(false)]
        public bool Fix1Enabled { get; set; }
        [Browsable(false)]
        public float Fix1Value { get; set; }
        [Category("FixValueTemp")]
        public bool Fix2Enabled { get; set; }
        [Category("FixValueTemp")]
        public float Fix2Value { get; set; }
        [Browsable(false)]
        public bool Fix3Enabled { get; set; }
        [Browsable(false)]
        public float Fix3Value { get; set; }
        [Category("Fixed Values")]
        public HF5AEnums.ErrorValue ValueOnError { get; set; }
        [Category("Analog Out 1")]
        public HF5AEnums.OutputSourceTemp Output1Select { get; set; }
        [Category("Analog Out 1")]
        public HF5AEnums.OutputRangeExtended Output1Range { get; set; }
        [Category("Analog Out 1")]
        public float Output1ScaleLow { get; set; }
        [Category("Analog Out 1")]
        public float Output1ScaleHi { get; set; }
        [Category("Analog Out 2")]
        public HF5AEnums.OutputSourceTemp Output2Select { get; set; }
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
        [Browsable(false)]
        public string UnitHumi { get; set; } = string.Empty;
        [Browsable(false)]
        public HF5AEnums.OutputUnit UnitSelectionHumi { get; set; }
        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionTemp { get; set; }
        [Browsable(false)]
        public HF5AEnums.OutputUnit UnitSelectionCalc { get; set; }
        /// <summary>
        /// The category text "RS485 Settings" must match the string DeSerialize builds for
        /// HiddenCategories, so the whole group can be hidden at once.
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

        #endregion
        [Category("Device")]
        public string DeviceDescription { get; set; } = string.Empty;
        [Category("Device")]
        public string FreeText { get; set; } = string.Empty;
        [Browsable(false)]
        public object ObjectData => this;     // 050619
        [Browsable(false)]
        public int PartCount => 1;    // 050613
        /// <summary>
        /// The collection expression builds a new two-byte array on every get, so a caller that
        /// changes the returned array does not change later results.
        /// </summary>
        [Browsable(false)]
        public override byte[] ReadCommand => [3, 1];    // 031222
        [Browsable(false)]
        public override byte[] WriteCommand => [4, 1];   // 031222

        #region NFC functions
        /// <summary>
        /// Reads the record strictly in order, with no tags or offsets. A field read out of place
        /// silently shifts every value after it.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            // Both text fields take TextLength (24) from the stream, one after the other.
            DeviceDescription = ms.ReadString(TextLength);
            FreeText = ms.ReadString(TextLength);
            DeviceFilter = ms.ReadBYTE();
            MeasurementFilter = ms.ReadBYTE();  // 1
            HumiLimit = ms.ReadBool();   // 030910  050711
            LowPowerMode = (LowPowerMode)(byte)ms.ReadByte();   // 030910   050711
            CondensationWarning = ms.ReadBool();   // 1
            NoOutputChange = ms.ReadBYTE();   // 1
            ProbeAdjustInterval = ms.ReadBYTE();   // 1
            SelectedCalcType = (HF5AEnums.Calculation)ms.ReadBYTE();   // 1
            AmbiPressure = ms.ReadFloat();    // 4
            Alarm1Enable = ms.ReadBool();   // 1
            Alarm1Hi = ms.ReadFloat();    // 4
            Alarm1Low = ms.ReadFloat();    // 4
            Alarm1Hysterese = ms.ReadFloat();    // 4

            Alarm2Enable = ms.ReadBool();   // 1
            Alarm2Hi = ms.ReadFloat();    // 4
            Alarm2Low = ms.ReadFloat();    // 4
            Alarm2Hysterese = ms.ReadFloat();    // 4

            Alarm3Enable = ms.ReadBool();   // 1
            Alarm3Hi = ms.ReadFloat();    // 4
            Alarm3Low = ms.ReadFloat();    // 4
            Alarm3Hysterese = ms.ReadFloat();    // 4

            DisplayLine3 = (HF5AEnums.DisplayOnOff)ms.ReadBYTE();   // 1
            DisplayBrightness = (HF5AEnums.DisplayBrightness)ms.ReadBYTE();   // 1
            DisplayContrast = (HF5AEnums.DisplayContrast)ms.ReadBYTE();   // 1
            DisplayUpsideDown = ms.ReadBool();   // 1
            DisplayTrend = ms.ReadBool();   // 1
            DisplayDecimal = (HF5AEnums.DispDecimal)ms.ReadBYTE();   // 1

            Fix1Enabled = ms.ReadBool();   // 1
            Fix1Value = ms.ReadFloat();    // 4

            Fix2Enabled = ms.ReadBool();   // 1
            Fix2Value = ms.ReadFloat();    // 4

            Fix3Enabled = ms.ReadBool();   // 1
            Fix3Value = ms.ReadFloat();    // 4

            ValueOnError = (HF5AEnums.ErrorValue)ms.ReadBYTE();   // 1

            Output1Select = (HF5AEnums.OutputSourceTemp)ms.ReadBYTE();   // 1
            Output1Range = (HF5AEnums.OutputRangeExtended)ms.ReadBYTE();   // 1

            // High is read before low here, and Serialize writes them in the same order. Swapping
            // either pair would exchange the two scale values.
            Output1ScaleHi = ms.ReadFloat();    // 4
            Output1ScaleLow = ms.ReadFloat();    // 4

            Output2Select = (HF5AEnums.OutputSourceTemp)ms.ReadBYTE();   // 1
            Output2Range = (HF5AEnums.OutputRangeExtended)ms.ReadBYTE();   // 1

            Output2ScaleHi = ms.ReadFloat();    // 4
            Output2ScaleLow = ms.ReadFloat();    // 4

            LoadCompensationEnable = ms.ReadBool();   // 1
            OutputEnable = ms.ReadBool();   // 1
            // The humidity unit text is a fixed HumiUnitLength (6) field, not a length-prefixed
            // string.
            UnitHumi = ms.ReadString(HumiUnitLength);
            UnitSelectionHumi = (HF5AEnums.OutputUnit)ms.ReadBYTE();   // 1
            UnitSelectionTemp = (HF5AEnums.OutputUnit)ms.ReadBYTE();   // 1
            UnitSelectionCalc = (HF5AEnums.OutputUnit)ms.ReadBYTE();   // 1

            // Two-byte unsigned value, unlike the single-byte enum fields that follow.
            ModbusRTUAdress = ms.ReadUShort();          //2
            ModbusByteOrder = (HF5AEnums.ModbusByteOrder)ms.ReadBYTE();   // 1
            ModbusBaudrate = (HF5AEnums.ModbusBaudrate)ms.ReadBYTE();   // 1
            ModbusParityBit = (HF5AEnums.ModbusParityBit)ms.ReadBYTE();   // 1
            ModbusStopBit = (HF5AEnums.ModbusStopBit)ms.ReadBYTE();   // 1

            // These two flags close the record that is read. Serialize does not write them back.
            // They only control which dialog categories are shown.
            bool dis = ms.ReadBool();     // 051117
            bool rs = ms.ReadBool();      // 051117
            // A false flag hides its group. For example, dis = true and rs = false gives "RS485
            // Settings,", and both false gives "Display,RS485 Settings,". Each name keeps a
            // trailing comma.
            string D = dis == true ? string.Empty : "Display,";
            string R = rs == true ? string.Empty : "RS485 Settings,";
            HiddenCategories = D + R;

        }

        /// <summary>
        /// Writes the fields in exactly the order DeSerialize reads them, including the hidden
        /// alarm 1/3, fix 1/3, DisplayLine3 and UnitHumi values.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            ms.Write(DeviceDescription, TextLength);
            ms.Write(FreeText, TextLength);
            ms.Write(DeviceFilter);
            ms.Write(MeasurementFilter);  // 1
            ms.Write(HumiLimit);   // 030910
            ms.Write((byte)LowPowerMode);   // 030910
            ms.Write(CondensationWarning);   // 1
            ms.Write(NoOutputChange);   // 1
            ms.Write(ProbeAdjustInterval);   // 1
            ms.Write((byte)SelectedCalcType);   // 1
            ms.Write(AmbiPressure);    // 4
            ms.Write(Alarm1Enable);   // 1
            ms.Write(Alarm1Hi);    // 4
            ms.Write(Alarm1Low);    // 4
            ms.Write(Alarm1Hysterese);    // 4

            ms.Write(Alarm2Enable);   // 1
            ms.Write(Alarm2Hi);    // 4
            ms.Write(Alarm2Low);    // 4
            ms.Write(Alarm2Hysterese);    // 4

            ms.Write(Alarm3Enable);   // 1
            ms.Write(Alarm3Hi);    // 4
            ms.Write(Alarm3Low);    // 4
            ms.Write(Alarm3Hysterese);    // 4
            ms.Write((byte)DisplayLine3);   // 1
            ms.Write((byte)DisplayBrightness);   // 1
            ms.Write((byte)DisplayContrast);   // 1
            ms.Write(DisplayUpsideDown);   // 1
            ms.Write(DisplayTrend);   // 1
            ms.Write((byte)DisplayDecimal);   // 1           
            ms.Write(Fix1Enabled);   // 1
            ms.Write(Fix1Value);    // 4
            ms.Write(Fix2Enabled);   // 1
            ms.Write(Fix2Value);    // 4
            ms.Write(Fix3Enabled);   // 1
            ms.Write(Fix3Value);    // 4
            ms.Write((byte)ValueOnError);   // 1
            ms.Write((byte)Output1Select);   // 1
            ms.Write((byte)Output1Range);   // 1
            // High before low, matching the read order in DeSerialize.
            ms.Write(Output1ScaleHi);    // 4
            ms.Write(Output1ScaleLow);    // 4
            ms.Write((byte)Output2Select);   // 1
            ms.Write((byte)Output2Range);   // 1
            ms.Write(Output2ScaleHi);    // 4
            ms.Write(Output2ScaleLow);    // 4
            ms.Write(LoadCompensationEnable);   // 1
            ms.Write(OutputEnable);   // 1
            ms.Write(UnitHumi, HumiUnitLength);
            ms.Write((byte)UnitSelectionHumi);   // 1
            ms.Write((byte)UnitSelectionTemp);   // 1
            ms.Write((byte)UnitSelectionCalc);   // 1
            ms.Write(ModbusRTUAdress);          //2
            ms.Write((byte)ModbusByteOrder);   // 1
            ms.Write((byte)ModbusBaudrate);   // 1
            ms.Write((byte)ModbusParityBit);   // 1
            // Writing stops here. The two trailing category flags that DeSerialize reads are not
            // written.
            ms.Write((byte)ModbusStopBit);   // 1
        }
        #endregion


    }

}
