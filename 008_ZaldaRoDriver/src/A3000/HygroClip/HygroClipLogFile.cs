using System.Collections.Generic;
using System.Linq;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    /// <summary>
    /// HygroClip Log File.
    /// Device dependet
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("DeviceLogFile")]
    public class HygroClipLogFile : IReadObject
    {
        /// <summary>
        /// log settings which are required by the GetData function.
        /// </summary>
        public HygroClipLogSettings LogSettings { set; private get; }

        /// <summary>
        /// all log entries
        /// calculated by log setting and log data
        /// </summary>
        public List<LogEntry> Entries { get; private set; }

        /// <summary>
        /// class constructor
        /// </summary>
        public HygroClipLogFile()
        {
            Entries = new List<LogEntry>();
        }

        /// <summary>
        /// send command to get data from device
        /// </summary>
        public string ReadCommand
        {
            get
            {
                if (LogSettings == null)
                {
                    throw new System.Exception("LogSettings not set");
                }

                int NoOfBytes = LogSettings.Size * 3;

                // Overflow: 2000 log records plus a sync record (6000+3 bytes)
                if (LogSettings.Status == HygroClipLogSettings.eLogStatus.StartedAndOverflow ||
                    LogSettings.Status == HygroClipLogSettings.eLogStatus.StoppedAndOverflow)
                {
                    NoOfBytes = 6003;
                }

                return string.Format("ERD 0;{0};{1:0000};", 2176, NoOfBytes);
            }
        }

        /// <summary>
        /// store answer from send command from device
        /// </summary>
        /// <param name="data">answer</param>
        public void SetData(string data)
        {
            if (LogSettings == null)
            {
                throw new System.Exception("LogSettings not set");
            }

            byte[] bytes = data.Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries).Select(bs => byte.Parse(bs)).ToArray();
            System.DateTime now = LogSettings.StartTime;
            // position of the first record after the sync record in the ring buffer
            int startNull = 0;
            // Overflow
            // The instrument will return 2000 log data records plus a sync record:
            if (LogSettings.Mode == HygroClipLogSettings.eLogMode.RingBuffer)
            {
                if (LogSettings.Status == HygroClipLogSettings.eLogStatus.StartedAndOverflow ||
                    LogSettings.Status == HygroClipLogSettings.eLogStatus.StoppedAndOverflow)
                {
                    // The number of data bytes will be NoOfBytes=2001*3=6003 bytes
                    if (bytes.Length >= 6003)
                    {
                        // Find sync pattern 255, 255, 255
                        // The instrument will fill the log buffer with the same sync records like the normal log-mode, but the sync record will be shifted to the end of the buffer.
                        for (int i = 0; i < (6001); i = i + 3)
                        {
                            if (bytes[i] == 255 && bytes[i + 1] == 255 && bytes[i + 2] == 255)
                            {
                                startNull = ((i / 3) + 1);
                                break;
                            }
                        }
                    }
                }
            }

            Entries.Clear();
            System.DateTime time = now;
            float humi = float.NaN;
            float temp = float.NaN;
            int p = 0;
            for (int k = 0; k < LogSettings.Size; k++)
            {
                // ring buffer
                // shifted buffer period
                if (k + startNull <= 2000)
                {
                    p = (k + startNull) * 3;
                }
                else
                {
                    p = (k + startNull - 2001) * 3;
                }

                int value = bytes[p] + 256 * bytes[p + 1] + 65536 * bytes[p + 2];
                int m = value & 1023;
                if (m == 1023)
                {
                    humi = float.NaN;
                }
                else
                {
                    humi = m / 10F;
                }

                m = value >> 10;
                if (m == 16383)
                {
                    temp = float.NaN;
                }
                else
                {
                    temp = (m / 20F) - 100F;
                }

                Entries.Add(new LogEntry()
                {
                    Timestamp = time,
                    Humidity = humi,
                    Temperature = temp,
                });
                time = time.Add(LogSettings.Intervall);
            }
        }

        /// <summary>
        /// stores the desired values from the log file
        /// </summary>
        public class LogEntry
        {
            public System.DateTime Timestamp { get; set; }
            public float Humidity { get; set; }
            public float Temperature { get; set; }
        }
    }

}
