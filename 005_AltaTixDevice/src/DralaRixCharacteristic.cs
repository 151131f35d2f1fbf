/*
 * Capability flags for DralaRix: measurement values, properties, adjustment and calibration are
 * on, and every other flag keeps the CharacteristicBase default.
 */
namespace AltaTix.Device
{
	public class DralaRixCharacteristic : CharacteristicBase
	{
		public override bool MeasureValues { get { return true; } }
		public override bool Properties { get { return true; } }
		public override bool Adjust { get { return true; } }
		public override bool Calibrate { get { return true; } }
	}
}
