/*
 * Test command that selects a display pattern. The request is three bytes: the test number, the
 * parameter count 1 and the chosen display value. The reply is read only as the echoed command and
 * its byte count.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using System.IO;
using wDevicePortable.Attributes;
using wDevicePortable;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Set display")]
  public class TestSetDisplay : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.SetDisplay; } }

    [Category("Set Property")]
    public override byte ParameterByteCount { get { return 1; } }

    [Category("Set Property")]
    public TestDisplay DisplayNumber { get; set; }

    public override void Serialize(MemoryStream ms)
    {
      ms.Write((byte)TestNumber);
      ms.Write(ParameterByteCount);
      ms.Write((byte)DisplayNumber);
    }

    public override void DeSerialize(MemoryStream ms)
    {
      CommandNumber = ms.ReadBYTE();
      ResponseByteCount = ms.ReadBYTE();
    }
  }
}
