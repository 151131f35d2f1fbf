/*
 * Test command that asks the device for its revision. The request is the test number plus a
 * parameter count of zero. The reply carries the echoed command, a byte count, and a string of
 * that many bytes.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using System.IO;
using wDevicePortable.Attributes;
using wDevicePortable;
using AltaTix.Device;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Read revision")]
  public class TestReadRevision : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.ReadRevision; } }

    [Category("Set Property")]
    public override byte ParameterByteCount { get { return 0; } }

    [Category("Response")]
    [ReadOnly(true)]
    public override byte CommandNumber { get; set; }

    [Category("Response")]
    [ReadOnly(true)]
    public override byte ResponseByteCount { get; set; }

    [Category("Response")]
    [ReadOnly(true)]
    public string RevisionNumber { get; set; } = string.Empty;

    public override void SerializeReadParameter(MemoryStream ms)
    {
      ms.Write((byte)TestNumber);
      ms.Write(ParameterByteCount);
    }

    public override void DeSerialize(MemoryStream ms)
    {
      CommandNumber = ms.ReadBYTE();
      ResponseByteCount = ms.ReadBYTE();
      // The length comes from the reply itself: a count byte of 5 reads the next five bytes as the
      // revision.
      RevisionNumber = ms.ReadString(ResponseByteCount);
    }
  }
}
