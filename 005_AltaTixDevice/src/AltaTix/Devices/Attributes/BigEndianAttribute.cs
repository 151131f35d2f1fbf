namespace AltaTix.Devices.Attributes;

/// <summary>
/// The property's value is shown with its bytes in big-endian order.
/// </summary>
[AttributeUsage(AttributeTargets.Property)]
public class BigEndianAttribute : Attribute
{
}

/// <summary>
/// The property's value is shown as a hexadecimal number.
/// </summary>
[AttributeUsage(AttributeTargets.Property)]
public class HexDisplayAttribute : Attribute
{
}
