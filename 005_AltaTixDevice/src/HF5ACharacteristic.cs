/*
 * Capability flags for the HF5A: each of the seven overridden members returns true, so every
 * listed feature is reported as supported.
 */
using AltaTix.Devices.ZalroTro;

namespace AltaTix.Device;

public class HF5ACharacteristic : CharacteristicBase
{
    public override bool MeasureValues => true;

    public override bool Properties => true;

    public override bool WriteProtection => true;

    public override bool FirmwareUpdate => true;

    public override bool Adjust => true;

    public override bool Calibrate => true;

    public override bool ChangeableProbes => true;
}
