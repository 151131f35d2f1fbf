/*
 * Test command for erasing the whole flash that only sets its test number; everything else comes
 * from HF5ATestCommands.
 */
using AltaTix.Device;
using wDevicePortable.Attributes;

using System.ComponentModel;

namespace AltaTix.Device.Test
{
    [ClassNiceNameAttribute("Test: Delete whole flash")]
    public class TestDeleteWholeFlash :
        HF5ATestCommands
    {
        [Category("Set Property")]
        public override HF5AEnums.TestCommand TestNumber { get { return HF5AEnums.TestCommand.DeleteFlash; } }
    }
}
