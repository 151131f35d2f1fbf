/*
 * Reads humidity adjustment info, optionally with temperature data, in one or two parts. A caller
 * picks the part with SetReadPart, sends SerializeReadParameter, then passes the reply to
 * DeSerialize. Part 0 reads the header, the factory and user reference values, the optional
 * temperature references and up to six acquired items. If the device reports more than six items,
 * it sets ReadPartsCount to 2. Part 1 reads the remaining items and copies them into the same
 * Acquired array from index 6. Part 1 relies on Acquired and Factor left by part 0, so part 0 must
 * be parsed first.
 */
using System;
using System.Linq;
using wDevicePortable.Attributes;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    [ClassNiceName("Adjust infos: humi (with temp)")]
    public class HF3AAdjustInfoHumiWithTemp : AdjustInfoBase
    {
        /// <summary>
        /// The first answer holds at most six acquired items. Any beyond that come in the second
        /// part.
        /// </summary>
        private const int MaxAcquiredCountForFirstPart = 6;
        /// <summary>
        /// Stays 1 until a first-part answer reports more than six acquired items.
        /// </summary>
        private int _ReadPartsCount = 1;

        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Humi;
            }
        }

        public override int ReadPartsCount
        {
            get {
                return _ReadPartsCount;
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
        public override byte AcquiredCount {  get; set; }
        public override AltaTix.Interfaces.Interface.AcquiredItem[] Acquired {  get; set; }
        /// <summary>
        /// Set only when the device sends temperature references. Otherwise it is null, and so is
        /// UserAdjustTemperature.
        /// </summary>
        public float[] FactoryAdjustTemperature { get; set; }
        public float[] UserAdjustTemperature { get; set; }
        public int ReadPartIndex { get; set; }

        public override void SetReadPart(int index)
        {
            ReadPartIndex = index;
        }

        public override void SerializeReadParameter(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            // Part numbers on the wire are one-based: part 0 is sent as 1 and part 1 as 2.
            ms.Write((byte)(ReadPartIndex + 1));
        }

        public override void DeSerialize(System.IO.MemoryStream ms)
        {
            ParseAnswer(ms.ToArray(), (int)ms.Position);
        }

        protected override void ParseAnswer(byte[] data, int offset = 0)
        {
            using (var stream = new System.IO.MemoryStream(data))
            {
                stream.Position = offset;
                // Any index below 1 parses the first-part layout. Any index of 1 or more is
                // treated as the continuation.
                if (ReadPartIndex < 1)
                {
                    MaxAcquireCount = stream.ReadBYTE();
                    FactoryAdjustCount = stream.ReadBYTE();
                    Factor = stream.ReadBYTE();
                    FactoryAdjustDate = stream.ReadDateTime();
                    FactoryAdjustRefs = ParseRefs(Factor, stream, MaxAcquireCount);
                    UserAdjustCount = stream.ReadBYTE();
                    // Kept only locally. It is compared with MaxAcquireCount to decide whether
                    // temperature references and per-item temperatures are present.
                    var temperatureAdjustment = stream.ReadBYTE();
                    UserAdjustDate = stream.ReadDateTime();
                    UserAdjustRefs = ParseRefs(Factor, stream, MaxAcquireCount);
                    // Temperature references are read only if bytes remain and the count matches.
                    // In every other case both arrays are reset to null, so values from an earlier
                    // parse do not linger.
                    if (stream.Length - stream.Position > 0 && temperatureAdjustment == MaxAcquireCount)
                    {
                        FactoryAdjustTemperature = ParseRefs(Factor, stream, MaxAcquireCount);
                        UserAdjustTemperature = ParseRefs(Factor, stream, MaxAcquireCount);
                    }
                    else
                    {
                        FactoryAdjustTemperature = null;
                        UserAdjustTemperature = null;
                    }
                    AcquiredCount = stream.ReadBYTE();
                    // For example, AcquiredCount 9 gives 2 parts, while 6 or fewer gives 1.
                    if (AcquiredCount > MaxAcquiredCountForFirstPart)
                    {
                        _ReadPartsCount = 2;
                    }
                    else
                    {
                        _ReadPartsCount = 1;
                    }
                    // One byte is skipped here. Its value is not used.
                    stream.ReadBYTE();

                    // Sized for every reported item. Slots from index 6 on stay null until a
                    // part-1 answer fills them.
                    Acquired = new AcquiredItemHumiWithTemp[AcquiredCount];
                    // For example, AcquiredCount 9 reads 6 items here, and AcquiredCount 3 reads
                    // 3.
                    for (int i = 0; i < System.Math.Min(Acquired.Length, MaxAcquiredCountForFirstPart); i++)
                    {
                        var acquire = new AcquiredItemHumiWithTemp
                        {
                            Time = stream.ReadDateTime(),
                            Reference = ParseFloatFactorDepending(Factor, stream),
                            Measured = ParseFloatFactorDepending(Factor, stream),
                            Temperature = float.NaN,
                        };
                        // When the count does not match, the item has no temperature value in the
                        // stream and Temperature stays NaN.
                        if (temperatureAdjustment == MaxAcquireCount)
                        {
                            acquire.Temperature = ParseFloatFactorDepending(Factor, stream);
                        }
                        Acquired[i] = acquire;
                    }
                }
                else
                {
                    stream.Position = offset;
                    var additionalAcquiredItems = new System.Collections.Generic.List<AcquiredItemHumiWithTemp>();
                    // The count is read again from the second answer and overwrites the part-0
                    // value. For example, 9 gives 3 items to read. A count of 6 or less reads
                    // none.
                    AcquiredCount = stream.ReadBYTE();
                    for (int i = 0; i < AcquiredCount - MaxAcquiredCountForFirstPart; i++)
                    {
                        // Continuation items always carry a temperature, unlike first-part items.
                        // Factor still comes from the part-0 parse.
                        var acquire = new AcquiredItemHumiWithTemp
                        {
                            Time = stream.ReadDateTime(),
                            Reference = ParseFloatFactorDepending(Factor, stream),
                            Measured = ParseFloatFactorDepending(Factor, stream),
                            Temperature = ParseFloatFactorDepending(Factor, stream),
                        };
                        additionalAcquiredItems.Add(acquire);
                    }
                    var moreAcquired = additionalAcquiredItems.Cast<AltaTix.Interfaces.Interface.AcquiredItem>().ToArray();
                    // Copies only if the items fit after the first six. For example, a length of 9
                    // with 3 more gives 9 ≤ 9, so they go to indices 6 to 8. Otherwise they are
                    // dropped.
                    if (moreAcquired.Length + MaxAcquiredCountForFirstPart <= Acquired.Length)
                    {
                        moreAcquired.CopyTo(Acquired, MaxAcquiredCountForFirstPart);
                    }
                }
            }
        }
    }

    /// <summary>
    /// An acquired item with an added temperature. Temperature is NaN when the first part carries
    /// none.
    /// </summary>
    public class AcquiredItemHumiWithTemp : AltaTix.Interfaces.Interface.AcquiredItem
    {
        public float Temperature { get; set; }
    }
}
