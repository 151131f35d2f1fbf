/*
 * Test command that sets the display backlight. The request is three bytes: the test number, the
 * parameter count 1 and the chosen backlight value. The reply is read only as the echoed command
 * and its byte count.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using System.IO;
using wDevicePortable.Attributes;
using wDevicePortable;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Set display backlight")]
  public class TestSetDisplayBacklight : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.SetDisplayBacklight; } }

    [Category("Set Property")]
    public override byte ParameterByteCount { get { return 1; } }

    [Category("Set Property")]
    public TestDisplayBacklight BacklightNumber { get; set; }

    public override void Serialize(MemoryStream ms)
    {
      ms.Write((byte)TestNumber);
      ms.Write(ParameterByteCount);
      ms.Write((byte)BacklightNumber);
    }

    public override void DeSerialize(MemoryStream ms)
    {
      CommandNumber = ms.ReadBYTE();
      ResponseByteCount = ms.ReadBYTE();
    }
  }
}
