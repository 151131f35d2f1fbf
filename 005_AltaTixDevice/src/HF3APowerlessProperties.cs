/*
 * Gives typed enum views over raw byte fields kept by the base class. Each getter casts the stored
 * byte to the enum. Each setter stores the enum's byte value, so the underlying data stays in
 * bytes. The two analog outputs each get a source and a range. Three unit selections map the
 * numbered unit bytes to humidity, temperature and calculated values.
 */
using System.ComponentModel;
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    public class HF3APowerlessProperties : PowerlessPropertyBase
    {
        [Category("Analog Out 1")]
        public HF5AEnums.OutputSourceTypePredefined Output1Select
        {
            // The cast does not validate. A byte with no matching enum member still comes back as
            // its numeric enum value.
            get { return (HF5AEnums.OutputSourceTypePredefined)Output1SelectByte; }
            set { Output1SelectByte = (byte)value; }
        }

        [Category("Analog Out 1")]
        public HF5AEnums.OutputRangeExtended Output1Range
        {
            get { return (HF5AEnums.OutputRangeExtended)Output1RangeByte; }
            set { Output1RangeByte = (byte)value; }
        }

        [Category("Analog Out 2")]
        public HF5AEnums.OutputSourceTypePredefined Output2Select
        {
            get { return (HF5AEnums.OutputSourceTypePredefined)Output2SelectByte; }
            set { Output2SelectByte = (byte)value; }
        }

        [Category("Analog Out 2")]
        public HF5AEnums.OutputRangeExtended Output2Range
        {
            get { return (HF5AEnums.OutputRangeExtended)Output2RangeByte; }
            set { Output2RangeByte = (byte)value; }
        }

        /// <summary>
        /// UnitSelection1Byte is the humidity unit, 2 is temperature and 3 is calculated.
        /// </summary>
        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionHumi
        {
            get { return (HF5AEnums.OutputUnit)UnitSelection1Byte; }
            set { UnitSelection1Byte = (byte)value; }
        }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionTemp
        {
            get { return (HF5AEnums.OutputUnit)UnitSelection2Byte; }
            set { UnitSelection2Byte = (byte)value; }
        }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionCalc
        {
            get { return (HF5AEnums.OutputUnit)UnitSelection3Byte; }
            set { UnitSelection3Byte = (byte)value; }
        }

        public HF3APowerlessProperties()
        {
            // Every new instance starts at EEPROM user version 1.
            EepromUserVersion = 1;
        }
    }
}
