/*
 * Member-less base for commands that adjust or clear factory or user DAC data; it derives from
 * PropertyBase rather than the read-only base.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase
{
    [ClassNiceName("DAC adjust or clear: Factory or User")]
    public abstract class NfcDacAdjustOrClearBase : PropertyBase
    {
    }
}
