/*
 * Powerless NFC device type that shares HF52A's name, firmware id and characteristic type, and
 * uses its own factory and property set.
 */
using AzDevice;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using Microsoft.Extensions.Logging;
using wDevicePortable;
using wDevicePortable.Attributes;

namespace AltaTix.Device
{
    public class HF52APowerless : NfcPowerlessDeviceBase
    {
        public static string DeviceName => "HF5A-2L";

        /// <summary>
        /// Name and firmware id match HF52A, so this offset is the only static value that tells the
        /// two apart. For example, a DEVICE_VERSION of 5 gives 105 here.
        /// </summary>
        public static int Version => V5HandheldControllerProperties.DEVICE_VERSION + 100;

        public static int FirmwareId => 0x20;

        public override IDeviceCharacteristic Characteristic { get; }

        public HF5APowerlessFactory Factory { get; set; }

        public HF52APowerlessProperties Properties { get; set; }

        public HF52APowerless()
        {
            Characteristic = new HF5ACharacteristic();
        }
    }
}
