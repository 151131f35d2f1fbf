/*
 * Reads and writes a 21-byte HygroClip block at 1833 holding two reference values, two nominal
 * values, an acquire date and an acquire count. SetData parses semicolon-separated decimal bytes
 * into _Data, and ERDSerializer fills the properties. Data copies them back and emits the block as
 * one addressed EWR line.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip
{
   [XmlRoot("DeviceTempAquire")]
   public class HygroClipTempAcquire : IReadObject, IWriteObject
   {
      private static readonly int START = 0x729;  //1833;
      private static readonly int LENGTH = 0x15;
      private static readonly int LINELENGTH = 26;

      private byte[] _Data;

      public HygroClipTempAcquire()
      {
         _Data = new byte[LENGTH];
      }

      /// <summary>
      /// Four four-byte floats at 0 to 15, the date at 16 to 19 and the count at 20 fill the block
      /// exactly.
      /// </summary>
      [ERDFloat(0)]
      public float RefValue1 { get; set; }

      [ERDFloat(4)]
      public float RefValue2 { get; set; }

      [ERDFloat(8)]
      public float NominalValue1 { get; set; }

      [ERDFloat(12)]
      public float NominalValue2 { get; set; }

      [ERDDateTimeUInt32_2007(16)]
      public DateTime AquireDate { get; set; }

      [ERDByte(20)]
      public byte AquireCount { get; set; }


      public string ReadCommand
      {
         // Gives "ERD 0;1833;021;".
         get { return String.Format("ERD 0;{0:000};{1:000};",START,LENGTH); }
      }

      public void SetData(string data)
      {
         // A byte field outside 0 to 255 makes byte.Parse throw, and surplus fields past 21 are
         // ignored.
         string[] parts = data.Split(new[]{';'}, StringSplitOptions.RemoveEmptyEntries);
         for (int i = 0; i < parts.Length; i++)
         {
            if (_Data.Length <= i) break;
            _Data[i] = byte.Parse(parts[i]);
         }

         ERDSerializer.TakeData(this, _Data);
      }

      public string[] Commands
      {
         get
         {
            // The 21 bytes fit in one 26-byte line, so a single EWR goes out, starting "0;1833;".
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH);
            string[] result = new string[dlen];
            for (int i=0; i < dlen; i++) result[i] = "EWR";
            return result;
         }
      }

      public string[] Data
      {
         get
         {
            ERDSerializer.PutData(this, _Data);
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH);
            string[] result = new string[dlen];
            for (int i=0; i < result.Length; i++)
            {
               string line = String.Format("0;{0:0000};",START+i*LINELENGTH);
               for (int a = 0; a < LINELENGTH; a++)
               {
                  int ptr = i*LINELENGTH+a;
                  if (ptr >= _Data.Length) break;
                  line = String.Format("{0}{1:000};",line,_Data[ptr]);
               }
               result[i] = line;
            }
            return result;
         }
      }
   }
}
