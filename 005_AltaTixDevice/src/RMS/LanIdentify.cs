/*
 * Holds the LAN identify record sent in reply to command byte 0x00. The constructor fills in
 * default values until DeSerialize overwrites them.
 */
using System.IO;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Device.RMS
{
    public class LanIdentify : ReadOnlyPropertyBase
    {
        public byte IdentifyFormat { get; set; }
        public FirmwareId FirmwareId { get; set; }
        public ushort PropertyId { get; set; }
        public ushort FactoryId { get; set; }
        public ushort StatusId { get; set; }

        public LanIdentify()
        {
            this.IdentifyFormat = 1;
            this.FirmwareId = FirmwareId.HC2;
            this.PropertyId = 1;
            this.FactoryId = 1;
            this.StatusId = 1;
        }

        public override byte[] ReadCommand
        {
            get {
                return new byte[] { 0x00 };
            }
        }

        /// <summary>
        /// Expects one format byte followed by four ushorts, nine bytes in all, read in this order.
        /// The second field is cast straight to FirmwareId without a range check.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            this.IdentifyFormat = ms.ReadBYTE();
            this.FirmwareId = (FirmwareId) ms.ReadUShort();
            this.PropertyId = ms.ReadUShort();
            this.FactoryId = ms.ReadUShort();
            this.StatusId = ms.ReadUShort();
        }
    }
}
