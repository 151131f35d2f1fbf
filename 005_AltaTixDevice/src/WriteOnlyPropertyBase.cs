/*
 * Base for records that are only written to a device: subclasses supply the command bytes and the
 * serialization, and the defaults write a single part with no timeout offset.
 */
using AltaTix.Interfaces.Interface;
using System.ComponentModel;

namespace AltaTix.Device
{
    public abstract class WriteOnlyPropertyBase : IWriteable
    {
        [Browsable(false)]
        public abstract byte[] WriteCommand { get; }
        public abstract void Serialize(MemoryStream data);

        [Browsable(false)]
        public virtual int WritePartsCount => 1;

        public virtual void SetWritePart(int index)
        {
        }

        public virtual int GetTimeoutOffset() => 0;

        [Browsable(false)]
        public virtual object WriteObject => this;

        [Browsable(false)]
        public DateTime LastWrite { get; set; }
    }
}
