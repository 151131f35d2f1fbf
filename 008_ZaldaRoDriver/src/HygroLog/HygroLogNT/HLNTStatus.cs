/*
 * Unpacks a device status reply into identity, clock, battery, option and lock fields, plus serial
 * and firmware strings for each probe. SetData reads everything from fixed offsets in the reply's
 * data. Most properties have private setters, so SetData is the only way to fill them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using static ZaldaRo.PortDriver.AsciiProtocoll;
using static ZaldaRo.PortDriver.BinaryProtocoll;
using ZaldaRo.PortDriver;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public class HLNTStatus
    {
        public string Serial { get; private set; }
        public string InstrumentName { get; private set; }
        public char SystemId { get; private set; }
        public byte ID_Code { get; private set; }
        public string FirmwareRelease { get; private set; }
        public DateTime Time { get; private set; }
        public Byte      Battery { get; private set; }
        public HygroLogMeasurement.OptionType OptionType { get; private set; }
        public bool DeviceLock { get; private set; }

        public List<HLNTProbeStatus> Probes { get; set; }

        public HLNTStatus()
        {
            Probes = new List<HLNTProbeStatus>();
            // Eight probe entries are created, but SetData fills only the first seven.
            for (int i = 0; i < 8; ++i)
                Probes.Add(new HLNTProbeStatus());
        }

        internal void SetData(BinaryResponse ans)
        {
            byte[] allData = ans.Data;

            Serial = AsciiProtocoll.ENC.GetString(allData, 0, 10);
            SystemId = (char)allData[10];
            ID_Code = allData[11];
            InstrumentName = AsciiProtocoll.ENC.GetString(allData, 12, 15).Trim();
            FirmwareRelease = AsciiProtocoll.ENC.GetString(allData, 27, 6).Trim();
            // The clock is a count of 5-second steps since 2000-01-01.
            Time = new DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(BitConverter.ToInt32(allData, 33) * 5);
            UInt32 memory = BitConverter.ToUInt32(allData, 37);

            double perc;
            Int32 bat_mili_volt = BitConverter.ToUInt16(allData, 42);

            // Values above 32768 have the top bit removed, e.g. 0x8000 + 7750 becomes 7750 mV.
            if (bat_mili_volt > 32768)
                bat_mili_volt -= 32768;

            // 6500 mV maps to 0 % and 9000 mV to 100 %, clamped in between; e.g. 7750 mV gives 50
            // %.
            perc = 100 * ((bat_mili_volt - 6500) / 2500.0);
            perc = Math.Max(0, perc);
            perc = Math.Min(100, perc);

            // If bit 1 of byte 44 is set, Battery is 255 instead of a percentage.
            Boolean isLoad = (allData[44] & 0x02) == 0x02;
            if (isLoad)
            {
                Battery = System.Convert.ToByte(0xFF);
            } else
            {
                Battery = System.Convert.ToByte(perc);
            }



            OptionType = (HygroLogMeasurement.OptionType)allData[45];
            DeviceLock = ((allData[46] & 0x01) == 0x01);
            for (int i = 0; i < 7; ++i)
            {
                HLNTProbeStatus probe = Probes[i];

                // Probe blocks of 20 bytes start at 106 (106, 126, … 226), and the byte at +18
                // selects how serial and firmware are read.
                var offset = 106 + i * (4 + 4 + 4 + 2 + 6);
                var typeID = allData[offset + 18];
                if (typeID == 0x00)
                {
                    // Type 0x00: the serial is the 32-bit number at +0 in decimal, and the
                    // firmware is built from bytes +5 and +4, e.g. 2 and 1 give "V2.1".
                    probe.Serial = BitConverter.ToUInt32(allData, offset).ToString();
                    probe.Firmware = string.Format("V{0}.{1}", allData[offset + 5], allData[offset + 4]);
                    continue;
                }
                else if (typeID == 0x0C)
                {
                    // Type 0x0C: serial and firmware are ASCII texts of 10 and 6 characters.
                    probe.Serial = AsciiProtocoll.ENC.GetString(allData, offset, 10).Trim();
                    probe.Firmware = AsciiProtocoll.ENC.GetString(allData, offset + 10, 6).Trim();
                    continue;
                }
                else
                {
                    // Any other type clears both strings.
                    probe.Serial = "";
                    probe.Firmware = "";
                    continue;
                }
            }
        }

        public class HLNTProbeStatus
        {
            public string Serial { get; set; }
            public string Firmware { get; set; }
        }
    }
}
