/*
 * Test command that writes one flash page. The request carries the test number, the fixed
 * parameter count, the page level, the page address, and the data bytes parsed from a hex string
 * entered in the property grid.
 */
using AltaTix.Device.HF5AEnums;
using System.ComponentModel;
using System.IO;
using wDevicePortable.Attributes;
using wDevicePortable;
using wDevicePortable.Driver;

namespace AltaTix.Device.Test
{
  [ClassNiceName("Test: Write flash page")]
  public class TestWriteFlashPage : HF5ATestCommands
  {
    [Category("Set Property")]
    public override TestCommand TestNumber { get { return TestCommand.WriteFlashPage; } }

    [Category("Set Property")]
    public override byte ParameterByteCount { get { return 131; } }

    [Category("Set Property")]
    public TestPageLevel PageLevel { get; set; }

    [Category("Set Property")]
    public ushort FlashPageAddress { get; set; }

    [Category("Set Property")]
    public string DataHexString { get; set; }

    [Category("Set Property")]
    public byte[] FlashData { get; set; }

    [Category("Response")]
    [ReadOnly(true)]
    public override byte CommandNumber { get; set; }

    [Category("Response")]
    [ReadOnly(true)]
    public override byte ResponseByteCount { get; set; }

    public override void Serialize(MemoryStream ms)
    {
      ms.Write((byte)TestNumber);
      ms.Write(ParameterByteCount);
      ms.Write((byte)PageLevel);
      ms.Write(FlashPageAddress);

      // Whitespace is removed first, so hex typed in groups such as "0A 1B" parses as two bytes.
      // FlashData is overwritten with the parsed result on every Serialize, so any value set on it
      // directly is replaced.
      string cleanedHexString = StringHelper.RemoveWhitespace(DataHexString);

      FlashData = StringHelper.HexStringToByteArray(cleanedHexString);
      ms.Write(FlashData);
    }

    public override void DeSerialize(MemoryStream ms)
    {
      CommandNumber = ms.ReadBYTE();
      ResponseByteCount = ms.ReadBYTE();
    }
  }
}
