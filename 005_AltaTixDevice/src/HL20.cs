/*
 * Describes the HL20 logger: static identity data, a USB port and a second receive timeout set to
 * 500. Its adjustment list holds a humidity and a temperature adjustment, both bound back to this
 * driver.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class HL20 : IxlaViaBase
{
    public static string DeviceName => "HL20";
    public static int Version => 1;
    public static int FirmwareId => 1009;
    public static string PortTypes => "USB";

    public static string IxlaViaId { get; } = "F120";

    public HL20Logging Logging { get; set; }
    public HL20MultiProperties Properties { get; set; }

    public override IDeviceCharacteristic Characteristic { get; }

    public HL20()
    {
        Characteristic = new HL20Characteristic();
        PortType = InterfaceTyp.USB;
        Timing.ReceiveTimeout2 = 500;
    }

    public override void InitAdjust()
    {
        // Replaces any earlier list, so calling InitAdjust again does not duplicate entries.
        Adjust = [];

        Adjust.Add(new Hc2HumiAdjust
        {
            Driver = this
        });
        Adjust.Add(new Hc2TempAdjust
        {
            Driver = this
        });
    }
}
