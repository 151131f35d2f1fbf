/*
 * Maps an 8-byte block at device address 179 to a date at offset 0 and an integer ID at offset 4.
 * SetData parses the reply into _Data and calls ERDSerializer.TakeData. The Data getter calls
 * PutData before formatting the bytes as write lines.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HF5;

[XmlRoot("DeviceUpdateDate")]
public class HF5FDA : IReadObject, IWriteObject
{
    /// <summary>
    /// This gives the read command "ERD 0;179;008;" and the write-line prefix "0;0179;".
    /// </summary>
    private static readonly int START = 170 + 9;
    private static readonly int LENGTH = 8;
    /// <summary>
    /// Because the block has only 8 bytes, Commands and Data each produce a single line.
    /// </summary>
    private static readonly int LINELENGTH = 26;
    private readonly byte[] _Data;


    public HF5FDA()
    {
        _Data = new byte[LENGTH];
    }

    #region ERD Members

    /// <summary>
    /// The date has to fit in bytes 0 to 3, because FDA_ID starts at offset 4.
    /// </summary>
    [ERDDateTimeUInt32_2000_5S(0)]
    public DateTime FDADate { get; set; }

    [ERDInt(4)]
    public int FDA_ID { get; set; }

    #endregion

    #region IDriverMessageTranslator Members

    public string ReadCommand => string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);

    public void SetData(string data)
    {
        var adr = data.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        for (var ind = 0; ind < adr.Length; ind++)
        {
            if (_Data.Length <= ind)
                break;
            // Entries past the eighth are ignored, and byte.Parse throws on anything that is not a
            // number from 0 to 255.
            _Data[ind] = byte.Parse(adr[ind]);
        }

        ERDSerializer.TakeData(this, _Data);
    }

    public string[] Commands
    {
        get
        {
            var linecount = (int)Math.Ceiling((float)LENGTH / LINELENGTH);
            var commands = new string[linecount];
            for (var ind = 0; ind < linecount; ind++)
                commands[ind] = "EWR";
            return commands;
        }
    }

    public string[] Data
    {
        get
        {
            ERDSerializer.PutData(this, _Data);
            var data = new string[(int)Math.Ceiling((float)LENGTH / LINELENGTH)];
            for (var ind = 0; ind < data.Length; ind++)
            {
                var sBuffer = string.Format("0;{0:0000};", START + (ind * LINELENGTH));
                for (var ind1 = 0; ind1 < LINELENGTH; ind1++)
                {
                    var index = (ind * LINELENGTH) + ind1;
                    if (index >= _Data.Length)
                        break;
                    sBuffer = string.Format("{0}{1:000};", sBuffer, _Data[index]);
                }

                data[ind] = sBuffer;
            }

            return data;
        }
    }

    #endregion
}
