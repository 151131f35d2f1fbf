/*
 * An abstract base that only labels measurement commands through ClassNiceName.
 */
using wDevicePortable.Attributes;
using AltaTix.Device;

namespace AltaTix.Device
{
    [ClassNiceName("Measurement")]
    public abstract class NfcMeasurementBase : MeasureDataBase
    {
    }
}
