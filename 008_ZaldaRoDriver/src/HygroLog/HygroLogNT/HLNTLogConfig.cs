/*
 * Holds the logging configuration of eight inputs and converts it to and from an 8 × 80 byte
 * device block. SetData keeps the received byte array and unpacks each 80-byte slice into the
 * matching HLNTInputLogConfig. GetData writes the editable fields back into that same array and
 * returns it, so it works only after SetData has supplied a 640-byte block. Times are stored as
 * unsigned counts of 5-second steps since 2000-01-01 00:00. Before packing, GetData also
 * recomputes each input's NextFile through GetNextFileTime.
 */
using System;
using System.Collections.Generic;
using System.Text;
using ZaldaRo.PortDriver;
using static ZaldaRo.PortDriver.AsciiProtocoll;
using static ZaldaRo.PortDriver.BinaryProtocoll;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public class HLNTLogConfig
    {
        /// <summary>
        /// Last block received by SetData; GetData edits and returns this same array, so bytes it
        /// does not write (reserve, texts, ID) go back exactly as they came.
        /// </summary>
        private byte[] _Data = null;

        public List<HLNTInputLogConfig> InputLogSettings { get; private set; }

        /// <summary>
        /// Always creates eight entries so SetData can index inputs 0 to 7 without adding any.
        /// </summary>
        public HLNTLogConfig()
        {
            InputLogSettings = new List<HLNTInputLogConfig>();
            for (int i = 0; i < 8; ++i)
                InputLogSettings.Add(new HLNTInputLogConfig());
        }

        internal void SetData(BinaryResponse ans)
        {
            this._Data = ans.Data;

            for (int i = 0; i < 8; ++i)
            {
                int dataOffset = i * 80;

                HLNTInputLogConfig logConfig = this.InputLogSettings[i];

                // Raw value times 5 seconds from 2000-01-01, e.g. 720 gives 3600 s, 2000-01-01
                // 01:00:00.
                logConfig.StartTime = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToUInt32(this._Data, dataOffset) * 5);
                logConfig.StopTime = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToUInt32(this._Data, dataOffset + 4) * 5);
                // The 16-bit interval becomes a TimeSpan by taking the time of day of the moment
                // it marks, e.g. 12 gives 60 s, 00:01:00.
                logConfig.Interval = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToUInt16(this._Data, dataOffset + 8) * 5).TimeOfDay;
                // All three flags share byte +10 as bits 0, 1 and 2; GetData packs them back in
                // the same positions.
                logConfig.SaveHumi = ((this._Data[dataOffset + 10] & 0x01) > 0); //Humidity
                logConfig.SaveTemp = ((this._Data[dataOffset + 10] & 0x02) > 0); //Temperatur
                logConfig.SaveCalc = ((this._Data[dataOffset + 10] & 0x04) > 0); //Calculations
                logConfig.NewFileType = (HLNTLogConfig.NewFileIntervall)this._Data[dataOffset + 11];
                logConfig.NextFile = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToInt32(this._Data, dataOffset + 12) * 5);
                logConfig.Reserve = new byte[4];
                Array.Copy(this._Data, dataOffset + 16, logConfig.Reserve, 0, 4);
                logConfig.UserText = AsciiProtocoll.ENC.GetString(this._Data, dataOffset + 20, 32);
                logConfig.HW4UserName = AsciiProtocoll.ENC.GetString(this._Data, dataOffset + 52, 15);
                // Joins the byte at +67, padded to two digits, and the unsigned 32-bit value at
                // +68, padded to eight, e.g. 3 and 1234 give "03-00001234".
                logConfig.HW4ID = string.Format("{0:00}-{1:00000000}", this._Data[dataOffset + 67], BitConverter.ToUInt32(this._Data, dataOffset + 68));
                logConfig.ConfigDate = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToUInt32(this._Data, dataOffset + 76) * 5);
            }
        }

        internal byte[] GetData()
        {
            if (this._Data == null)
                return null;
            // Only a full 640-byte block from SetData can be patched; otherwise null is returned
            // and nothing is written.
            if (this._Data.Length != (8 * 80))
                return null;
            byte[] data = null;
            for (int i = 0; i < this.InputLogSettings.Count; ++i)
            {
                int dataOffset = i * 80;
                HLNTInputLogConfig inputLogConfig = this.InputLogSettings[i];

                // Converting back divides the seconds since 2000-01-01 by 5 and rounds;
                // Convert.ToUInt32 throws OverflowException for a time before 2000.
                data = BitConverter.GetBytes(Convert.ToUInt32((inputLogConfig.StartTime - new DateTime(2000, 1, 1)).TotalSeconds / 5));
                Array.Copy(data, 0, this._Data, dataOffset, data.Length);
                data = BitConverter.GetBytes(Convert.ToUInt32((inputLogConfig.StopTime - new DateTime(2000, 1, 1)).TotalSeconds / 5));
                Array.Copy(data, 0, this._Data, dataOffset + 4, data.Length);
                data = BitConverter.GetBytes(Convert.ToUInt16(inputLogConfig.Interval.TotalSeconds / 5));
                Array.Copy(data, 0, this._Data, dataOffset + 8, data.Length);
                data = new byte[] { (byte)(
                    (inputLogConfig.SaveHumi ? 0x01 : 0x00) + //Humidity
                    (inputLogConfig.SaveTemp ? 0x02 : 0x00) + //Temperatur
                    (inputLogConfig.SaveCalc ? 0x04 : 0x00)) }; //Calulations
                Array.Copy(data, 0, this._Data, dataOffset + 10, data.Length);
                data = new byte[] { (byte)inputLogConfig.NewFileType };
                Array.Copy(data, 0, this._Data, dataOffset + 11, data.Length);
                // NextFile is recomputed from the start time and file mode, replacing whatever
                // value the entry held.
                inputLogConfig.NextFile = GetNextFileTime(inputLogConfig.StartTime, inputLogConfig.Interval, inputLogConfig.NewFileType);
                data = BitConverter.GetBytes(Convert.ToUInt32((inputLogConfig.NextFile - new DateTime(2000, 1, 1)).TotalSeconds / 5));
                Array.Copy(data, 0, this._Data, dataOffset + 12, data.Length);
                data = BitConverter.GetBytes(Convert.ToUInt32((inputLogConfig.ConfigDate - new DateTime(2000, 1, 1)).TotalSeconds / 5));
                Array.Copy(data, 0, this._Data, dataOffset + 76, data.Length);
            }

            return this._Data;
        }

        /// <summary>
        /// Returns when the next log file begins, counted from start, or from the current UTC time
        /// if start is earlier. HOUR adds the minutes left to the full hour but keeps the seconds,
        /// e.g. 10:20:30 gives 11:00:30. DAY gives the next midnight. MONTH gives the first of the
        /// next month, e.g. 15 March plus 31-15+1 days gives 1 April.
        /// </summary>
        private DateTime GetNextFileTime(DateTime start, TimeSpan intervall, NewFileIntervall mode)
        {
            // Days to the next Monday, indexed by DayOfWeek (Sunday is 0): Sunday adds 1, Monday a
            // full 7 and Saturday 2, so WEEK always lands on a Monday midnight.
            int[] offsetDay = new int[] { 1, 7, 6, 5, 4, 3, 2 };

            if (start < DateTime.UtcNow)
                start = DateTime.UtcNow;

            switch (mode)
            {
                case NewFileIntervall.HOUR:
                    return start.AddMinutes(60 - start.Minute);
                case NewFileIntervall.DAY:
                    return start.Date.AddDays(1);
                case NewFileIntervall.WEEK:
                    return start.Date.AddDays(offsetDay[(byte)start.DayOfWeek]);
                case NewFileIntervall.MONTH:
                    return start.Date.AddDays(DateTime.DaysInMonth(start.Year, start.Month) - start.Day + 1);
                default:
                    // MAX and any unlisted value: 200000 intervals ahead, e.g. a 60 s interval
                    // gives 12,000,000 s, about 139 days.
                    return start.AddSeconds(intervall.TotalSeconds * 200000);
            }
        }

        public class HLNTInputLogConfig
        {
            public DateTime StartTime { get; set; }
            public DateTime StopTime { get; set; }
            public TimeSpan Interval { get; set; }
            public bool SaveHumi { get; set; }
            public bool SaveTemp { get; set; }
            public bool SaveCalc { get; set; }
            public HLNTLogConfig.NewFileIntervall NewFileType { get; set; }
            public DateTime NextFile { get; set; }
            public byte[] Reserve { get; set; }
            public string UserText { get; set; }
            public string HW4UserName { get; set; }
            public string HW4ID { get; set; }
            public DateTime ConfigDate { get; set; }
        }

        /// <summary>
        /// Byte values stored at offset +11 of each input slice.
        /// </summary>
        public enum NewFileIntervall : byte
        {
            MAX = 0, HOUR = 1, DAY = 2, WEEK = 3, MONTH = 4
        }
    }
}
