/*
 * Lays out a language name and three arrays of fixed-width texts as device write lines, one line
 * per text. The language goes to 0x0800, 32-character texts start at 0x0820, 16-character texts at
 * 0x1000 and 8-character texts at 0x1C00, each slot advancing by its width. Commands returns one
 * "EWR" for each Data line, 1 plus the three array lengths. All three arrays must be set before
 * either property is read.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.CRP
{
    [XmlRoot("LanguageData")]
    public class CRPLanguageData : IWriteObject
    {
        public string Version { get; set; }
        public string Device { get; set; }
        public string Language { get; set; }
        /// <summary>
        /// Reading Length on a null array throws, so none of the three arrays may be null for
        /// Commands or Data; Language also may not be null for Data.
        /// </summary>
        public string[] Text_32Chars { get; set; }
        public string[] Text_16Chars { get; set; }
        public string[] Text_8Char { get; set; }


        public string[] Commands
        {
            get
            {
                int allLen = 1;
                allLen += Text_32Chars.Length;
                allLen += Text_16Chars.Length;
                allLen += Text_8Char.Length;

                string[] rdata = new string[allLen];
                for (int j = 0; j < allLen; j++)
                {
                    rdata[j] = "EWR";
                }

                return rdata;
            }
        }

        public string[] Data
        {
            get
            {
                List<string> res = new List<string>();
                Encoding code = Encoding.UTF8;

                // Padded with NUL chars to 32, but unlike the texts it is not trimmed first.
                string lng = this.Language.PadRight(32, (char)0);                
                string data1 = String.Format("0;{0:00000};", 0x0800);
                foreach(byte b in ERDSerializer.GetSlotBytes(code, lng, 32))
                {
                    data1 = String.Format("{0}{1:000};", data1, b);
                }
                res.Add(data1);
                
                // Slot n starts at 0x0820 + 32·n, so the third text (n = 2) goes to 0x0860,
                // printed as "0;02144;". The span up to 0x1000 holds 63 such slots.
                int currAdr = 0x0820;
                foreach (string txt in this.Text_32Chars)
                {
                    string data2 = String.Format("0;{0:00000};", currAdr);
                    string lng2 = txt.Trim().PadRight(32, (char)0);
                    foreach (byte b in ERDSerializer.GetSlotBytes(code, lng2, 32))
                    {
                        data2 = String.Format("{0}{1:000};", data2, b);
                    }
                    res.Add(data2);
                    currAdr += 0x20;
                }

                // 16-byte slots; the span from 0x1000 to 0x1C00 holds 192. For example, the second
                // text goes to 0x1010, printed as "0;04112;".
                currAdr = 0x1000;
                foreach (string txt in this.Text_16Chars)
                {
                    string data3 = String.Format("0;{0:00000};", currAdr);
                    string lng3 = txt.Trim().PadRight(16, (char)0);
                    foreach (byte b in ERDSerializer.GetSlotBytes(code, lng3, 16))
                    {
                        data3 = String.Format("{0}{1:000};", data3, b);
                    }
                    res.Add(data3);
                    currAdr += 0x10;
                }

                // 8-byte slots, so the fourth text goes to 0x1C18, printed as "0;07192;".
                currAdr = 0x1C00;
                foreach (string txt in this.Text_8Char)
                {
                    string data3 = String.Format("0;{0:00000};", currAdr);
                    string lng3 = txt.Trim().PadRight(8, (char)0);
                    foreach (byte b in ERDSerializer.GetSlotBytes(code, lng3, 8))
                    {
                        data3 = String.Format("{0}{1:000};", data3, b);
                    }
                    res.Add(data3);
                    currAdr += 0x08;
                }

                return res.ToArray();
            }
        }
    }
}
