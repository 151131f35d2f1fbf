/*
 * Declares that the HG2 supports measurement values and properties but not calibration.
 */
namespace AltaTix.Devices
{
    using AltaTix.Device;
    using AltaTix.Interfaces.Interface;

    public class Hg2Characteristic : CharacteristicBase
    {
        public override bool MeasureValues => true;
        public override bool Properties => true;
        public override bool Calibrate => false;
    }
}
