namespace wDevicePortable.Driver;

/// <summary>
/// Turns a record's stream serialization into the byte arrays of its Modbus commands.
/// </summary>
internal static class Record
{
    public static byte[] Bytes(Action<MemoryStream> serialize)
    {
        var ms = new MemoryStream();
        serialize(ms);
        return ms.ToArray();
    }
}
