/*
 * Describes the HF5A device type: static identity values (name "HF5A", version 1, firmware id 33)
 * plus slots for factory, measurement and settings objects. The constructor fixes Characteristic
 * to an HF5ACharacteristic, while the other three properties stay null until they are assigned.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class HF5A : NfcDeviceBase
{
    public HF5A() : base()
    {
        Characteristic = new HF5ACharacteristic();
    }
    public static string DeviceName => nameof(HF5A);
    public static int Version => 1;
    public static int FirmwareId => 33;

    public override IDeviceCharacteristic Characteristic { get; }

    public HF5AFactory Factory
    {
        get;
        set;
    }

    public HF5AMeasurementData MeasureValues
    {
        get;
        set;
    }

    public HF5AProperties Properties
    {
        get;
        set;
    }
}
