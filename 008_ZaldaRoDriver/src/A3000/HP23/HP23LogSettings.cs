/*
 * Mirrors the device's 192-byte log settings block at 0x0200. SetData parses a hex reply into a
 * byte buffer and lets ERDSerializer fill the attributed properties. Data writes the properties
 * back into that buffer and splits it into hex lines paired with HWR commands. The probe flags and
 * Intervall read here drive how HP23LogFile decodes the log.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("DeviceLogSettings")]
    public class HP23LogSettings : IReadObject, IWriteObject
    {
        #region Private Fields and Static Readonly

        private static readonly int START = 0x0200;
        private static readonly int LENGTH = 0xc0;
        private static readonly int LINELENGTH = 52;

        /// <summary>
        /// Kept between calls, so Data starts from the bytes the last SetData read.
        /// </summary>
        private byte[] _Data;

        #endregion

        #region CTOR

        public HP23LogSettings()
		{
            _Data = new byte[LENGTH];
		}

        #endregion

        #region Propertie

        #region Enums

        public enum eLogStatus { LOG_STOPPED, LOG_RUNNING }
        [ERDEnum(0)]
        public eLogStatus Status { get; set; }

        public enum eLogMode { StartStop, RingBuffer }
        [ERDEnum(1)]
        public eLogMode Mode { get; set; }

        #endregion

        /// <summary>
        /// Bits 0–5 of byte 2 are the six probe flags. HP23LogFile counts the set ones as the
        /// number of words per log value set.
        /// </summary>
        [ERDBit(2, 0)]
        public Boolean Probe1Humi { get; set; }
        [ERDBit(2, 1)]
        public Boolean Probe1Temp { get; set; }
        [ERDBit(2, 2)]
        public Boolean Probe1Calc { get; set; }
        [ERDBit(2, 3)]
        public Boolean Probe2Humi { get; set; }
        [ERDBit(2, 4)]
        public Boolean Probe2Temp { get; set; }
        [ERDBit(2, 5)]
        public Boolean Probe2Calc { get; set; }
        [ERDTimeSpanUInt16(4)]
        public TimeSpan Intervall { get; set; }

        /// <summary>
        /// Eight 20-byte names at a stride of 20 from offset 32. The last ends at 192, exactly
        /// LENGTH.
        /// </summary>
        [ERDString(32, 20)] public String BatchName1 { get; set; }
        [ERDString(52, 20)] public String BatchName2 { get; set; }
        [ERDString(72, 20)] public String BatchName3 { get; set; }
        [ERDString(92, 20)] public String BatchName4 { get; set; }
        [ERDString(112, 20)] public String BatchName5 { get; set; }
        [ERDString(132, 20)] public String BatchName6 { get; set; }
        [ERDString(152, 20)] public String BatchName7 { get; set; }
        [ERDString(172, 20)] public String BatchName8 { get; set; }

        #endregion

        public String ReadCommand
        {
            get { return String.Format("HRD {0:X4}{1:X4}", START, LENGTH); }
        }

        public void SetData(String data)
        {
            for (int i = 0; i < LENGTH; i++)
            {
                // A reply shorter than 2 * LENGTH hex characters stops early and leaves the
                // remaining bytes as they were.
                if (data.Length < (i * 2) + 2) { break; }
                String value = data.Substring(i * 2, 2);
                _Data[i] = Convert.ToByte(value, 16);
            }

            ERDSerializer.TakeData(this, _Data);
        }

        public String[] Commands
        {
            get
            {
                // 192 / 52 rounds up to 4, so there are four HWR commands, one per Data line.
                int count = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                String[] commands = new String[count];
                for (int i = 0; i < count; i++)
                {
                    commands[i] = "HWR";
                }

                return commands;
            }
        }

        public String[] Data
        {
            get
            {
                ERDSerializer.PutData(this, _Data);

                String[] values = new String[(int)Math.Ceiling((double)LENGTH / LINELENGTH)];
                for (int lines = 0; lines < values.Length; lines++)
                {
                    // Each line is a four-digit hex address followed by two hex digits per byte.
                    // The lines start at 0200, 0234, 0268 and 029C; the last carries only the 36
                    // remaining bytes.
                    String curLine = String.Format("{0:X4}", START + (lines * LINELENGTH));

                    for (int byteIndex = 0; byteIndex < LINELENGTH; byteIndex++)
                    {
                        int curIndex = (lines * LINELENGTH) + byteIndex;
                        if (curIndex >= _Data.Length) { break; }

                        curLine = String.Format("{0}{1:X2}", curLine, _Data[curIndex]);
                    }

                    values[lines] = curLine;
                }
                return values;
            }
        }
    }
}
