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

    protected override void DeSerializeProperties(ref string rx)
    {
        base.DeSerializeProperties(ref rx);
        Alarm1Enable = lu.Alarm1Enable;
        Alarm1Hi = lu.Alarm1Hi;
        Alarm1Low = lu.Alarm1Low;
        Alarm1Hysterese = lu.Alarm1Hy;
    }

    protected override string[] SerializeProperties()
    {
        lu.Alarm1Enable = Alarm1Enable;
        lu.Alarm1Hi = Alarm1Hi;
        lu.Alarm1Low = Alarm1Low;
        lu.Alarm1Hy = Alarm1Hysterese;
        return base.SerializeProperties();
    }
}
