/*
 * Reads and writes a 29-byte HygroClip block at 1278 holding TempOffset, TempImportance and three
 * PT100 coefficients. SetData parses semicolon-separated decimal bytes into _Data, and
 * ERDSerializer fills the two float properties. PT100Koefficients reads and writes _Data directly.
 * The write ends with a TST command whose data line is fixed.
 */
using System;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip
{
   public class HygroClipSensorData_TempOnly : IReadObject, IWriteObject
   {
      private static readonly int START = 0x4fe;    // 1278;
      private static readonly int LENGTH = 0x1d;    //29;
      private static readonly int LINELENGTH = 26;

      /// <summary>
      /// Bytes 4 to 8 and 13 to 16 map to no property and are written back as last read.
      /// </summary>
      private byte[] _Data;

      public HygroClipSensorData_TempOnly()
      {
         _Data = new byte[LENGTH];
      }

      [ERDFloat(0)]
      public float TempOffset { get; set; }

      [ERDFloat(9)]
      public float TempImportance { get; set; }

      public float[] PT100Koefficients
      {
         get
         {
            float[] result = new float[3];
            for (int i=0; i<result.Length; i++)
            {
               // The coefficients sit at bytes 17, 21 and 25, four bytes each in host byte order,
               // ending at the last byte of the block.
               result[i] = BitConverter.ToSingle(_Data, 17+i*4);
            }
            return result;
         }
         set
         {
            for (int i=0; i<3; i++)
            {
               float data = 0;
               if (value.Length > i)
               {
                  data = value[i];
               }
               Array.Copy(BitConverter.GetBytes(data), 0, _Data, 17+i*4, 4);
            }
         }
      }

      /// <summary>
      /// Returns a new array on each call, in the order PT100Koefficients stores them, so it can be
      /// assigned to that property directly.
      /// </summary>
      public static float[] GetDefaultPT100Coefficients()
      {
         return new[]{0.0039083f, -0.0000005775f, -0.000000000004183f};
      }

      public string ReadCommand
      {
         get { return String.Format("ERD 0;{0:000};{1:000};",START,LENGTH); }
      }

      public void SetData(string data)
      {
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
            // ceil(29 / 26) + 1 = 3, giving two EWR lines followed by a last slot replaced with
            // TST.
            int dlen = (int)Math.Ceiling((Double)LENGTH / (Double)LINELENGTH) + 1;
            string[] result = new string[dlen];
            for (int i=0; i < dlen; i++) result[i] = "EWR";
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
            result[dlen-1] = "5;0;0;";
            return result;
         }
      }
   }
}
