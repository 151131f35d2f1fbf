/*
 * Builds the acquire request for one DAC point and reads back a one-byte state. Serialize sends
 * adjust data, DAC number, range and level as bytes, followed by the reference and measured
 * floats. Command 33,1 serves for both reading and writing. The four coupled setters keep one
 * rule: while AdjustData is USER_DATA and Level is HIGH_Value, both floats are held at NaN.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using System.ComponentModel;

namespace AltaTix.Device;

[DisplayName("HF5A Acquire Factory or User Data")]
public class HF5ADacAdjustmentAcquire : NfcDacAdjustmentAcquireBase
{
    #region nfc command:
    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 33, 1 };
    [Browsable(false)]
    public override byte[] WriteCommand => new byte[] { 33, 1 };
    #endregion /nfc command

    /// <summary>
    /// Backing fields let each setter check the USER_DATA/HIGH_Value pair against the current value
    /// of the other.
    /// </summary>
    private HF5AEnums.AdjustData _AdjustData;
    private HF5AEnums.DacLevel _Level;

    private float _ReferenceValue;

    private float _MeasuredValue;

    [Category("Acquire DAC")]
    public HF5AEnums.AdjustData AdjustData
    {
        get => _AdjustData;
        set
        {
            _AdjustData = value;
            // Goes through the public setters, which apply the same check again. The old values
            // are not restored when the pair changes back.
            if (_AdjustData == HF5AEnums.AdjustData.USER_DATA && _Level == HF5AEnums.DacLevel.HIGH_Value)
            {
                this.ReferenceValue = float.NaN;
                this.MeasuredValue = float.NaN;
            }
        }
    }
    [Category("Acquire DAC")]
    public HF5AEnums.DacNumber DacNumber { get; set; }
    [Category("Acquire DAC")]
    public HF5AEnums.DacRange DacRange { get; set; }
    [Category("Acquire DAC")]
    public HF5AEnums.DacLevel Level
    {
        get => _Level;
        set
        {
            _Level = value;
            if (_AdjustData == HF5AEnums.AdjustData.USER_DATA && _Level == HF5AEnums.DacLevel.HIGH_Value)
            {
                this.ReferenceValue = float.NaN;
                this.MeasuredValue = float.NaN;
            }
        }
    }

    [Category("Acquire DAC")]
    public float ReferenceValue
    {
        get => _ReferenceValue;
        set
        {
            // The value is stored first and then overwritten, so any value assigned in the
            // USER_DATA/HIGH_Value state ends up NaN; for example, setting 25.0 reads back as NaN.
            _ReferenceValue = value;
            if (_AdjustData == HF5AEnums.AdjustData.USER_DATA && _Level == HF5AEnums.DacLevel.HIGH_Value)
            {
                _ReferenceValue = float.NaN;
                _MeasuredValue = float.NaN;
            }
        }
    }
    [Category("Acquire DAC")]
    public float MeasuredValue
    {
        get => _MeasuredValue;
        set
        {
            _MeasuredValue = value;
            if (_AdjustData == HF5AEnums.AdjustData.USER_DATA && _Level == HF5AEnums.DacLevel.HIGH_Value)
            {
                _ReferenceValue = float.NaN;
                _MeasuredValue = float.NaN;
            }
        }
    }

    [Category("Response")]
    public byte State { get; set; }

    public override void DeSerialize(System.IO.MemoryStream ms)
    {
        // The response is a single status byte, and nothing else is parsed.
        State = ms.ReadBYTE();
    }

    public override void Serialize(System.IO.MemoryStream ms)
    {
        ms.Write((byte)AdjustData);
        ms.Write((byte)DacNumber);
        ms.Write((byte)DacRange);
        ms.Write((byte)Level);
        // In the USER_DATA/HIGH_Value state these two floats go out as NaN.
        ms.Write(ReferenceValue);
        ms.Write(MeasuredValue);
    }
}
