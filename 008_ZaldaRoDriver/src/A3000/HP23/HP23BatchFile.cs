/*
 * Builds the read command for one logged batch of an HP23 device and decodes the hex reply into
 * timestamped humidity and temperature entries. Status and BatchNumber must both be set before
 * ReadCommand is read, because the batch size comes from Status. SetData then replaces Entries
 * with one entry per 16-hex-character record: 8 characters of time, 4 of humidity and 4 of
 * temperature.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
   [XmlRoot("DeviceBatchFile")]
   public class HP23BatchFile : IReadObject
   {
      /// <summary>
      /// Cleared and refilled on each SetData, so it holds only the most recent reply.
      /// </summary>
      public List<LogEntry> Entries { get; private set; }

      public HP23Status Status
      {
         private get; set;
      }

      public int BatchNumber
      {
         private get; set;
      }

      public HP23BatchFile()
      {
         Entries = new List<LogEntry>();
      }

      public string ReadCommand
      {
         get
         {
            if (Status == null) throw new Exception("Status not set");
            // An out-of-range batch is reset to 0 here, so reading this property can change
            // BatchNumber.
            if (BatchNumber < 0 || BatchNumber > 7) BatchNumber = 0;
            int size = 0;
            if (BatchNumber == 0) size = Status.BatchSize1;
            if (BatchNumber == 1) size = Status.BatchSize2;
            if (BatchNumber == 2) size = Status.BatchSize3;
            if (BatchNumber == 3) size = Status.BatchSize4;
            if (BatchNumber == 4) size = Status.BatchSize5;
            if (BatchNumber == 5) size = Status.BatchSize6;
            if (BatchNumber == 6) size = Status.BatchSize7;
            if (BatchNumber == 7) size = Status.BatchSize8;
            // Each record is 8 bytes (4 time, 2 humidity, 2 temperature). Example: BatchNumber 2
            // with BatchSize3 = 10 gives address 9536 + 4000 = 13536 and size 80, so the command
            // is "HRD 34E00050".
            size = size * 8;
            return String.Format("HRD {0:X4}{1:X4}", 9536 + BatchNumber*2000, size);
         }
      }

      public void SetData(string stringData)
      {
         if (Status == null) throw new Exception("Status not set");
         Entries.Clear();
         // Integer division drops a trailing partial record shorter than 16 characters.
         for (int i = 0; i < stringData.Length / 16; i++)
         {
            DateTime ts = GetTime(stringData, i*16);
            float humi = GetValue(stringData, i*16 + 8);
            float temp = GetValue(stringData, i*16 + 12);

            Entries.Add(new LogEntry{Timestamp = ts, Humi = humi, Temp = temp});
         }
      }

      private static DateTime GetTime(string stringData, int index)
      {
         string data = stringData.Substring(index, 8);
         // The hex pairs are given to BitConverter in string order, so on a little-endian host the
         // first pair is the lowest byte.
         Int32 raw = BitConverter.ToInt32(new byte[]{
               Convert.ToByte(data.Substring(0,2),16),
               Convert.ToByte(data.Substring(2,2),16),
               Convert.ToByte(data.Substring(4,2),16),
               Convert.ToByte(data.Substring(6,2),16)
            },0);
         return ERDDateTimeUInt32_2000.BASE_TIME.AddSeconds(raw);
      }

      private static float GetValue(string stringData, int index)
      {
         string data = stringData.Substring(index, 4);
         Int16 raw = BitConverter.ToInt16(new byte[]{
               Convert.ToByte(data.Substring(0,2),16),
               Convert.ToByte(data.Substring(2,2),16)
            },0);

         // Worked values: 235 gives 23.5, -20010 gives -201.0 and 20005 gives 200.5, while -32766
         // yields NaN.
         if (raw == -32766) return Single.NaN;
         if (raw < -20000) return -200 + (raw + 20000) / 10.0f;
         if (raw <= 20000) return raw / 10.0f;
         return 200 + (raw - 20000) / 10.0f;
      }

      public class LogEntry
      {
         public System.DateTime Timestamp { get; set; }
         public float Humi {  get; set; }
         public float Temp { get; set; }
      }
      
   }
}
