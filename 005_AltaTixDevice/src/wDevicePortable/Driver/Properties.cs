using System.ComponentModel;
using AltaTix.Device;
using AltaTix.Device.TF5A;
using AltaTix.Enums;
using wDevicePortable.Attributes;
using wDevicePortable.Interfaces;

namespace wDevicePortable.Driver.Properties;

/// <summary>
/// Settings of an HCD probe: description (16 characters), temperature unit (0 °C, 1 °F) and the
/// calculated value shown.
/// </summary>
[ModbusReadCmd(ModBusCommand.ReadProperties)]
[ModbusWriteCmd(ModBusCommand.WriteProperties)]
public class PropertiesData_Probe : IDeserializeReadAnswer, ISerializeWriteParameter
{
    [Category("Device")]
    public string Description { get; set; } = "";
    [Category("Unit")]
    public byte TempUnit { get; set; }
    [Category("Display")]
    public byte Calculation { get; set; }

    public void DeserializeReadAnswer(byte[] data)
    {
        var ms = new MemoryStream(data);
        Description = ms.ReadString(16);
        TempUnit = ms.ReadBYTE();
        Calculation = ms.ReadBYTE();
    }

    public byte[] SerializeWriteParameter() => Record.Bytes(ms =>
    {
        ms.Write(Description, 16);
        ms.Write(TempUnit);
        ms.Write(Calculation);
    });
}

/// <summary>Settings of an HCD probe of the second version.</summary>
public class PropertiesData_Probe_2 : PropertiesData_Probe
{
}

/// <summary>Settings of an HF3A on USB: the record its NFC driver reads and writes.</summary>
[ModbusReadCmd(ModBusCommand.ReadProperties)]
[ModbusWriteCmd(ModBusCommand.WriteProperties)]
public class PropertiesData_HF3A : HF3AProperties, IDeserializeReadAnswer, ISerializeWriteParameter, IPropertiesData_TransmitterInterfaceInfo
{
    public void DeserializeReadAnswer(byte[] data) => DeSerialize(new MemoryStream(data));

    public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
}

/// <summary>Settings of a TF5A on USB: the record its NFC driver reads and writes.</summary>
[ModbusReadCmd(ModBusCommand.ReadProperties)]
[ModbusWriteCmd(ModBusCommand.WriteProperties)]
public class PropertiesData_TF5A : TF5AProperties, IDeserializeReadAnswer, ISerializeWriteParameter, IPropertiesData_TransmitterInterfaceInfo
{
    public void DeserializeReadAnswer(byte[] data) => DeSerialize(new MemoryStream(data));

    public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
}

/// <summary>Settings of a TF52A on USB: the record its NFC driver reads and writes.</summary>
[ModbusReadCmd(ModBusCommand.ReadProperties)]
[ModbusWriteCmd(ModBusCommand.WriteProperties)]
public class PropertiesData_TF52A : TF52AProperties, IDeserializeReadAnswer, ISerializeWriteParameter, IPropertiesData_TransmitterInterfaceInfo
{
    public void DeserializeReadAnswer(byte[] data) => DeSerialize(new MemoryStream(data));

    public byte[] SerializeWriteParameter() => Record.Bytes(Serialize);
}
