/*
 * NFC device type reporting the name HF5A-2L and firmware id 0x20, with its version taken from
 * V5HandheldControllerProperties.DEVICE_VERSION.
 */
using wDevicePortable;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.Enums;
using AltaTix.Interfaces.Interface;
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Interfaces;
using System.Timers;
using Microsoft.Extensions.Logging;
using AzDevice;
using wDevicePortable.Attributes;

namespace AltaTix.Device
{
    public class HF52A : NfcDeviceBase
    {
        public static string DeviceName => "HF5A-2L";

        public static int Version => V5HandheldControllerProperties.DEVICE_VERSION;

        public static int FirmwareId => 0x20;

        public override IDeviceCharacteristic Characteristic { get; }

        public HF5AFactory Factory { get; set; }

        public HF5AMeasurementData MeasureValues { get; set; }

        public HF52AProperties Properties { get; set; }

        /// <summary>
        /// Characteristic has only a getter, so this constructor is the one place it can be set.
        /// Timing is assigned here too, and is set to the 2L variant.
        /// </summary>
        public HF52A()
        {
            Characteristic = new HF5ACharacteristic();
            Timing = new NfcTiming2L();
        }
    }
}
