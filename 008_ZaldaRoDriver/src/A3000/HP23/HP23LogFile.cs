/*
 * Builds the read command for the device's log memory and turns the hex reply into timestamped
 * value sets. ReadCommand and SetData both need LogSettings and Status assigned first. The six
 * probe flags in the settings fix how many words form one value set, and its Intervall spaces the
 * timestamps. Status.LoggFileSize sizes the read and, at 40000 in ring-buffer mode, triggers
 * reordering. SetData decodes the reply into 16-bit words, walks them from the end, and rebuilds
 * Entries in stream order.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("DeviceLogFile")]
    public class HP23LogFile : IReadObject
    {
        public HP23LogSettings LogSettings { private get; set; }
        public HP23Status Status { private get; set; }
        public List<LogEntry> Entries { get; private set; }

        public HP23LogFile()
        {
			Entries = new List<LogEntry>();
		}

        public string ReadCommand
        {
            get
            {
				if (LogSettings == null) { throw new Exception("LogSettings not set"); }
				if (Status == null) { throw new Exception("Status not set"); }

                // The read length comes from Status.LoggFileSize and is padded by 20 unless it is
                // already 39980 or more. For example, 1000 becomes 1020, giving "HRD 63C003FC": a
                // four-digit address followed by a four-digit length.
                int count = Status.LoggFileSize;
                if (count < 39980) { count += 20; }

				return String.Format("HRD {0:X4}{1:X4}", 0x63C0, count);
			}
		}

        public void SetData(String stringData)
        {
			if (LogSettings == null) { throw new Exception("LogSettings not set"); }
			if (Status == null) { throw new Exception("Status not set"); }

			Entries.Clear();

            // One value set holds one word per enabled probe flag. With no flag set nothing can be
            // decoded, so Entries stays empty.
            int valueCount = 0;
            if (LogSettings.Probe1Humi) { valueCount++; }
            if (LogSettings.Probe1Temp) { valueCount++; }
            if (LogSettings.Probe1Calc) { valueCount++; }
            if (LogSettings.Probe2Humi) { valueCount++; }
            if (LogSettings.Probe2Temp) { valueCount++; }
            if (LogSettings.Probe2Calc) { valueCount++; }

            if (valueCount == 0) { return; }

            List<Int16> data0 = new List<Int16>();
            Byte[] bytesBas = new Byte[2];

            // Convert the GSV values and TimeStamps to a list of shorts
            // Read until 0x8000 is read
            for (int i = 0; i < stringData.Length / 4; i++)
			{
				// Each word is four hex characters. BitConverter uses the host byte order, so on a
				// little-endian host the first pair is the low byte; for example, "0180" gives
				// 0x8001 = -32767, the timestamp marker checked below.
				bytesBas[0] = Convert.ToByte(stringData.Substring(i * 4, 2), 16);
				bytesBas[1] = Convert.ToByte(stringData.Substring(i * 4 + 2, 2), 16);
				Int16 s = BitConverter.ToInt16(bytesBas, 0);
				if (s == Int16.MinValue) { break; }
				data0.Add(s);
			}
            // An Int16 of Int16.MinValue (0x8000) has been read
            // Should only happen in Ring buffer mode
            if (Status.LoggFileSize == 40000 && LogSettings.Mode == HP23LogSettings.eLogMode.RingBuffer)
            {
                // Keep writing what's left
                int offset = 0;
                // Starts one past the terminator, so the terminator is dropped. The remaining
                // words are inserted at the front in their own order, so the part after the
                // terminator comes before the part read earlier. If no terminator was met, data0
                // already spans the whole string and nothing is added.
                for (int i = data0.Count + 1; i < stringData.Length / 4; i++)
                {
                    bytesBas[0] = Convert.ToByte(stringData.Substring(i * 4, 2), 16);
                    bytesBas[1] = Convert.ToByte(stringData.Substring(i * 4 + 2, 2), 16);
                    var s = BitConverter.ToInt16(bytesBas, 0);
                    data0.Insert(offset++, s);
                }
            }

            DateTime curTimestamp = DateTime.MinValue;
			Byte[] bytes32 = new Byte[4];
            int start = data0.Count - 1;
            // Walks backwards, so a timestamp marker is met before the value sets stored ahead of
            // it. Each set is inserted at index 0, which restores stream order.
            while (start >= 0)
            {
                // Not enough data left to get a full value set
                if (start < valueCount - 1) { break; }

                if (data0[start] == -32767)
                {
                    // TimeStamp
                    if (start < 2) { break; }
                    // The two words before the marker form a UInt32 of seconds counted from 1
                    // January 2000, with the word at start-2 as the low half.
                    bytesBas = BitConverter.GetBytes(data0[start - 2]);
                    Array.Copy(bytesBas, 0, bytes32, 0, 2);
                    bytesBas = BitConverter.GetBytes(data0[start - 1]);
                    Array.Copy(bytesBas, 0, bytes32, 2, 2);
                    UInt32 uu32 = BitConverter.ToUInt32(bytes32, 0);
                    curTimestamp = new DateTime(2000, 1, 1).AddSeconds(uu32);

                    start -= 3;
                }
                else
                {
                    // Value
                    List<float > values = new List<float>();
                    for (int j = 0; j < valueCount; j++)
                    {
                        Int16 sbtemp = data0[start - (valueCount - j - 1)];
                        float f = Single.NaN;
                        // Decoding works in three ranges. -32768 is NaN. Below -20000, steps are
                        // 0.1 below -200 (-21000 gives -300). Up to 20000, values are hundredths
                        // (2345 gives 23.45). Above that, steps are 0.1 over 200 (25000 gives
                        // 700).
                        if (sbtemp <= Int16.MinValue)
                        {
                            f = Single.NaN;
                        }
                        else if (sbtemp < -20000)
                        {
                            f = -200f + (sbtemp + 20000f) / 10f;
                        }
                        else if (sbtemp <= 20000)
                        {
                            f = sbtemp / 100f;
                        }
                        else
                        {
                            f = 200f + (sbtemp - 20000f) / 10f;
                        }
                        values.Add(f);
                    }
                    start -= valueCount;

                    Entries.Insert(0, new LogEntry() { Timestamp = curTimestamp, Values = values });
                    // Sets decoded before any marker keep DateTime.MinValue. After a marker, each
                    // earlier set is given one Intervall less than the one after it.
                    if (curTimestamp > DateTime.MinValue)
                    {
                        curTimestamp = curTimestamp.Subtract(LogSettings.Intervall);
                    }
                }
            }
        }

        public class LogEntry
        {
            public DateTime Timestamp { get; set; }
            public List<float> Values { get; set; }
        }
    }
}
