/*
 * A write-only command whose entire payload is the CRC, written as one unsigned 32-bit value under
 * its own command bytes.
 */
using System.IO;
using System.ComponentModel;
using AltaTix.Device;

namespace AltaTix.Device
{
    public class HF5AExecuteFirmwareUpdate : WriteOnlyPropertyBase
    {
        [Category("Update")]
        public uint CRC { get; set; }

        public override byte[] WriteCommand => new byte[] { 0x12, 0x01 };

        public override void Serialize(MemoryStream ms)
        {
            ms.Write(CRC);
        }
    }
}
