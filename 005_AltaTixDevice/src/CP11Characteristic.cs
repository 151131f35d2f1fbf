/*
 * Declares what the CP11 supports: properties, calibration and logging, but not live measurement.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class CP11Characteristic : CharacteristicBase
    {
        public override bool MeasureValues => false;
        public override bool Properties => true;
        public override bool Calibrate => true;
        public override bool Logging => true;
    }
}
