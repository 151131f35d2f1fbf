/*
 * Reads and writes a 225-byte HP23 block at 0x2400 holding two formulas with unit and prefix text,
 * a description and an enable flag. SetData moves the hex reply into _Data and
 * ERDSerializer.TakeData fills the properties. Data copies the properties back with PutData and
 * splits the buffer into addressed lines. Unlike the FDA block, the write sends only HWR lines,
 * with no closing TST.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
   [XmlRoot("HP23FormulaInterpreter")]
   public class HP23FormulaInterpreter : IReadObject, IWriteObject
   {
      private static readonly int START = 0x2400;
      private static readonly int LENGTH = 225;
      private static readonly int LINELENGTH = 52;

      private byte[] _Data;

      public HP23FormulaInterpreter()
      {
         _Data = new byte[LENGTH];
      }

      /// <summary>
      /// Byte offsets in the block. The fields run back to back, for example Formula1 covers 0 to
      /// 99 and Unit1 100 to 103, ending with the Enable byte at 224, the last byte of LENGTH.
      /// </summary>
      private enum eAdr
      {
         Formula1 = 0,
         Unit1 = 0x64,
         Prefix1 = 0x068,
         Formula2 = 0x06a,
         Unit2 = 0x0ce,
         Prefix2 = 0x0d2,
         Description = 0x0d4,
         Enable = 0x0e0,
      }

      [ERDString((int)eAdr.Formula1, 100)]
      public string Formula1 { get; set; }

      [ERDString((int)eAdr.Unit1, 4)]
      public string Unit1 { get; set; }

      [ERDString((int)eAdr.Prefix1, 2)]
      public string Prefix1 { get; set; }

      [ERDString((int)eAdr.Formula2, 100)]
      public string Formula2 { get; set; }

      [ERDString((int)eAdr.Unit2, 4)]
      public string Unit2 { get; set; }

      [ERDString((int)eAdr.Prefix2, 2)]
      public string Prefix2 { get; set; }

      [ERDString((int)eAdr.Description, 12)]
      public string Description { get; set; }

      [ERDBit((int)eAdr.Enable, 0)]
      public bool Enable { get; set; }


      public string ReadCommand
      {
         // Yields "HRD 240000E1".
         get { return String.Format("HRD {0:X4}{1:X4}", START, LENGTH); }
      }

      public void SetData(string data)
      {
         for (int i = 0; i < LENGTH; i++)
         {
            // A reply shorter than 450 hex characters leaves the remaining bytes unchanged from
            // the previous contents.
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
            // ceil(225 / 52) = 5 lines: four of 52 bytes starting at 2400, 2434, 2468 and 249C,
            // and one of 17 bytes at 24D0.
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH);
            string[] result = new string[dlen];
            for (int i=0; i < dlen; i++) result[i] = "HWR";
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
               string line = String.Format("{0:X4}",START+i*LINELENGTH);
               for (int a = 0; a < LINELENGTH; a++)
               {
                  int ptr = i*LINELENGTH+a;
                  if (ptr >= _Data.Length) break;
                  line = String.Format("{0}{1:X2}",line,_Data[ptr]);
               }
               result[i] = line;
            }
            return result;
         }
      }
   }
}
