using System.ComponentModel;

namespace AltaTix.Device;

/// <summary>
/// Settings of the HL1 family: the AZ multi-part settings (properties, log settings, auto start)
/// with the humidity alarm of the HL1 properties record.
/// </summary>
public class Hl1MultiProperties : AzMultiProperties
{
    [Category("Alarm Humi")]
    public bool Alarm1Enable { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Hi { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Low { get; set; }
    [Category("Alarm Humi")]
    public float Alarm1Hysterese { get; set; }
}
