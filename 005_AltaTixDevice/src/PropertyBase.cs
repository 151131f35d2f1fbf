/*
 * Base for device properties that can be both read and written. Subclasses supply the read and
 * write commands and the serialization, while this class provides single-part defaults, no-op part
 * selection and the instance itself as the read and write payload. Browsable(false) hides these
 * members from property grids, and JsonIgnore keeps the self-referencing ReadObject and
 * WriteObject out of JSON. LastRead and LastWrite keep their default DateTime until they are set.
 */
using AltaTix.Interfaces.Interface;
using System.ComponentModel;
using System.Text.Json.Serialization;

namespace AltaTix.Device
{
    public abstract class PropertyBase : IReadWriteable
    {
        [Browsable(false)]
        public abstract byte[] ReadCommand { get; }
        public abstract void DeSerialize(MemoryStream data);
        [Browsable(false)]
        public abstract byte[] WriteCommand { get; }
        public abstract void Serialize(MemoryStream data);

        /// <summary>
        /// A multi-part subclass raises these counts and uses SetWritePart or SetReadPart to choose
        /// which part the next command sends.
        /// </summary>
        [Browsable(false)]
        public virtual int WritePartsCount => 1;


        public virtual void SetWritePart(int index)
        {
        }

        public virtual void SetReadPart(int index)
        {
        }

        [Browsable(false)]
        public virtual int ReadPartsCount => 1;

        [Browsable(false)]
        [JsonIgnore]
        public virtual object ReadObject => this;

        [Browsable(false)]
        [JsonIgnore]
        public virtual object WriteObject => this;

        /// <summary>
        /// No extra receive time by default; subclasses return a positive offset when a command
        /// needs longer.
        /// </summary>
        public virtual int GetTimeoutOffset() => 0;


        [Browsable(false)]
        public DateTime LastRead { get; set; }

        [Browsable(false)]
        public DateTime LastWrite { get; set; }

        [Browsable(false)]
        public bool RS485Available { get; set; }

        [Browsable(false)]
        public bool DisplayAvailable { get; set; }

        public virtual void SerializeReadParameter(MemoryStream data)
        {
        }

        public virtual void SetHiddenCategories()
        {
            throw new NotImplementedException();
        }

        [Browsable(false)]
        public virtual string HiddenCategories { get; set; } = "";
    }
}
