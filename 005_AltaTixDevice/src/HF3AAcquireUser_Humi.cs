/*
 * Serializes an HF3A user acquire that holds a reference value and a date, as humidity or
 * temperature depending on the derived class.
 */
using wDevicePortable.Attributes;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    public abstract class AcquireUser_HF3A : AcquireUserBase
    {
        public override System.DateTime AcquireDate {
            get;
            set;
        }

        public override float RefValue {
            get;
            set;
        }

        /// <summary>
        /// The write order is the record layout: the value type as one byte, then the two unused
        /// fields, then RefValue and AcquireDate; reordering these lines changes the bytes written.
        /// </summary>
        public override void Serialize(System.IO.MemoryStream ms)
        {
            ms.Write((byte)ValueType);
            ms.Write(_UnusedIndex);
            ms.Write(_UnusedGetAdjustInfo);
            ms.Write(RefValue);
            ms.Write(AcquireDate);
        }
    }

    [ClassNiceName("Acquire user: humi")]
    public class HF3AAcquireUserHumiDirect : AcquireUser_HF3A
    {
        public override MeasurePointType ValueType => MeasurePointType.Humi;
    }

    [ClassNiceName("Acquire user: temp")]
    public class HF3AAcquireUserTempDirect : AcquireUser_HF3A
    {
        public override MeasurePointType ValueType => MeasurePointType.Temp;
    }
}
