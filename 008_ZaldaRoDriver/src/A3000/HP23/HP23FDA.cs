/*
 * Maps a 64-byte HP23 memory block at 0x1C0, holding five date/ID pairs, onto properties for
 * reading and writing. SetData parses the hex reply into _Data, and ERDSerializer.TakeData fills
 * the properties from it. Data calls PutData to copy the properties back, then splits the buffer
 * into addressed hex lines that pair index by index with the Commands array.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
   [XmlRoot("DeviceFDAInfo")]
   public class HP23FDA : IReadObject, IWriteObject
   {
      private static readonly int START = 0x1C0;
      private static readonly int LENGTH = 0x40;
      private static readonly int LINELENGTH = 52;

      /// <summary>
      /// Keeps the whole block between reads and writes, so bytes 40 to 63, which no property maps,
      /// are written back as last read.
      /// </summary>
      private byte[] _Data;

      public HP23FDA()
      {
         _Data = new byte[LENGTH];
      }

      [ERDDateTimeUInt32_2000_5S(0)]
      public DateTime UpdateDate { get; set; }

      [ERDInt(4)]
      public Int32 UpdateID { get; set; }

      [ERDDateTimeUInt32_2000_5S(8)]
      public DateTime PropertyDate { get; set; }

      [ERDInt(12)]
      public Int32 PropertyID { get; set; }

      [ERDDateTimeUInt32_2000_5S(16)]
      public DateTime RecordingDate { get; set; }

      [ERDInt(20)]
      public Int32 RecordingID { get; set; }

      [ERDDateTimeUInt32_2000_5S(24)]
      public DateTime Time1Date { get; set; }

      [ERDInt(28)]
      public Int32 Time1ID { get; set; }

      [ERDDateTimeUInt32_2000_5S(32)]
      public DateTime Time2Date { get; set; }

      [ERDInt(36)]
      public Int32 Time2ID { get; set; }

      public string ReadCommand
      {
         get { return String.Format("HRD {0:X4}{1:X4}", START, LENGTH); }
      }

      public void SetData(string data)
      {
         for (int i = 0; i < LENGTH; i++)
         {
            // A short reply stops parsing, and the bytes beyond it keep their previous values.
            if (data.Length < i*2 + 2) break;
            string item = data.Substring(i*2, 2);
            _Data[i] = Convert.ToByte(item, 16);
         }

         ERDSerializer.TakeData(this, _Data);
      }

      public string[] Commands
      {
         get
         {
            // ceil(64 / 52) + 1 = 3, giving two HWR lines and a final TST.
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH) + 1;
            string[] result = new string[dlen];
            for (int i=0; i < dlen-1; i++) result[i] = "HWR";
            result[dlen-1] = "TST";
            return result;
         }
      }

      public string[] Data
      {
         get
         {
            ERDSerializer.PutData(this, _Data);
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH) + 1;
            string[] result = new string[dlen];
            for (int i=0; i < result.Length-1; i++)
            {
               // Lines start at 01C0 with 52 bytes and at 01F4 with 12 bytes; the last slot gets
               // "18;" to go with TST.
               string line = String.Format("{0:X4}",START+i*LINELENGTH);
               for (int a = 0; a < LINELENGTH; a++)
               {
                  int ptr = i*LINELENGTH+a;
                  if (ptr >= _Data.Length) break;
                  line = String.Format("{0}{1:X2}",line,_Data[ptr]);
               }
               result[i] = line;
            }
            result[dlen-1] = "18;";
            return result;
         }
      }
   }
}
