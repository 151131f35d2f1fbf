/*
 * Reads and writes the 31-byte HygroClip sensor quality block at 1856. The block holds simulation
 * values, compensation and alarm limits, three coefficients, timing bytes, flag bits and default
 * quality values. Every byte from 0 to 30 is mapped by a property attribute. ERDSerializer moves
 * values between _Data and the properties in SetData and Data.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip
{
   [XmlRoot("DeviceSensorQuality")]
   public class HygroClipSensorQuality : IReadObject, IWriteObject
   {
      private static readonly int START = 0x740;
      private static readonly int LENGTH = 0x1F;
      private static readonly int LINELENGTH = 26;

      private byte[] _Data;

      public HygroClipSensorQuality()
      {
         _Data = new byte[LENGTH];
      }

      /// <summary>
      /// Two-byte fields sit at offsets 0 and 2, and the floats that follow take four bytes each
      /// from 4 to 23.
      /// </summary>
      [ERDShortAsFloatFact100(0)]
      public float HumiSimulation { get; set; }      //  Config\.SQHumiSim

      [ERDShortAsFloatFact100(2)]
      public float TempSimulation { get; set; }      //  Config\.SQTempSim

      [ERDFloat(4)]
      public float KompensationLimit { get; set; }   //  Config\.SQKompensationLimit

      [ERDFloat(8)]
      public float AlarmLimit { get; set; }          //  Config\.SQAlarmLimit

      [ERDFloat(12)]
      public float CoefficientA { get; set; }        //  Config\.SQKompensationA

      [ERDFloat(16)]
      public float CoefficientB { get; set; }        //  Config\.SQKompensationB

      [ERDFloat(20)]
      public float CoefficientC { get; set; }        //  Config\.SQKompensationC

      [ERDByte(24)]
      public byte Frequency { get; set; }            //  Config\.SQFrequency                 1/min

      [ERDByte(25)]
      public byte MinHumidity { get; set; }          //  Config\.SQMinHumidity

      [ERDByte(26)]
      public byte Interval { get; set; }             //  Config\.SQInterval          10s

      /// <summary>
      /// Byte 27 holds two flags in bits 0 and 1, and byte 28 holds EnableSimulation in bit 0.
      /// </summary>
      [ERDBit(27, 0)]
      public bool Enable { get; set; }               //  Config\.SQFlags\.Enable

      [ERDBit(27, 1)]
      public bool EnableCompensation { get; set; }     //  IsOned(Config\.SQFlags\.is_value,HYGROCLIP_COMPENSATION_MASK)                    Compensation
                                                     //  Incompatibility between HW and SW

      [ERDBit(28, 0)]
      public bool EnableSimulation { get; set; }

      /// <summary>
      /// Bytes 29 and 30 are the last two of the 31-byte block.
      /// </summary>
      [ERDByteAsFloatFact10(29)]
      public float DefaultQualityLow { get; set; }   //  Config\.SQDefaultQuality              0..255)/10

      [ERDByteAsFloatFact10(30)]
      public float DefaultQualityHigh { get; set; }

      public string ReadCommand
      {
         // Gives "ERD 0;1856;031;".
         get { return String.Format("ERD 0;{0:000};{1:000};",START,LENGTH); }
      }

      public void SetData(string data)
      {
         // Empty fields are removed rather than kept as zero bytes, so "1;;2" fills bytes 0 and 1
         // with 1 and 2.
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
            // ceil(31 / 26) = 2 EWR lines.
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
               // The first line holds bytes 0 to 25 from 1856, and the second holds bytes 26 to 30
               // from 1882.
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
