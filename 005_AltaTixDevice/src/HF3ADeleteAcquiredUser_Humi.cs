/*
 * Builds the commands that delete one user-acquired entry for the humidity or temperature channel.
 * The abstract base adds DeleteIndex. Each concrete class only fixes the measure type. Both
 * serialize the same sequence: type byte, the two inherited _Unused fields, then DeleteIndex.
 */
using wDevicePortable.Attributes;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;
using System;

namespace AltaTix.Device
{
    public abstract class DeleteAcquiredUser_HF3A : DeleteAcquiredUserBase
    {
        public override byte DeleteIndex {
            get;
            set;
        }
    }

    [ClassNiceName("Delete user acquired: humi")]
    public class HF3ADeleteAcquiredUserHumi : DeleteAcquiredUser_HF3A
    {
        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Humi;
            }
        }

        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write(_UnusedIndex);
            ms.Write(_UnusedGetAdjustInfo);
            // The index is written last, after the type and the two inherited fields.
            ms.Write(DeleteIndex);
        }
    }

    [ClassNiceName("Delete user acquired: temp")]
    public class HF3ADeleteAcquiredUserTemp : DeleteAcquiredUser_HF3A
    {
        public override MeasurePointType ValueType {
            get {
                return MeasurePointType.Temp;
            }
        }
        /// <summary>
        /// Writes the same layout as the humidity command. Only the leading type byte differs.
        /// </summary>
        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write(_UnusedIndex);
            ms.Write(_UnusedGetAdjustInfo);
            ms.Write(DeleteIndex);
        }
    }
}
