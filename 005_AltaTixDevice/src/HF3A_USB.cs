/*
 * USB variant of the HF3A, declaring the name, version and firmware id that HF3A_NFC also reuses,
 * plus an adapter-wrapped property set.
 */
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Enums;
using wDevicePortable.Driver.Properties;

namespace AltaTix.Device
{
    public class HF3A_USB : HF3ABase_USB
    {
        public static string DeviceName => "HF3A";

        public static int Version => 1;

        public static int FirmwareId => 0x24;

        public RmsDevicePropertyAdapter<PropertiesData_HF3A> Properties { get; set; }
    }
}
