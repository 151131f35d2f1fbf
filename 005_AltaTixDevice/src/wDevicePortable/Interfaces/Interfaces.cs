using wDevicePortable.Driver.Measurement;

namespace wDevicePortable.Interfaces;

/// <summary>Record that parses the answer of its Modbus read command.</summary>
public interface IDeserializeReadAnswer
{
    void DeserializeReadAnswer(byte[] data);
}

/// <summary>Record whose Modbus write command carries its bytes.</summary>
public interface ISerializeWriteParameter
{
    byte[] SerializeWriteParameter();
}

/// <summary>Record whose Modbus read command carries parameters.</summary>
public interface ISerializeReadParameter
{
    byte[] SerializeReadParameter();
}

/// <summary>Measurement record: the device's serial and its values.</summary>
public interface IMeasurementData_Base
{
    uint Serial { get; }

    IEnumerable<MeasurementValue> Values { get; }
}

/// <summary>Settings record of a transmitter that tells which interfaces it has.</summary>
public interface IPropertiesData_TransmitterInterfaceInfo
{
    bool DisplayAvailable { get; }

    bool RS485Available { get; }
}
