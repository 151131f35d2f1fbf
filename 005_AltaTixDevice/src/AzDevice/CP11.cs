namespace AzDevice.CP11;

/// <summary>Log settings of a CP11: those of the CL11.</summary>
public class CP11LogSettings : CL11.CL11LoggSettings
{
}

/// <summary>
/// A CP11 log record of 10 bytes: the fields of the CL11 record, temperature in tenths of °C.
/// </summary>
public class CP11LoggEntry(byte[] record) : CL11.LoggEntry(record);
