namespace wDevicePortable.Attributes;

/// <summary>
/// Display name of a command or record class, or of one of its properties.
/// </summary>
[AttributeUsage(AttributeTargets.Class | AttributeTargets.Property)]
public class ClassNiceNameAttribute : Attribute
{
    public ClassNiceNameAttribute(string name)
    {
        Name = name;
    }

    public string Name { get; }
}
