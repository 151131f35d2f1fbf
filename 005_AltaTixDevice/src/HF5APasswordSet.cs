/*
 * A write-only command whose sole payload is Password, written through the stream helper with a
 * fixed width of 10.
 */
using System.IO;
using System.ComponentModel;
using AltaTix.Device;

namespace AltaTix.Device
{
    [DisplayName("HF5A Password Set")]
    public class HF5APasswordSet : NfcPasswordSetBase
    {
        [Category("Password")]
        public string Password { get; set; }

        public override byte[] WriteCommand => new byte[] { 0x0C, 0x01 };

        public override void Serialize(MemoryStream ms)
        {
            ms.Write(Password, 10);
        }
    }
}
