/*
 * Holds the temperature adjustment info of a device and the request that reads it.
 * SerializeReadParameter writes two bytes: the temperature measure type and a fixed part number of
 * 1. DeSerialize passes the received bytes and the current read position to the inherited
 * ParseAnswer, which is expected to fill the overridden properties.
 */
using wDevicePortable.Attributes;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;
using System;

namespace AltaTix.Device
{
    [ClassNiceName("Adjust infos: temp")]
    public class HF3AAdjustInfoTemp : AdjustInfoBase
    {
        /// <summary>
        /// Temperature info is requested as one part. The number 1 matches the humidity variant,
        /// whose first part is also sent as 1 (index 0 plus 1).
        /// </summary>
        private const int TemperatureReadPartIndex = 1;

        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Temp;
            }
        }

        public override byte MaxAcquireCount { get; set; }
        public override byte FactoryAdjustCount { get; set; }
        public override byte Factor { get; set; }
        public override DateTime FactoryAdjustDate { get; set; }
        public override float[] FactoryAdjustRefs { get; set; }
        public override byte UserAdjustCount { get; set; }
        public override System.DateTime UserAdjustDate { get; set; }
        public override float[] UserAdjustRefs { get; set; }
        public override byte AcquiredCount { get; set; }
        public override AltaTix.Interfaces.Interface.AcquiredItem[] Acquired { get; set; }

        public override void SerializeReadParameter(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write((byte)TemperatureReadPartIndex);
        }

        public override void DeSerialize(System.IO.MemoryStream data)
        {
            // ToArray returns the whole buffer whatever the current Position, so the position is
            // passed as the offset where the answer starts.
            ParseAnswer(data.ToArray(), (int)data.Position);
        }
    }
}
