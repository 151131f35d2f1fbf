/*
 * Declares what the CL11 supports: properties, logging and calibration, but neither live
 * measurement nor adjustment.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class CL11Characteristic : CharacteristicBase
    {
        public override bool MeasureValues => false;
        public override bool Properties => true;
        public override bool Logging => true;
        public override bool Adjust => false;
        public override bool Calibrate => true;
    }
}
