/*
 * Declares what PF5 devices support by overriding CharacteristicBase: every listed feature flag is
 * true, and one relay is reported.
 */
namespace AltaTix.Device
{
    public class PF5Characteristic: CharacteristicBase
    {
        public override bool MeasureValues => true;
        public override bool Properties => true;
        public override bool WriteProtection => true;
        public override bool Rs485Address => true;
        /// <summary>
        /// Relais is a count, not a flag.
        /// </summary>
        public override int Relais => 1;
        public override bool SwitchLock => true;
        public override bool SwitchLockNumeric => true;
        public override bool FirmwareUpdate => true;
        public override bool Adjust => true;
        public override bool Calibrate => true;
    }
}
