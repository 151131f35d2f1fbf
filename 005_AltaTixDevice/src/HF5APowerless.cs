/*
 * Describes the HF5A powerless device with static name, version and firmware ID values.
 * Characteristic is fixed at construction, while callers assign Factory and Properties.
 */
using AltaTix.Interfaces.Interface;
using AltaTix.Device;

namespace AltaTix.Device
{
    public class HF5APowerless : NfcPowerlessDeviceBase
    {
        public static string DeviceName { get { return "HF5A"; } }
        /// <summary>
        /// 1_01 is the integer 101; the underscore only separates digits.
        /// </summary>
        public static int Version { get { return 1_01; } }
        public static int FirmwareId { get { return 0x21; } }
        public override IDeviceCharacteristic Characteristic { get; }

        public HF5APowerlessFactory Factory { get; set; }
        public HF5APowerlessProperties Properties { get; set; }


        public HF5APowerless()
        {
            Characteristic = new HF5ACharacteristic();
        }
    }
}
