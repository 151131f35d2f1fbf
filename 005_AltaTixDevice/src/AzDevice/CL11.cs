using System.ComponentModel;
using AltaTix.Device;
using static AzDevice.AzAnswer;

namespace AzDevice.CL11;

/// <summary>Log settings: "S" answers start mode;interval (s);record count, "W" writes start mode;interval.</summary>
public class CL11LoggSettings : PropertyBase
{
    public enum eStartMode
    {
        Off,
        EmitterButton,
        Immediately,
    }

    [Category("LogSettings")]
    public eStartMode StartMode { get; set; }
    [Category("LogSettings")]
    public int Interval { get; set; } = 60;
    [Category("LogSettings")]
    public int RecordCount { get; private set; }

    public override byte[] ReadCommand => "S"u8.ToArray();
    public override byte[] WriteCommand => "W"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        var f = Fields(data);
        (StartMode, Interval, RecordCount) = ((eStartMode)int.Parse(f[0]), int.Parse(f[1]), int.Parse(f[2]));
    }

    public override void Serialize(MemoryStream data) => Write(data, $"{(int)StartMode};{Interval}");
}

/// <summary>Identify: "V" answers the model and firmware version.</summary>
public class CL11Version : ReadOnlyPropertyBase
{
    public string Model { get; private set; } = "";
    public string FirmwareVersion { get; private set; } = "";

    public override byte[] ReadCommand => "V"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        var f = Fields(data);
        (Model, FirmwareVersion) = (f[0], f[1]);
    }
}

/// <summary>Stops the logging ("X").</summary>
public class CL11StopLogging : WriteOnlyPropertyBase
{
    public override byte[] WriteCommand => "X"u8.ToArray();

    public override void Serialize(MemoryStream data)
    {
    }
}

/// <summary>Device clock: "T" answers it, "C" sets it; both as yyyy-MM-dd HH:mm:ss.</summary>
public class CL11TimeSettings : PropertyBase
{
    public DateTime DeviceTime { get; set; } = DateTime.Now;

    public override byte[] ReadCommand => "T"u8.ToArray();
    public override byte[] WriteCommand => "C"u8.ToArray();

    public override void DeSerialize(MemoryStream data) =>
        DeviceTime = DateTime.ParseExact(Fields(data)[0], "yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);

    public override void Serialize(MemoryStream data) => Write(data, $"{DeviceTime:yyyy-MM-dd HH:mm:ss}");
}

/// <summary>
/// Starts the log download ("D"): the log follows as blocks of a start byte, 20 records and a
/// checksum byte.
/// </summary>
public class CL11Loggfile : WriteOnlyPropertyBase
{
    public override byte[] WriteCommand => "D"u8.ToArray();

    public override void Serialize(MemoryStream data)
    {
    }
}

/// <summary>
/// A CL11 log record of 12 bytes: time (uint, seconds since 2000-01-01), humidity (ushort, tenths
/// of %rh), temperature (short, tenths of °F), CO2 (ushort, ppm), 2 bytes unused.
/// </summary>
public class LoggEntry
{
    public DateTime TimeStamp { get; }
    public float Humi { get; }
    public float Temp { get; }
    public float CO2 { get; }

    public LoggEntry(byte[] record)
    {
        TimeStamp = DateTimeExtensions.FromUIntBytes(record);
        Humi = BitConverter.ToUInt16(record, 4) / 10f;
        Temp = BitConverter.ToInt16(record, 6) / 10f;
        CO2 = BitConverter.ToUInt16(record, 8);
    }
}
