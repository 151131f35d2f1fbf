/*
 * Reads HF1 measurements and settings from AZ text answers, writes the settings back, and sends a
 * humidity adjust reference.
 */
using System.ComponentModel;
using AltaTix.Device;
using static AzDevice.AzAnswer;

namespace AzDevice.HF1;

/// <summary>Measurement: "M" answers temperature (°C);humidity (%rh).</summary>
public class HF1MeasureData : ReadOnlyPropertyBase
{
    public float Temp { get; private set; }
    public float Humi { get; private set; }

    public override byte[] ReadCommand => "M"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        // Float parses with the invariant culture, so "23.5;45.0" gives 23.5 °C and 45 %rh
        // whatever the system locale.
        var f = Fields(data);
        (Temp, Humi) = (Float(f[0]), Float(f[1]));
    }
}

/// <summary>Settings: "P" answers temperature unit (0 °C, 1 °F);auto power off (0/1), "Q" writes them.</summary>
public class HF1DeviceProperties : PropertyBase
{
    [Category("Unit")]
    public bool Fahrenheit { get; set; }
    [Category("Device")]
    public bool AutoPowerOff { get; set; }

    public override byte[] ReadCommand => "P"u8.ToArray();
    public override byte[] WriteCommand => "Q"u8.ToArray();

    public override void DeSerialize(MemoryStream data)
    {
        // Each flag is true only for "1"; the answer "1;0" means Fahrenheit with auto power off
        // disabled.
        var f = Fields(data);
        (Fahrenheit, AutoPowerOff) = (f[0] == "1", f[1] == "1");
    }

    public override void Serialize(MemoryStream data) => Write(data, $"{(Fahrenheit ? 1 : 0)};{(AutoPowerOff ? 1 : 0)}");
}

/// <summary>Humidity adjust to a reference ("A" reference in %rh).</summary>
public class HF1HumiAdjust : WriteOnlyPropertyBase
{
    public float Reference { get; set; }

    public override byte[] WriteCommand => "A"u8.ToArray();

    /// <summary>
    /// The reference is sent with one decimal in invariant format: 45 goes out as "A45.0" plus CR
    /// and 52.37 as "A52.4"; a write through AzProtocol then expects "OK".
    /// </summary>
    public override void Serialize(MemoryStream data) => Write(data, $"{Reference:0.0}");
}
