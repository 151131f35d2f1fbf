/*
 * Describes the HL21 logger. It uses the HL20's logging and property classes and its timing, has
 * its own identity data and characteristic, and has a temperature adjustment only.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class HL21 : IxlaViaBase
{
	public static string DeviceName => "HL21";
	public static int Version => 1;
	public static int FirmwareId => 1010;
	public static string PortTypes => "USB";

	public static string IxlaViaId { get; } = "F121";

    public HL20Logging Logging { get; set; }
    public HL20MultiProperties Properties { get; set; }


    public override IDeviceCharacteristic Characteristic { get; }

	public HL21()
	{
		Characteristic = new HL21Characteristic();
		PortType = InterfaceTyp.USB;
        Timing.ReceiveTimeout2 = 500;
	}

	public override void InitAdjust()
	{
		// Rebuilt on each call, holding just the temperature adjustment bound to this driver.
		Adjust = [];

		Adjust.Add(new Hc2TempAdjust
		{
			Driver = this
		});
	}
}
