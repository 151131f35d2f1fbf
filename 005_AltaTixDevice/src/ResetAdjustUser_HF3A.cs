/*
 * Builds reset-user-adjust commands for the HF3A. Each concrete class writes the same four fields
 * in the same order: value type, two inherited unused fields, then the reset date. The humi and
 * temp classes differ only in the ValueType they return.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Interfaces.Enums;
using wDevicePortable.Attributes;

namespace AltaTix.Device
{
    public abstract class ResetAdjustUser_HF3A : ResetAdjustUserBase
    {
        /// <summary>
        /// Overridden as a plain auto-property, so both concrete commands store the date on the
        /// instance.
        /// </summary>
        public override DateTime ResetDate { get; set; }
    }

    [ClassNiceName("Reset user adjust: humi")]
    public class HF3AResetAdjustUserHumi : ResetAdjustUser_HF3A
    {
        public override MeasurePointType ValueType => MeasurePointType.Humi;

        /// <summary>
        /// Going by the byte counts noted on each write, the payload is 1 + 1 + 1 + 8 = 11 bytes.
        /// The order must match what the receiving side expects.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)ValueType); // 1
            ms.Write(_UnusedIndex); // 1
            ms.Write(_UnusedGetAdjustInfo); // 1
            ms.Write (ResetDate); // 8
        }
    }

    [ClassNiceName("Reset user adjust: temp")]
    public class HF3AResetAdjustUserTemp : ResetAdjustUser_HF3A
    {
        public override MeasurePointType ValueType => MeasurePointType.Temp;

        /// <summary>
        /// Identical to the humi version apart from ValueType, which here writes
        /// MeasurePointType.Temp as the first byte.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            ms.Write((byte)ValueType); // 1
            ms.Write(_UnusedIndex); // 1
            ms.Write(_UnusedGetAdjustInfo); // 1
            ms.Write (ResetDate); // 8
        }
    }
}
