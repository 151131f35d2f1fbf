/*
 * Declares that the HL20 supports every listed feature: measuring, properties, logging, firmware
 * update, adjusting and calibrating.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class HL20Characteristic : CharacteristicBase
{
    public override bool MeasureValues => true;
    public override bool Properties => true;
    public override bool Logging => true;
    public override bool FirmwareUpdate => true;
    public override bool Adjust => true;
    public override bool Calibrate => true;

    
}
