/*
 * Presents raw byte fields held by PowerlessPropertyBase as typed HF5A enum properties for output
 * source, range and units. Each getter casts the stored byte to the enum and each setter casts it
 * back, so the bytes remain the only store.
 */
using AltaTix.Device;
using AltaTix.Devices.ZalroTro.CommandBase;
using System.ComponentModel;

namespace AltaTix.Device
{

    public class HF5APowerlessProperties: PowerlessPropertyBase
    {

        public HF5APowerlessProperties() 
        {
            // Set before any property is edited, so every new instance starts with
            // EepromUserVersion 1.
            EepromUserVersion = 1;
        }

        /// <summary>
        /// A stored byte with no matching enum member still reads back as that raw number cast to
        /// the enum.
        /// </summary>
        [CategoryAttribute("Analog Out 1")]
        public HF5AEnums.OutputSource Output1Select { get => (HF5AEnums.OutputSource)Output1SelectByte; set => Output1SelectByte = (byte)value; }
        [CategoryAttribute("Analog Out 1")]
        public HF5AEnums.OutputRange Output1Range { get => (HF5AEnums.OutputRange)Output1RangeByte; set => Output1RangeByte = (byte)value; }

        [CategoryAttribute("Analog Out 2")]
        public HF5AEnums.OutputSource Output2Select { get => (HF5AEnums.OutputSource)Output2SelectByte; set => Output2SelectByte = (byte)value; }
        [CategoryAttribute("Analog Out 2")]
        public HF5AEnums.OutputRange Output2Range { get => (HF5AEnums.OutputRange)Output2RangeByte; set => Output2RangeByte = (byte)value; }


        [Category("Units")]
        public HF5AEnums.OutputUnit SelectedUnit1 { get => (HF5AEnums.OutputUnit)UnitSelection1Byte; set => UnitSelection1Byte = (byte)value; }
        [Category("Units")]
        public HF5AEnums.OutputUnit SelectedUnit2 { get => (HF5AEnums.OutputUnit)UnitSelection2Byte; set => UnitSelection2Byte = (byte)value; }
        [Category("Units")]
        public HF5AEnums.OutputUnit SelectedUnit3 { get => (HF5AEnums.OutputUnit)UnitSelection3Byte; set => UnitSelection3Byte = (byte)value; }
    }
}
