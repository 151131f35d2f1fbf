/*
 * Read-only counterpart of PropertyBase: subclasses supply the read command and deserialization,
 * and reads are single-part by default. ReadObject is the instance itself, and LastRead stays at
 * its default value until it is set.
 */
using AltaTix.Interfaces.Interface;
using System.ComponentModel;

namespace AltaTix.Device
{
    public abstract class ReadOnlyPropertyBase : IReadable
    {
        [Browsable(false)]
        public abstract byte[] ReadCommand { get; }
        public abstract void DeSerialize(MemoryStream data);

        [Browsable(false)]
        public virtual object ReadObject => this;

        [Category("Readonly")]
        [Browsable(false)]
        public virtual DateTime LastRead { get; set; }


        public virtual void SetReadPart(int index)
        {
        }

        [Browsable(false)]
        public virtual int ReadPartsCount => 1;
        public virtual void SerializeReadParameter(MemoryStream data)
        {
        }
    }
}
