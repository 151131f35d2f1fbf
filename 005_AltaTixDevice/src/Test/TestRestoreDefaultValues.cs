/*
 * Test command that restores default values; it sets only the test number and takes all request
 * and reply handling from HF5ATestCommands.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using wDevicePortable.Attributes;
using wDevicePortable;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Restore default values")]
  public class TestRestoreDefaultValues : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.RestoreDefaultValues; } }
  }
}
