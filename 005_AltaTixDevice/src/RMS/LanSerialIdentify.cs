/*
 * Reads the device serial number with command byte 0x09. The 5-byte firmware id comes first in the
 * reply and is skipped before the int serial is read.
 */
using System.IO;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.RMS
{
    internal class LanSerialIdentify: ReadOnlyPropertyBase, IReadable
    {
        public int Serial { get; set; }

        public LanSerialIdentify()
        {
            this.Serial = 0;
        }
        public override byte[] ReadCommand
        {
            get
            {
                return new byte[] { 0x09 };
            }
        }

        public override void DeSerialize(MemoryStream ms)
        {
            ms.ReadByteArray(5); //Lan Firmware id
            Serial = ms.ReadInt();
        }
    }
}
