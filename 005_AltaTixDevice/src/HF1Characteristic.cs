/*
 * Declares the HF1 capabilities as fixed flags: measurement values, properties, adjustment,
 * calibration and limited reference values.
 */
namespace AltaTix.Device
{
    public class HF1Characteristic : CharacteristicBase
    {


        public override bool MeasureValues { get => true; }

        public override bool Properties { get => true; }

        public override bool Adjust { get => true; }

        public override bool Calibrate { get => true; }

        public override bool HasLimitedReferenceValues { get => true; }

    }
}
