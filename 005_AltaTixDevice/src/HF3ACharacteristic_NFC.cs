/*
 * Feature flags for the NFC variant. Every listed feature is reported as available except firmware
 * update.
 */
using AltaTix.Devices;

namespace AltaTix.Device
{
    public class HF3ACharacteristic_NFC : CharacteristicBase
    {
        public override bool MeasureValues => true;

        public override bool Properties => true;

        public override bool WriteProtection => true;

        /// <summary>
        /// This is the only flag that differs from the USB variant.
        /// </summary>
        public override bool FirmwareUpdate => false;

        public override bool AuditTrail => true;

        public override bool Adjust => true;

        public override bool Calibrate => true;
    }
}
