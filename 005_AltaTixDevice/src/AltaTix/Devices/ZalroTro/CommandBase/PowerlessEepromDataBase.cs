/*
 * Reads a range of raw EEPROM blocks and keeps them both as bytes and as a spaced, uppercase hex
 * string. The read command is built from StartBlock and BlocksCount. DeSerialize drops the first
 * six bytes and the last byte of the reply, then formats what is left.
 */
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Text;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

/// <summary>
/// Reads raw EEPROM data.
/// </summary>
public class PowerlessEepromDataBase : AltaTix.Device.ReadOnlyPropertyBase
{
    #region Properties

    [Category("EEPROM Data")]
    public int StartBlock { get; set; }

    [Category("EEPROM Data")]
    public int BlocksCount { get; set; }

    [Category("EEPROM Data")]
    public byte[] EEPROMData { get; set; }
    [Category("EEPROM Data")]
    public string Data { get; set; }

    #endregion

    public PowerlessEepromDataBase()
    {
        StartBlock = 0x00;
        BlocksCount = 1;
        EEPROMData = Array.Empty<byte>();
        Data = string.Empty;
    }

    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { (byte)StartBlock, (byte)BlocksCount };

    public override void DeSerialize(MemoryStream ms)
    {
        var data = ms.ToArray();
        // For example, a 10-byte reply keeps bytes 6 to 8. A 7-byte reply keeps nothing, and a
        // reply shorter than 7 bytes gives a negative count, which the MemoryStream constructor
        // rejects with an exception.
        MemoryStream ds = new MemoryStream(data, 6, data.Length - 7);

        EEPROMData = ds.ToArray();
        Data = ParseData(EEPROMData);
    }

    private string ParseData(byte[] data)
    {
        var result = ByteArrayToString(data);
        result = InsertWhitespace(result);
       return result.ToUpper();
    }

    private string ByteArrayToString(byte[] ba)
    {
        StringBuilder hex = new StringBuilder(ba.Length * 2);
        foreach (byte b in ba)
            hex.AppendFormat("{0:x2}", b);
        return hex.ToString();
    }

    private string InsertWhitespace(string input)
    {
        // Splits the hex text into two-character pairs; for example, bytes 0x0a and 0xff become
        // "0aff", then "0a ff", and finally "0A FF" after ToUpper. An empty array yields an empty
        // string.
        var whiteSpaceList = Enumerable.Range(0, input.Length / 2).Select(i => input.Substring(i * 2, 2));

        return string.Join(" ", whiteSpaceList);
    }
}
