/*
 * Builds the user-adjust commands for the humidity and temperature channels. A shared abstract
 * base adds the DeleteAcquired flag and AdjustDate. Each concrete class only fixes the measure
 * type. Both Serialize methods write the same fields in the same order: type byte, the two
 * inherited _Unused fields, the flag and the date. Only the first byte differs between them.
 */
using wDevicePortable.Attributes;
using AltaTix.Devices;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    public abstract class AdjustUser_HF3A : AdjustUserBase
    {
        public override bool DeleteAcquired {
            get;
            set;
        }

        public override System.DateTime AdjustDate {
            get;
            set;
        }
    }

    [ClassNiceName("Adjust user: humi")]
    public class HF3AAdjustUserHumi : AdjustUser_HF3A
    {
        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Humi;
            }
        }

        /// <summary>
        /// The write order is the request layout. Reordering these calls changes what the device
        /// receives.
        /// </summary>
        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write(_UnusedIndex);
            ms.Write(_UnusedGetAdjustInfo);
            ms.Write(DeleteAcquired);
            ms.Write(AdjustDate);
        }
    }

    [ClassNiceName("Adjust user: temp")]
    public class HF3AAdjustUserTemp : AdjustUser_HF3A
    {
        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Temp;
            }
        }

        /// <summary>
        /// Same payload as the humidity command. Only the leading type byte differs, so changing
        /// the order here means changing it there too.
        /// </summary>
        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write(_UnusedIndex);
            ms.Write(_UnusedGetAdjustInfo);
            ms.Write(DeleteAcquired);
            ms.Write(AdjustDate);
        }
    }
}
