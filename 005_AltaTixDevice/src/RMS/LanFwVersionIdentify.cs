/*
 * Reads the LAN firmware version and the online and write-protection flags. Command byte 0x07
 * requests them, and the reply is parsed as a 5-byte firmware id that is skipped, then a ushort
 * version and two bools read in that order.
 */
using System.IO;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.RMS
{
    internal class LanFwVersionIdentify: ReadOnlyPropertyBase, IReadable
    {
        public ushort FirmwareVersion { get; set; }
        public bool RmsOnline { get; set; }
        public bool WriteProtected { get; set; }

        public LanFwVersionIdentify()
        {
            this.FirmwareVersion = 0;
        }
        public override byte[] ReadCommand
        {
            get
            {
                return new byte[] { 0x07 };
            }
        }

        public override void DeSerialize(MemoryStream ms)
        {
            ms.ReadByteArray(5); //Lan Firmware id
            FirmwareVersion = ms.ReadUShort();
            RmsOnline = ms.ReadBool();
            WriteProtected = ms.ReadBool();
        }
    }
}
