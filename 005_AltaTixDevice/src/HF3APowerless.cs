/*
 * The powerless NFC variant. It reuses the name and firmware ID of HF3A_NFC, uses a version offset
 * by 100, and reports the NFC feature flags.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using AltaTix.Devices;

namespace AltaTix.Device
{
    public class HF3APowerless : NfcPowerlessDeviceBase
    {
        public static string DeviceName
        {
            get
            {
                return HF3A_NFC.DeviceName;
            }
        }

        public static int Version
        {
            get
        {
            // The offset keeps this variant's version apart from the NFC one. For example, an NFC
            // version of 5 gives 105.
            return HF3A_NFC.Version + 100;
        }
        }

        public static int FirmwareId
        {
            get
            {
                return HF3A_NFC.FirmwareId;
            }
        }


        public override IDeviceCharacteristic Characteristic { get; }

        public HF3APowerless()
        {
            Characteristic = new HF3ACharacteristic_NFC();
        }

        public HF3APowerlessFactory Factory { get; set; }
        public HF3APowerlessProperties Properties { get; set; }
    }
}
