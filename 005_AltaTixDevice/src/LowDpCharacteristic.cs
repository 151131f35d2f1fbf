/*
 * Reports that the LDP device supports measured values, properties, write protection, adjustment
 * and calibration. Other capabilities keep whatever CharacteristicBase returns.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class LowDpCharacteristic : CharacteristicBase
    {
        public override bool MeasureValues => true;
        public override bool Properties => true;
        public override bool WriteProtection => true;
        public override bool Adjust => true;
        public override bool Calibrate => true;
    }
}
