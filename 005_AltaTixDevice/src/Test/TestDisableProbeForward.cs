/*
 * Test command that only sets the DisableProbeForward test number and inherits all other behaviour
 * from HF5ATestCommands.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

using System.ComponentModel;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute("Test: Disable probe forward")]
    public class TestDisableProbeForward :
        HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.DisableProbeForward; } }
    }
}
