namespace AltaTix.Device.TF5A
{
    using System.ComponentModel;
    using AltaTix.Device;

    /// <summary>
    /// Properties for TF52A Powerless.
    /// </summary>
    public class TF52APowerlessProperties : TF5APowerlessProperties
    {
        /// <summary>
        /// HF5AのModbusに関するアドレス、ボーレート、パリティビット、ストップビット、バイトオーダーは
        /// HF3Aのパワーレス仕様 品番: 05-005767-XXXのEEPROMマップには
        /// 実装されておらず、ファームにも実装されていないため、
        /// これらのプロパティはBrowsable属性をfalseに設定し、ユーザーが設定できないようにしています。
        /// つまり、HF5AのProperties編集ツールでは、これらのプロパティは表示されません（ HF5Aでは見えて位置あるため）。
        /// </summary>
        [Browsable(false)]
        public override ushort ModbusRTUAdress { get; set; }

        /// <summary>
        /// <inheritdoc cref="ModbusRTUAdress"/>
        /// </summary>

        [Browsable(false)]
        public override HF5AEnums.ModbusByteOrder ModbusByteOrder { get; set; }

        /// <summary>
        /// <inheritdoc cref="ModbusRTUAdress"/>
        /// </summary>
        [Browsable(false)]
        public override HF5AEnums.ModbusBaudrate ModbusBaudrate { get; set; }

        /// <summary>
        /// <inheritdoc cref="ModbusRTUAdress"/>
        /// </summary>
        [Browsable(false)]
        public override HF5AEnums.ModbusParityBit ModbusParityBit { get; set; }

        /// <summary>
        /// <inheritdoc cref="ModbusRTUAdress"/>
        /// </summary>
        [Browsable(false)]
        public override HF5AEnums.ModbusStopBit ModbusStopBit { get; set; }

        #region Public Constructors

        /// <summary>
        /// パワーレスに対応したデバイスのバージョンを指定するために、EepromUserVersionは1を設定
        /// 対応バージョンが増えたら増やす
        /// </summary>
        public TF52APowerlessProperties()
        {
            EepromUserVersion = 1;
        }
        #endregion Public Constructors
    }
}
