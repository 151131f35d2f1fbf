/*
 * A read-only command with no request payload. Its response holds an update state byte, then a
 * package size and a maximum package count, both unsigned 16-bit.
 */
using System.IO;
using System.ComponentModel;
using AltaTix.Device;


namespace AltaTix.Device
{
    public class HF5AInitFirmwareUpdate : ReadOnlyPropertyBase
    {
        [Category("Update")]
        public byte UpdateState { get; set; }
        [Category("Update")]
        public ushort PackageSize { get; set; }
        [Category("Update")]
        public ushort MaxNumberOfPackages { get; set; }

        public override byte[] ReadCommand => new byte[] { 0x10, 0x01 };

        public override void DeSerialize(MemoryStream ms)
        {
            // The read order must match the response layout exactly.
            UpdateState = ms.ReadBYTE();
            PackageSize = ms.ReadUShort();
            MaxNumberOfPackages = ms.ReadUShort();
        }
    }
}
