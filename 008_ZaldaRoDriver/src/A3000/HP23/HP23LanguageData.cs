/*
 * Packs the display texts of an HP23 language into one 2048-byte block at 0x400 and splits it into
 * 40 HWR lines for writing. Text_21Chars[0] must be present, because it is trimmed and padded to
 * 12 characters. The remaining entries of both arrays follow it, each ended by a carriage return,
 * up to the first blank entry in each array.
 */
using System;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HP23
{
   [XmlRoot("HP23LanguageData")]
   public class HP23LanguageData : IWriteObject
   {
      private static readonly int START = 0x400;
      private static readonly int LENGTH = 0x800;
      private static readonly int LINELENGTH = 52;

      public string Version { get; set; }

      public string Device { get; set; }

      public string Language { get; set; }

      public int LanguageNumber { get; set; }

      public string[] Text_21Chars { get; set; }

      public string[] Text_10Char { get; set; }

      public string[] Commands
      {
         get
         {
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH);
            string[] result = new string[dlen];
            for (int i = 0; i < dlen; i++) result[i] = "HWR";
            return result;
         }
      }

      public string[] Data
      {
         get
         {
            Encoding utf8 = Encoding.UTF8;
            StringBuilder sb = new StringBuilder();
            // PadRight only pads, so a first text longer than 12 characters is kept whole.
            sb.Append(Text_21Chars[0].Trim().PadRight(12) + "\r");
            for (int i = 1; i < Text_21Chars.Length; i++)
            {
               // The first null or blank entry ends the list, and entries after it are not sent.
               if (String.IsNullOrWhiteSpace(Text_21Chars[i]))
               {
                  break;
               }
               string line = Text_21Chars[i].Trim() + "\r";
               sb.Append(line);
            }
            for (int i = 0; i < Text_10Char.Length; i++)
            {
               if (String.IsNullOrWhiteSpace(Text_10Char[i])) break;
               string line = Text_10Char[i].Trim() + "\r";
               sb.Append(line);
            }

            Byte[] rawdata = utf8.GetBytes(sb.ToString()).ToArray();
            // Text past 2048 bytes is cut off; shorter text leaves the later lines holding only
            // their address.
            if (rawdata.Length > 2048)
            {
               rawdata = rawdata.Take(2048).ToArray();
            }

            // ceil(2048 / 52) = 40 lines. The last starts at 0x400 + 39*52 = 0x0BEC and carries 20
            // bytes when the block is full.
            string[] result = new string[(int) Math.Ceiling((Double) LENGTH/(Double) LINELENGTH)];
            for (int i = 0; i < result.Length; i++)
            {
               string line = String.Format("{0:X4}", START + i*LINELENGTH);
               for (int a = 0; a < LINELENGTH; a++)
               {
                  int ptr = i*LINELENGTH + a;
                  if (ptr >= rawdata.Length) break;
                  line = String.Format("{0}{1:X2}", line, rawdata[ptr]);
               }
               result[i] = line;
            }
            return result;
         }
      }
   }
}
