/*
 * Exposes the analog output and unit settings of a powerless TF5A as typed enum properties over
 * raw byte fields inherited from PowerlessPropertyBase. An editor can therefore show named choices
 * while the stored values stay bytes. Each getter casts the byte to the enum and each setter casts
 * it back, with no range check either way. The Category attributes group the entries under Analog
 * Out 1, Analog Out 2 and Units in a property grid. TF52APowerlessProperties derives from this
 * class.
 */
namespace AltaTix.Device.TF5A
{
    using System.ComponentModel;
    using AltaTix.Devices.ZalroTro.CommandBase;

    /// <summary>
    /// Properties for TF5A Powerless.
    /// </summary>
    public class TF5APowerlessProperties : PowerlessPropertyBase
    {
        #region Category Analog Out 1

        [Category("Analog Out 1")]
        public HF5AEnums.OutputSourceTemp Output1Select
        {
            get => (HF5AEnums.OutputSourceTemp)Output1SelectByte;
            // The setter casts unchecked, so an enum value above 255 keeps only its low byte (256
            // is stored as 0). A stored byte with no matching enum member is returned as that raw
            // number.
            set => Output1SelectByte = (byte)value;
        }

        [Category("Analog Out 1")]
        public HF5AEnums.OutputRangeExtended Output1Range
        {
            get => (HF5AEnums.OutputRangeExtended)Output1RangeByte;
            set => Output1RangeByte = (byte)value;
        }

        #endregion Category Analog Out 1

        #region Category Analog Out 2

        [Category("Analog Out 2")]
        public HF5AEnums.OutputSourceTemp Output2Select
        {
            get => (HF5AEnums.OutputSourceTemp)Output2SelectByte;
            set => Output2SelectByte = (byte)value;
        }

        [Category("Analog Out 2")]
        public HF5AEnums.OutputRangeExtended Output2Range
        {
            get => (HF5AEnums.OutputRangeExtended)Output2RangeByte;
            set => Output2RangeByte = (byte)value;
        }

        #endregion Category Analog Out 2

        #region  Units

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionHumi
        {
            // Unit slots are fixed by position: UnitSelection1Byte holds the humidity unit, 2 the
            // temperature unit and 3 the calculated-value unit.
            get => (HF5AEnums.OutputUnit)UnitSelection1Byte;
            set => UnitSelection1Byte = (byte)value;
        }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionTemp
        {
            get => (HF5AEnums.OutputUnit)UnitSelection2Byte;
            set => UnitSelection2Byte = (byte)value;
        }

        [Category("Units")]
        public HF5AEnums.OutputUnit UnitSelectionCalc
        {
            get => (HF5AEnums.OutputUnit)UnitSelection3Byte;
            set => UnitSelection3Byte = (byte)value;
        }

        #endregion Units

        #region Public Constructors

        /// <summary>
        /// パワーレスに対応したデバイスのバージョンを指定するために、EepromUserVersionは1を設定
        /// 対応バージョンが増えたら増やす
        /// </summary>
        public TF5APowerlessProperties()
        {
            // TF52APowerlessProperties runs this constructor first and then assigns the same
            // value, so both powerless property types start at EepromUserVersion 1.
            EepromUserVersion = 1;
        }
        #endregion Public Constructors
    }
}
