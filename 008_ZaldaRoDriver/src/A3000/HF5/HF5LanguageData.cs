/*
 * Builds write-only lines for a language table starting at device address 512. The first line
 * carries a 12-character name, followed by one line per 21-byte text and one line per 10-byte
 * text. Commands returns one "EWR" per line, so its count has to follow the same formula as Data.
 * Both members throw if either text array is null.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HF5;

[XmlRoot("LanguageData")]
public class HF5LanguageData : IWriteObject
{
    private static readonly int START = 512;

    #region IWriteObject Members

    public string[] Commands
    {
        get
        {
            var lineCount = 1;
            lineCount += Text_21Chars.Length;
            lineCount += Text_10Char.Length;
            var result = new string[lineCount];
            for (var ind = 0; ind < lineCount; ind++)
                result[ind] = "EWR";
            return result;
        }
    }

    public string[] Data
    {
        get
        {
            var result = new List<string>();
            var encoding = Encoding.UTF8;
            // Padding counts characters, not bytes, so the line holds exactly 12 bytes only when
            // each character encodes to one UTF-8 byte.
            var data = Language.PadRight(12, '\0');
            // Uses a five-digit address, for example "0;00512;".
            var sBuffer = string.Format("0;{0:00000};", START);
            foreach (var t in encoding.GetBytes(data))
                sBuffer = string.Format("{0}{1:000};", sBuffer, t);
            result.Add(sBuffer);

            var iAdr = START + 12;
            foreach (var sText in Text_21Chars)
            {
                sBuffer = string.Format("0;{0:00000};", iAdr);
                foreach (var t1 in ERDSerializer.GetSlotBytes(encoding, sText.Trim(), 21))
                    sBuffer = string.Format("{0}{1:000};", sBuffer, t1);
                result.Add(sBuffer);
                iAdr += 21;
            }


            // The 10-byte texts start at 776. This leaves 252 bytes, room for twelve 21-byte
            // slots, however many Text_21Chars entries there are.
            iAdr = START + 12 + 252;
            foreach (var sText in Text_10Char)
            {
                sBuffer = string.Format("0;{0:00000};", iAdr);
                foreach (var t2 in ERDSerializer.GetSlotBytes(encoding, sText.Trim(), 10))
                    sBuffer = string.Format("{0}{1:000};", sBuffer, t2);
                result.Add(sBuffer);
                iAdr += 10;
            }

            return result.ToArray();
        }
    }

    public string Version { get; set; }

    public string Device { get; set; }

    public string Language { get; set; }

    public string[] Text_21Chars { get; set; }

    public string[] Text_10Char { get; set; }

    #endregion
}
