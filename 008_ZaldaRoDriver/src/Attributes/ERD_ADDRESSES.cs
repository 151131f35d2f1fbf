/*
 * Attribute types that tag a property with a device memory address and the length its value
 * occupies there. ERDAttribute stores this pair, and each subclass either fixes the length for one
 * kind of value or takes it from the caller. The fixed lengths are 1 for byte, char, enum and bit
 * cells, 2 for 16-bit values and colors, 4 for 32-bit integers, floats, timestamps and IP
 * addresses, and 6 for a physical address; the two string kinds take the length as a parameter.
 * The usage settings allow these attributes only on properties, permit at most one of a given ERD
 * type per property, and let overriding properties inherit them. Several subclasses store
 * identical address and length pairs, so the attribute's type is the only thing that tells, for
 * example, an ERDShort from an ERDUShort.
 */
using System;

namespace ZaldaRo.Driver.Attributes
{
    /// <summary>
    /// ERDAttribute Base Class
    /// Define Memory-Address and Length for a desired Attribute Type
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = true)]
    public class ERDAttribute : Attribute
    {
        /// <summary>
        /// Gets or sets the address.
        /// </summary>
        /// <value>
        /// The address.
        /// </value>
        public int Address { get; set; }
        /// <summary>
        /// Length in address units. The fixed-size subclasses set it to the size of their value
        /// type, for example 4 for ERDFloat and 2 for ERDShort.
        /// </summary>
        public int Length { get; set; }

        /// <summary>
        /// Both values are stored as given, with no range checks; subclasses pass their fixed
        /// length through here.
        /// </summary>
        public ERDAttribute(int addr, int length)
        {
            Address = addr;
            Length = length;
        }
    }

    public class ERDBit : ERDAttribute
    {
        /// <summary>
        /// Index is stored alongside an Address whose length this class always fixes at 1.
        /// </summary>
        public int Index { get; set; }

        public ERDBit(int address, int index)
            : base(address, 1)
        { Index = index; }
    }
    public class ERDByte : ERDAttribute
    {
        public ERDByte(int address)
            : base(address, 1)
        { }
    }
    public class ERDString : ERDAttribute
    {
        public ERDString(int addr, int length)
            : base(addr, length)
        { }
    }
    public class ERDChar : ERDAttribute
    {
        public ERDChar(int addr)
            : base(addr, 1)
        { }
    }
    public class ERDFloat : ERDAttribute
    {
        public ERDFloat(int addr)
            : base(addr, 4)
        { }
    }
    public class ERDShort : ERDAttribute
    {
        public ERDShort(int addr)
            : base(addr, 2)
        { }
    }
    public class ERDUShort : ERDAttribute
    {
        public ERDUShort(int addr)
            : base(addr, 2)
        { }
    }

    public class ERDInt : ERDAttribute
    {
        public ERDInt(int addr)
            : base(addr, 4)
        { }
    }
    public class ERDUInt : ERDAttribute
    {
        public ERDUInt(int addr)
            : base(addr, 4)
        { }
    }


    public class ERDEnum : ERDAttribute
    {
        public ERDEnum(int address)
            : base(address, 1)
        { }
    }
    public class ERDDateTimeUInt32_2000 : ERDAttribute
    {
        public ERDDateTimeUInt32_2000(int address)
            : base(address, 4)
        { }

        /// <summary>
        /// Reference DateTime for this 32-bit timestamp kind, created with
        /// DateTimeKind.Unspecified, so it carries no time zone.
        /// </summary>
        public static readonly DateTime BASE_TIME = new DateTime(2000, 1, 1);
    }

    /// <summary>
    /// Same four-unit size as ERDDateTimeUInt32_2000, but this class declares no BASE_TIME of its
    /// own.
    /// </summary>
    public class ERDDateTimeUInt32_2000_5S : ERDAttribute
    {
        public ERDDateTimeUInt32_2000_5S(int address)
            : base(address, 4)
        { }
    }

    public class ERDDateTimeUInt32_2007 : ERDAttribute
    {
        public ERDDateTimeUInt32_2007(int address)
            : base(address, 4)
        { }

        /// <summary>
        /// Unspecified-kind reference DateTime for this kind; the _5S variant below declares none.
        /// </summary>
        public static readonly DateTime BASE_TIME = new DateTime(2007, 1, 1);
    }

    public class ERDDateTimeUInt32_2007_5S : ERDAttribute
    {
        public ERDDateTimeUInt32_2007_5S(int address)
            : base(address, 4)
        { }
    }

    /// <summary>
    /// A 16-bit timestamp kind: two units long, with a BASE_TIME of the same value as
    /// ERDDateTimeUInt32_2000.BASE_TIME.
    /// </summary>
    public class ERDDateTimeUInt16_2000_MIN : ERDAttribute
    {
        public ERDDateTimeUInt16_2000_MIN(int address)
            : base(address, 2)
        { }

        public static readonly DateTime BASE_TIME = new DateTime(2000, 1, 1);
    }
    public class ERDTimeSpanUInt16 : ERDAttribute
    {
        public ERDTimeSpanUInt16(int address)
            : base(address, 2)
        { }
    }

    public class ERDIPAddress : ERDAttribute
    {
        public ERDIPAddress(int address)
            : base(address, 4)
        { }
    }

    /// <summary>
    /// Six units, the only fixed length above four in these attributes.
    /// </summary>
    public class ERDPhysicalAddress : ERDAttribute
    {
        public ERDPhysicalAddress(int address)
            : base(address, 6)
        { }
    }

    public class ERDUShortColor : ERDAttribute
    {
        public ERDUShortColor(int address)
            : base(address, 2)
        { }
    }
    #region VIRTUELLE ERD Attribute


    /// <summary>
    /// Attributes in this region carry an address and length like the others. ERDSerialString has
    /// the same constructor shape as ERDString and differs only in its type.
    /// </summary>
    public class ERDSerialString : ERDAttribute
    {
        public ERDSerialString(int addr, int length)
            : base(addr, length)
        { }


    }
    /// <summary>
    /// The short-based factor kinds occupy two units and the byte-based ones one unit, so the
    /// stored width, not the factor in the name, sets Length.
    /// </summary>
    public class ERDShortAsFloatFact10 : ERDAttribute
    {
        public ERDShortAsFloatFact10(int addr)
            : base(addr, 2)
        { }
    }

    public class ERDShortAsFloatFact100 : ERDAttribute
    {
        public ERDShortAsFloatFact100(int addr)
            : base(addr, 2)
        { }
    }

    public class ERDByteAsFloatFact10 : ERDAttribute
    {
        public ERDByteAsFloatFact10(int addr)
            : base(addr, 1)
        { }
    }

    public class ERDByteAsFloatFact20 : ERDAttribute
    {
        public ERDByteAsFloatFact20(int addr)
            : base(addr, 1)
        { }
    }
    #endregion
}
