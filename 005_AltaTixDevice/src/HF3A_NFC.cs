/*
 * NFC variant of the HF3A, taking its name, version and firmware id from HF3A_USB so both variants
 * report identical identity values.
 */
using wDevicePortable;

namespace AltaTix.Device
{
    public class HF3A_NFC : HF3ABase_NFC
    {
        public static string DeviceName => HF3A_USB.DeviceName;

        public static int Version => HF3A_USB.Version;

        public static int FirmwareId => HF3A_USB.FirmwareId;

        public HF3AProperties Properties { get; set; }
    }
}
