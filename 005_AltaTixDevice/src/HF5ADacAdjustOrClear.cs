/*
 * Sends a two-byte request, the AdjustData value then the Modus value, each cast to one byte, and
 * reads back a single unsigned 16-bit State; reading and writing use the same command bytes.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using System.IO;
using System.ComponentModel;
using AltaTix.Device;


namespace AltaTix.Device
{
    [DisplayName("DAC adjust or clear: Factory or User")]
    public class HF5ADacAdjustOrClear : NfcDacAdjustOrClearBase
    {
        [Category("Clear DAC")]
        public HF5AEnums.AdjustData AdjustData { get; set; }

        [Category("Clear DAC")]
        public HF5AEnums.AdjustOrClear Modus { get; set; }

        [Category("Response")]
        public ushort State { get; set; }


        [Browsable(false)]
        public override byte[] ReadCommand => new byte[] { 0x22, 0x01 };

        [Browsable(false)]
        public override byte[] WriteCommand => new byte[] { 0x22, 0x01 };

        public override void DeSerialize(MemoryStream ms)
        {
            State = ms.ReadUShort();
        }

        public override void Serialize(MemoryStream ms)
        {
            // The byte order in the request is AdjustData then Modus; swapping these two lines
            // swaps what each byte means.
            ms.Write((byte)AdjustData);
            ms.Write((byte)Modus);
        }
    }
}
