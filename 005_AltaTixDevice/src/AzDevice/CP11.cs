namespace AzDevice.CP11;

/// <summary>Log settings of a CP11: those of the CL11.</summary>
public class CP11LogSettings : CL11.CL11LoggSettings
{
}

/// <summary>
/// A CP11 log record of 10 bytes: time (uint, seconds since 2000-01-01), humidity (ushort, tenths
/// of %rh), temperature (short, tenths of °C), CO2 (ushort, ppm).
/// </summary>
public class CP11LoggEntry
{
    public DateTime TimeStamp { get; }
    public float Humi { get; }
    public float Temp { get; }
    public float CO2 { get; }

    public CP11LoggEntry(byte[] record)
    {
        TimeStamp = new DateTime(2000, 1, 1).AddSeconds(BitConverter.ToUInt32(record, 0));
        Humi = BitConverter.ToUInt16(record, 4) / 10f;
        Temp = BitConverter.ToInt16(record, 6) / 10f;
        CO2 = BitConverter.ToUInt16(record, 8);
    }
}
