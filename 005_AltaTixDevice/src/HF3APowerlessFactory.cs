/*
 * Extends the base powerless factory record with three HF3A fields. They are read right after the
 * base fields.
 */
using System.ComponentModel;
using AltaTix.Devices.CommandBase;

namespace AltaTix.Device
{
    public class HF3APowerlessFactory : PowerlessFactoryPropertyBase
    {
        [Category("MFG")]
        public ushort CableLength { get; set; }

        [Category("MFG")]
        public byte Flags { get; set; }

        [Category("MFG")]
        public byte SensorType { get; set; }

        public override void DeSerialize(System.IO.MemoryStream ms)
        {
            // The base fields must be read first, so the stream sits at the cable length when this
            // method continues.
            base.DeSerialize(ms);
            CableLength = ms.ReadUShort();
            Flags = ms.ReadBYTE();
            SensorType = ms.ReadBYTE();
        }
    }
}
