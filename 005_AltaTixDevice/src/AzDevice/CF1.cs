/*
 * Maps the CF1's measurement and settings records onto AZ text answers, and the settings back into
 * text.
 */
using System.ComponentModel;
using AltaTix.Device;
using static AzDevice.AzAnswer;

namespace AzDevice.CF1;

/// <summary>Measurement: "M" answers temperature (°C);humidity (%rh);CO2 (ppm).</summary>
public class CF1MeasureData : ReadOnlyPropertyBase
{
    public float TempCelsius { get; private set; }
    public float Humi { get; private set; }
    public float CO2 { get; private set; }

    public override byte[] ReadCommand => "M"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        // Fields splits the answer on ';' from the current position onward; an answer with fewer
        // than three fields throws IndexOutOfRangeException.
        var f = Fields(data);
        (TempCelsius, Humi, CO2) = (Float(f[0]), Float(f[1]), Float(f[2]));
    }
}

/// <summary>Settings: "P" answers temperature unit (0 °C, 1 °F);CO2 alarm limit (ppm), "Q" writes them.</summary>
public class CF1Properties : PropertyBase
{
    [Category("Unit")]
    public bool Fahrenheit { get; set; }
    [Category("Alarm")]
    public int Co2AlarmLimit { get; set; }

    public override byte[] ReadCommand => "P"u8.ToArray();
    public override byte[] WriteCommand => "Q"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        // Only "1" means Fahrenheit, and any other text reads as Celsius; a limit that is not an
        // integer makes int.Parse throw.
        var f = Fields(data);
        (Fahrenheit, Co2AlarmLimit) = (f[0] == "1", int.Parse(f[1]));
    }

    /// <summary>
    /// Fahrenheit with limit 1000 writes "1;1000", which AzProtocol sends as "Q1;1000" followed by
    /// CR.
    /// </summary>
    public override void Serialize(MemoryStream data) => Write(data, $"{(Fahrenheit ? 1 : 0)};{Co2AlarmLimit}");
}
