/*
 * Declares the HL1 capabilities as fixed flags: measurement values, properties, logging,
 * adjustment and calibration.
 */
namespace AltaTix.Device
{
    public class HL1Characteristic : CharacteristicBase
    {


        public override bool MeasureValues { get => true; }

        public override bool Properties { get => true; }

        public override bool Logging { get => true; }

        public override bool Adjust { get => true; }

        public override bool Calibrate { get => true; }

    }
}
