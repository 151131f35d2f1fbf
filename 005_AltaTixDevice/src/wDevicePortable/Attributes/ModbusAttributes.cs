namespace wDevicePortable.Attributes;

/// <summary>
/// Modbus command (<see cref="AltaTix.Enums.ModBusCommand"/>) that reads a record.
/// </summary>
[AttributeUsage(AttributeTargets.Class)]
public class ModbusReadCmdAttribute : Attribute
{
    public ModbusReadCmdAttribute(AltaTix.Enums.ModBusCommand command)
    {
        Command = command;
    }

    public AltaTix.Enums.ModBusCommand Command { get; }
}

/// <summary>
/// Modbus command (<see cref="AltaTix.Enums.ModBusCommand"/>) that writes a record.
/// </summary>
[AttributeUsage(AttributeTargets.Class)]
public class ModbusWriteCmdAttribute : Attribute
{
    public ModbusWriteCmdAttribute(AltaTix.Enums.ModBusCommand command)
    {
        Command = command;
    }

    public AltaTix.Enums.ModBusCommand Command { get; }
}

public static class AttributeHelper
{
    /// <summary>
    /// The attribute of the object's class, also one inherited from a base class.
    /// </summary>
    public static TAttr GetObjAttribute<TAttr>(object o) where TAttr : Attribute =>
        (TAttr)Attribute.GetCustomAttribute(o.GetType(), typeof(TAttr))!;
}
