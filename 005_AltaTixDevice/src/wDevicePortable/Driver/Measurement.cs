/*
 * Parses a measurement answer into a serial and typed values; the probe and LAN logger records
 * share the base class's parser and differ only in type.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using wDevicePortable.Interfaces;

namespace wDevicePortable.Driver.Measurement;

public class MeasurementValue
{
    public MeasurePointType ValueType { get; set; }
    public float Value { get; set; }
    public ValueFlags ValueFlags { get; set; }
}

/// <summary>
/// Measurement answer: serial (uint), number of values (byte), then per value its type (ushort),
/// flags (byte) and value (float).
/// </summary>
public abstract class MeasurementDataBase : IDeserializeReadAnswer, IMeasurementData_Base
{
    public uint Serial { get; private set; }

    public IEnumerable<MeasurementValue> Values { get; private set; } = [];

    public void DeserializeReadAnswer(byte[] data)
    {
        var ms = new MemoryStream(data);
        Serial = ms.ReadUInt();
        var values = new List<MeasurementValue>();
        // The count byte sets the number of 7-byte entries: a count of 2 reads 14 bytes after the
        // 5-byte header, and 0 leaves Values empty.
        for (int count = ms.ReadBYTE(); count > 0; count--)
        {
            values.Add(new MeasurementValue
            {
                ValueType = (MeasurePointType)ms.ReadUShort(),
                ValueFlags = (ValueFlags)ms.ReadBYTE(),
                Value = ms.ReadFloat()
            });
        }
        // Values is replaced, not appended to, so each call reflects only the latest answer.
        Values = values;
    }
}

public class MeasurementData_Probe : MeasurementDataBase
{
}

public class MeasurementData_LanLogger : MeasurementDataBase
{
}
