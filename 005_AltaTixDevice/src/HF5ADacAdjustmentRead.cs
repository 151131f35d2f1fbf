/*
 * Requests stored DAC adjustment records for factory or user data and decodes them.
 * SerializeReadParameter sends AdjustData as one byte along with command 32,1. DeSerialize then
 * hands the full reply to ParseAdjustments, which skips a 15-byte header and reads one
 * AdjustmentDataEntry for each run of at least 72 remaining bytes, storing them in Adjustments.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using System.ComponentModel;

namespace AltaTix.Device;

[DisplayName("HF5A Read Factory or User Adjustment Data")]
public class HF5ADacAdjustmentRead : NfcDacAdjustmentReadBase
{
    #region nfc command:
    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 32, 1 };
    #endregion /nfc command

    [Category("Response")]
    public List<AdjustmentDataEntry> Adjustments { get; set; }

    [Category("Adjust Data")]
    public HF5AEnums.AdjustData AdjustData { get; set; }

    public override void SerializeReadParameter(System.IO.MemoryStream ms)
    {
        ms.Write((byte)AdjustData);
    }

    public override void DeSerialize(System.IO.MemoryStream ms)
    {
        ParseAdjustments(ms.ToArray());
    }


    /// <summary>
    /// For example, a 159-byte buffer has 144 bytes after the header; if each entry consumes 72
    /// bytes, that yields two entries, while 86 bytes left over would yield none. Trailing bytes
    /// fewer than 72 are ignored.
    /// </summary>
    private void ParseAdjustments(byte[] adjustments)
    {
        List<AdjustmentDataEntry> adjustmentDataEntries = new List<AdjustmentDataEntry>();
        using (System.IO.MemoryStream ms = new System.IO.MemoryStream(adjustments))
        {
            // Position 15 counts from the buffer start, since ToArray copies the whole reply.
            ms.Position = 15;
            while (ms.Length - ms.Position >= 72)
            {
                AdjustmentDataEntry entry = new AdjustmentDataEntry();
                // Each DAC has three groups read in order: the low acquisition (date, reference,
                // measured), the high acquisition (same), then the adjustment (date, gain,
                // offset). DAC1's nine values come before DAC2's.
                entry.AcquiredLowValue_Date_DAC1 = ms.ReadDateTime();
                entry.AcquiredLowValue_Ref_DAC1 = ms.ReadFloat();
                entry.AcquiredLowValue_Meas_DAC1 = ms.ReadFloat();
                entry.AcquiredHighValue_Date_DAC1 = ms.ReadDateTime();
                entry.AcquiredHighValue_Ref_DAC1 = ms.ReadFloat();
                entry.AcquiredHighValue_Meas_DAC1 = ms.ReadFloat();
                entry.Adjustment_Date_DAC1 = ms.ReadDateTime();
                entry.Adjustment_Gain_DAC1 = ms.ReadFloat();
                entry.Adjustment_Offset_DAC1 = ms.ReadFloat();
                entry.AcquiredLowValue_Date_DAC2 = ms.ReadDateTime();
                entry.AcquiredLowValue_Ref_DAC2 = ms.ReadFloat();
                entry.AcquiredLowValue_Meas_DAC2 = ms.ReadFloat();
                entry.AcquiredHighValue_Date_DAC2 = ms.ReadDateTime();
                entry.AcquiredHighValue_Ref_DAC2 = ms.ReadFloat();
                entry.AcquiredHighValue_Meas_DAC2 = ms.ReadFloat();
                entry.Adjustment_Date_DAC2 = ms.ReadDateTime();
                entry.Adjustment_Gain_DAC2 = ms.ReadFloat();
                entry.Adjustment_Offset_DAC2 = ms.ReadFloat();
                adjustmentDataEntries.Add(entry);
            }
        }
        Adjustments = adjustmentDataEntries;
    }
}

/// <summary>
/// Plain holder for one decoded record, with properties declared in the order ParseAdjustments
/// reads them.
/// </summary>
public class AdjustmentDataEntry
{
    public DateTime AcquiredLowValue_Date_DAC1 { get; set; }

    public float AcquiredLowValue_Ref_DAC1 { get; set; }

    public float AcquiredLowValue_Meas_DAC1 { get; set; }

    public DateTime AcquiredHighValue_Date_DAC1 { get; set; }

    public float AcquiredHighValue_Ref_DAC1 { get; set; }

    public float AcquiredHighValue_Meas_DAC1 { get; set; }

    public DateTime Adjustment_Date_DAC1 { get; set; }

    public float Adjustment_Gain_DAC1 { get; set; }

    public float Adjustment_Offset_DAC1 { get; set; }

    /// <summary>
    /// DAC2 repeats the DAC1 layout field for field.
    /// </summary>
    public DateTime AcquiredLowValue_Date_DAC2 { get; set; }

    public float AcquiredLowValue_Ref_DAC2 { get; set; }

    public float AcquiredLowValue_Meas_DAC2 { get; set; }

    public DateTime AcquiredHighValue_Date_DAC2 { get; set; }

    public float AcquiredHighValue_Ref_DAC2 { get; set; }

    public float AcquiredHighValue_Meas_DAC2 { get; set; }

    public DateTime Adjustment_Date_DAC2 { get; set; }

    public float Adjustment_Gain_DAC2 { get; set; }

    public float Adjustment_Offset_DAC2 { get; set; }
}
