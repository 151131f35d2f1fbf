using System;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    /// <summary>
    /// HygroClip Log Settings.
    /// Device dependet
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("DeviceLogSettings")]
    public class HygroClipLogSettings : IReadObject, IWriteObject
    {
        /// <summary>
        /// enum status
        /// </summary>
        public enum eLogStatus
        {
            Stopped = 0,
            Started = 1,
            StartedAndOverflow = 2,
            StoppedAndOverflow = 3
        }

        /// <summary>
        /// enum log mode
        /// </summary>
        public enum eLogMode
        {
            Off = 0,
            StartStop = 1,
            RingBuffer = 2
        }

        /// <summary>
        /// Log status
        /// </summary>
        public eLogStatus Status { get; set; }
        /// <summary>
        /// Log mode
        /// </summary>
        public eLogMode Mode { get; set; }
        /// <summary>
        /// Log intervall
        /// </summary>
        public TimeSpan Intervall { get; set; }
        /// <summary>
        /// Time of 1st record.
        /// </summary>
        public DateTime StartTime { get; set; }
        /// <summary>
        /// Size
        /// </summary>
        public int Size { get; set; }

        /// <summary>
        /// send command to get data from device
        /// </summary>
        public string ReadCommand
        {
            get
            {
                return "LGC";
            }
        }

        /// <summary>
        /// store answer from send command from device
        /// </summary>
        /// <param name="data">answer</param>
        public void SetData(string data)
        {
            string[] split = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            if (split.Length >= 5)
            {
                Status = (eLogStatus)StringHelper.TryParseIntDef(split[0], 0);
                Mode = (eLogMode)StringHelper.TryParseIntDef(split[1], 0);
                Intervall = TimeSpan.FromSeconds(StringHelper.TryParseIntDef(split[2], 0) * 5);
                StartTime = new DateTime(2000, 1, 1).AddSeconds(StringHelper.TryParseIntDef(split[3], 0) * 5);
                Size = StringHelper.TryParseIntDef(split[4], 0);

                // overwrite size
                if (Status == eLogStatus.StartedAndOverflow || Status == eLogStatus.StoppedAndOverflow)
                {
                    Size = 2000;
                }

                // if log is stoped show log since start, not latest log entrines ;-)
                if (Status == eLogStatus.Stopped && Size < 2000)
                {
                    StartTime = StartTime.AddSeconds(-1 * Intervall.TotalSeconds * Size);
                }
                // ring buffer: show log since start
                else if (Mode == eLogMode.RingBuffer)
                {
                    // ring buffer, force get log since start
                    if (Status == eLogStatus.StartedAndOverflow)
                    {
                        StartTime = DateTime.Now.Date.AddHours(DateTime.Now.Hour).AddMinutes(DateTime.Now.Minute).AddSeconds(-2000 * Intervall.TotalSeconds);
                    }
                    if (Status == eLogStatus.StoppedAndOverflow)
                    {
                        StartTime = StartTime.AddSeconds(-2000 * Intervall.TotalSeconds);
                    }
                }
            }
        }

        /// <summary>
        /// send commads to device
        /// </summary>
        public string[] Commands
        {
            get
            {
                return new string[] { "LGC" };
            }
        }

        /// <summary>
        /// get data stream for send to device
        /// </summary>
        public string[] Data
        {
            get
            {
                string[] result = new string[1];
                result[0] = string.Format("{0};{1};{2};{3};", (int)Status, (int)Mode, Convert.ToInt32(Intervall.TotalSeconds / 5), Convert.ToInt32((StartTime - new DateTime(2000, 1, 1)).TotalSeconds / 5));
                return result;
            }
        }
    }}
