/*
 * Transfers one firmware package per read. The read request carries the total package count, this
 * package's number and its data, and the response reports an update state and the packet number
 * received.
 */
using System.IO;
using System.ComponentModel;
using AltaTix.Device;

namespace AltaTix.Device
{
    public class HF5AFirmwareUpdate : ReadOnlyPropertyBase
    {
        [Category("Update")]
        public ushort TotalNumberOfPackages { get; set; }
        [Category("Update")]
        public ushort PackageNumber { get; set; }
        [Category("Update")]
        public byte[] FwData { get; set; }
        [Category("Status")]
        public byte UpdateState { get; set; }
        [Category("Status")]
        public ushort ReceivedPacketNumber { get; set; }

        public override byte[] ReadCommand => new byte[] { 0x11, 0x01 };

        public override void SerializeReadParameter(MemoryStream ms)
        {
            ms.Write(TotalNumberOfPackages);
            ms.Write(PackageNumber);
            ms.Write(FwData);
        }

        public override void DeSerialize(MemoryStream ms)
        {
            // The response holds the state byte first, then the received packet number.
            UpdateState = ms.ReadBYTE();
            ReceivedPacketNumber = ms.ReadUShort();
        }
    }
}
