/*
 * Reads a device's adjustment record: the factory and user reference tables and a list of acquired
 * points. ParseAnswer walks a byte array from a given offset through counts, a scaling factor,
 * dates and tables, each table sized by MaxAcquireCount. It ends with AcquiredCount entries of
 * time, reference and measured value. Every number goes through ParseFloatFactorDepending, which
 * reads a float when the factor is 0 and otherwise a short divided by the factor. RemoveAcquired
 * edits only this in-memory copy.
 */
using AltaTix.Device;
using System;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

public abstract class AdjustInfoBase : AltaTix.Device.ReadOnlyPropertyBase
{

    #region Properties
    public abstract MeasurePointType ValueType { get; }
    public abstract byte MaxAcquireCount { get; set; }
    public abstract byte FactoryAdjustCount { get; set; }
    public abstract byte Factor { get; set; }
    public abstract DateTime FactoryAdjustDate { get; set; }
    public abstract float[] FactoryAdjustRefs { get; set; }
    public abstract byte UserAdjustCount { get; set; }

    public abstract DateTime UserAdjustDate { get; set; }
    public abstract float[] UserAdjustRefs { get; set; }
    public abstract byte AcquiredCount { get; set; }
    public abstract AcquiredItem[] Acquired { get; set; }
    #endregion

    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 0x28, 0x01 };
    

    /// <summary>
    /// The offset lets a subclass skip leading reply bytes; parsing starts there and reads strictly
    /// forward.
    /// </summary>
    protected virtual void ParseAnswer(byte[] data, int offset = 0)
    {
        using(var ms = new MemoryStream(data))
        {
            ms.Position = offset;

            MaxAcquireCount = ms.ReadBYTE();
            FactoryAdjustCount = ms.ReadBYTE();
            Factor = ms.ReadBYTE(); // 0 = float / 10 = x 10 / 100 = x 100
            FactoryAdjustDate = ms.ReadDateTime();
            // The table length comes from MaxAcquireCount, not FactoryAdjustCount, so the adjust
            // count does not change how many bytes are consumed.
            FactoryAdjustRefs = ParseRefs(Factor, ms, MaxAcquireCount);
            
            UserAdjustCount = ms.ReadBYTE();
            // userFactor is read only to move past its byte; the user table below is scaled with
            // Factor.
            var userFactor = ms.ReadBYTE(); // Factor ist fix zwischen decices

            UserAdjustDate = ms.ReadDateTime();
            UserAdjustRefs = ParseRefs(Factor, ms, MaxAcquireCount);

            AcquiredCount = ms.ReadBYTE();
            // As above, this byte is skipped and Factor is used for the acquired values.
            var acquiredFactor = ms.ReadBYTE(); // Factor ist fix zwischen decices

            // An AcquiredCount of 0 gives an empty array and reads no more bytes.
            Acquired = new AcquiredItem[AcquiredCount];

            for(int i = 0; i < Acquired.Length; i++)
            {
                Acquired[i] = new AcquiredItem()
                {
                    Time = ms.ReadDateTime(),
                    Reference = ParseFloatFactorDepending(Factor, ms),
                    Measured = ParseFloatFactorDepending(Factor, ms),
                };
            }
        }
    }

    /// <summary>
    /// Removes the acquired point at the index (255: all) from this copy, as the device does not send its new count.
    /// </summary>
    public void RemoveAcquired(int index)
    {
        // Index 255, or a count that is already 0, sets the count to 0 without touching the array.
        if (index == 255 || AcquiredCount <= 0)
        {
            AcquiredCount = 0;
        }
        else
        {
            // Later entries shift down one slot. For example, with count 3 and index 0, entries 1
            // and 2 move to 0 and 1 and the count becomes 2. The array keeps its length, so slot 2
            // still holds the old last entry.
            for (int idx = index; idx < AcquiredCount - 1; idx++)
            {
                Acquired[idx] = Acquired[idx + 1];
            }
            AcquiredCount--;
        }
    }

    protected static float[] ParseRefs(byte factor, Stream ms, byte maxAcquireCount)
    {
        // A maxAcquireCount of 0 returns an empty array and reads nothing.
        var result = new float[maxAcquireCount];
        for (int i = 0; i < result.Length; i++)
        {
            result[i] = ParseFloatFactorDepending(factor, ms);
        }
        return result;
    }

    protected static float ParseFloatFactorDepending(byte factor, Stream ms)
    {
        if (factor == 0)
        {
            return ms.ReadFloat();
        }
        else
        {
            // For example, factor 10 and a raw short of 235 give 23.5, and factor 100 with -150
            // gives -1.5.
            return ms.ReadShort() / (float)factor;
        }
    }
}
