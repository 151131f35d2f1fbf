/*
 * Test command that switches one LED. The request is the test number, the parameter count 2, the
 * LED number and the on/off value, one byte each. The reply is read only as the echoed command and
 * its byte count.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using System.IO;
using wDevicePortable.Attributes;
using wDevicePortable;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Set LED")]
  public class TestSetLED : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.SetLED; } }

    [Category("Set Property")]
    public override byte ParameterByteCount { get { return 2; } }

    [Category("Set Property")]
    public TestLED LedNumber { get; set; }

    [Category("Set Property")]
    public DisplayOnOff LedOnOff { get; set; }

    public override void Serialize(MemoryStream ms)
    {
      ms.Write((byte)TestNumber);
      ms.Write(ParameterByteCount);
      ms.Write((byte)LedNumber);
      ms.Write((byte)LedOnOff);
    }

    public override void DeSerialize(MemoryStream ms)
    {
      CommandNumber = ms.ReadBYTE();
      ResponseByteCount = ms.ReadBYTE();
    }
  }
}
