
/*
 * Capability set for HP32: its four overridden flags, for measure values, properties, logging and
 * calibration, all return true.
 */
namespace AltaTix.Device
{
    public class Hp32Characteristic : CharacteristicBase
    {
        public override bool MeasureValues { get => true ; }
        public override bool Properties { get => true; }
        public override bool Logging { get => true; }
        public override bool Calibrate { get => true; }
    }
}
