/*
 * Member-less base for DAC acquire commands on factory or user data; it derives from PropertyBase
 * rather than the read-only base.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase
{
    [ClassNiceName("DAC acquire: Factory or User")]
    public abstract class NfcDacAdjustmentAcquireBase : PropertyBase
    {
    }
}
