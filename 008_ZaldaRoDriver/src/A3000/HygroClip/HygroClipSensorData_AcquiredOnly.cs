/*
 * Reads and writes a 605-byte HygroClip block at 678 holding three 100-entry tables of two-byte
 * values and an acquire count. Both reads and writes use decimal bytes separated by semicolons.
 * The tables are read from and written to _Data directly, while AquireCount passes through
 * ERDSerializer in SetData and Data.
 */
using System;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip
{
   public class HygroClipSensorData_AcquiredOnly : IReadObject, IWriteObject
   {
      private static readonly int START = 0x2a6;
      private static readonly int LENGTH = 0x25d;
      private static readonly int LINELENGTH = 26;

      /// <summary>
      /// Bytes 600 to 603 belong to no property and keep the values last read.
      /// </summary>
      private byte[] _Data;

      public HygroClipSensorData_AcquiredOnly()
      {
         _Data = new byte[LENGTH];
      }

      public short[] RawValues
      {
         get
         {
            // Raw values occupy bytes 0 to 199, nominal values 200 to 399 and temperatures 400 to
            // 599, two bytes per entry in host byte order.
            short[] result = new short[100];
            for (int i=0; i<result.Length; i++)
            {
               result[i] = BitConverter.ToInt16(_Data, 0+i*2);
            }
            return result;
         }
         set
         {
            // A shorter array is padded with zeros and entries past 100 are ignored, so every
            // setter rewrites all 100 slots.
            for (int i=0; i<100; i++)
            {
               short data = 0;
               if (value.Length > i)
               {
                  data = value[i];
               }
               Array.Copy(BitConverter.GetBytes(data), 0, _Data, 0+i*2, 2);
            }
         }
      }

      public UInt16[] NominalValues
      {
         get
         {
            UInt16[] result = new UInt16[100];
            for (int i=0; i<result.Length; i++)
            {
               result[i] = BitConverter.ToUInt16(_Data, 200+i*2);
            }
            return result;
         }
         set
         {
            for (int i=0; i<100; i++)
            {
               UInt16 data = 0;
               if (value.Length > i)
               {
                  data = value[i];
               }
               Array.Copy(BitConverter.GetBytes(data), 0, _Data, 200+i*2, 2);
            }
         }
      }

      public short[] TemperatureValues
      {
         get
         {
            short[] result = new short[100];
            for (int i=0; i<result.Length; i++)
            {
               result[i] = BitConverter.ToInt16(_Data, 400+i*2);
            }
            return result;
         }
         set
         {
            for (int i=0; i<100; i++)
            {
               short data = 0;
               if (value.Length > i)
               {
                  data = value[i];
               }
               Array.Copy(BitConverter.GetBytes(data), 0, _Data, 400+i*2, 2);
            }
         }
      }

      [ERDByte(0x25c)]
      public byte AquireCount { get; set; }

      public string ReadCommand
      {
         // START and LENGTH print in decimal here, giving "ERD 0;678;605;".
         get { return String.Format("ERD 0;{0:000};{1:000};",START,LENGTH); }
      }

      public void SetData(string data)
      {
         // Empty fields are dropped, so each remaining field fills the next byte. byte.Parse
         // throws on text outside 0 to 255.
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
            // ceil(605 / 26) = 24 EWR lines: 23 of 26 bytes and a last one of 7.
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
               // Example: the second line starts "0;0704;", and each byte adds three digits and a
               // semicolon, so 5 becomes "005;".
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
