/*
 * Member-less read-only base for commands that read factory or user DAC adjustment data.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase
{
    [ClassNiceName("DAC read adjustment data: Factory or User")]
    public abstract class NfcDacAdjustmentReadBase : ReadOnlyPropertyBase
    {
    }
}
