/*
 * Parses a log file read from the device into a header text, the list of logged channels and their
 * timestamped values. ConvertFromBinary checks that Content starts with "[#" and reads a
 * zero-terminated ASCII header guarded by a CRC16. It takes channel names and units from the [#1]
 * and [#2] header sections through ConverUnit. It then reads fixed 21-byte records until a
 * terminator or the end of the data. It returns null when the content is missing or empty, starts
 * wrongly or fails the header checksum.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ZaldaRo.PortDriver;
using static ZaldaRo.PortDriver.AsciiProtocoll;
using static ZaldaRo.PortDriver.BinaryProtocoll;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public class HLNTLogFile
    {
       
        public string FileName { get; set; }
        public int FileSize { get; set; }
        public byte[] Content { get; set; }

        public HLNTLogFileContent ConvertFromBinary()
        {
            if (this.Content == null)
                return null;
            if (this.Content.Length == 0)
                return null;

            using (MemoryStream ms = new MemoryStream(this.Content))
            {
                byte b = ms.ReadBYTE();
                byte b1 = ms.ReadBYTE();
                if (b != '[')
                    return null;
                if (b1 != '#')
                    return null;

                HLNTLogFileContent fileContent = new HLNTLogFileContent();

                byte[] headerRaw = null;
                // Rewinds to the start so the "[#" bytes are included in the header and its
                // checksum.
                ms.Seek(0, SeekOrigin.Begin);

                using (MemoryStream headStream = new MemoryStream())
                {
                    // Copies bytes up to the first zero byte, which is consumed but not stored;
                    // the loop also stops once more than 5000 bytes have been collected.
                    do
                    {
                        b = ms.ReadBYTE();
                        if (b > 0)
                            headStream.WriteByte(b);
                    } while (b > 0 && (headStream.Length <= 5000));
                    headerRaw = headStream.ToArray();
                }
                // The two bytes after the header terminator are its CRC16, low byte first.
                if (ms.ReadBYTE() + ms.ReadBYTE() * 0x100 != BinaryProtocoll.CRC16(headerRaw, headerRaw.Length))
                    return null;

                fileContent.HeaderString = AsciiProtocoll.ENC.GetString(headerRaw, 0, headerRaw.Length).Trim();

                HygroLogMeasurement.Unit unit1 = HygroLogMeasurement.Unit.NONE;
                HygroLogMeasurement.Unit unit2 = HygroLogMeasurement.Unit.NONE;
                var headerLines = fileContent.HeaderString.Split(new string[] { "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries);
                for (int i = 0; i < headerLines.Length; ++i)
                {
                    string line = headerLines[i];
                    // The line after a [#1] or [#2] tag is read as name=unit. A name of "-" leaves
                    // that channel at NONE, and an unrecognized unit falls back to humidity for
                    // channel 1 and °C for channel 2.
                    if (line.StartsWith("[#1]"))
                    {
                        string[] un = headerLines[i + 1].Split('=');
                        if (un[0].Trim() == "-")
                            continue;
                        unit1 = ConverUnit(un[1], HygroLogMeasurement.Unit.HUMI);
                        if (unit1 != HygroLogMeasurement.Unit.NONE)
                            fileContent.Units.Add(new HLNTLogFileContent.UnitInfo() { Name = un[0].Trim(), Unit = unit1 });
                    }
                    else if (line.StartsWith("[#2]"))
                    {
                        string[] un = headerLines[i + 1].Split('=');
                        if (un[0].Trim() == "-")
                            continue;
                        unit2 = ConverUnit(un[1], HygroLogMeasurement.Unit.C);
                        if (unit2 != HygroLogMeasurement.Unit.NONE)
                            fileContent.Units.Add(new HLNTLogFileContent.UnitInfo() { Name = un[0].Trim(), Unit = unit2 });
                    }
                    else
                        continue;
                }
                // Record layout: a 5-second step count since 2000 at bytes 0-3, channel 1 and 2
                // floats at 4-7 and 8-11, invalid flags at 16 and 17, and a CRC16 over bytes 0-18
                // stored at 19-20.
                byte[] dataEntryBytes = new byte[21];
                while (true)
                {
                    if (ms.Read(dataEntryBytes, 0, dataEntryBytes.Length) != dataEntryBytes.Length)
                        break;
                    // A timestamp of 0xFFFFFFFE marks the end of the records, as does a short read
                    // at the end of the stream.
                    if (BitConverter.ToUInt32(dataEntryBytes, 0) == 0xFFFFFFFE)
                        break;

                    DateTime entryTime = new DateTime(2000,1,1).AddSeconds(BitConverter.ToUInt32(dataEntryBytes, 0) * 5);

                    List<float> values = new List<float>();
                    float f1 = BitConverter.ToSingle(dataEntryBytes, 4);
                    float f2 = BitConverter.ToSingle(dataEntryBytes, 8);
                    bool f1Invalid = dataEntryBytes[16] != 0;
                    bool f2Invalid = dataEntryBytes[17] != 0;

                    if (f1Invalid)
                        f1 = float.NaN;
                    if (f2Invalid)
                        f2 = float.NaN;

                    // Values holds only the channels that have a unit, in channel order, so it has
                    // zero, one or two entries.
                    if (unit1 != HygroLogMeasurement.Unit.NONE)
                        values.Add(f1);
                    if (unit2 != HygroLogMeasurement.Unit.NONE)
                        values.Add(f2);

                    // A record whose checksum does not match is skipped, and reading continues
                    // with the next 21 bytes.
                    if ((UInt16)(BitConverter.ToUInt16(dataEntryBytes, 19)) == BinaryProtocoll.CRC16(dataEntryBytes, 19))
                    {
                        fileContent.Data.Add(new HLNTLogFileContent.DataEntry() { TimeStamp = entryTime, Values = values.ToArray() });
                    }
                }

                return fileContent;
            }
        }

        /// <summary>
        /// Compares the unit text upper-cased and trimmed, so " rh" gives HUMI; null, empty or "-"
        /// give NONE, and any other text gives def.
        /// </summary>
        private static HygroLogMeasurement.Unit ConverUnit(string uStr, HygroLogMeasurement.Unit def)
        {
            if (string.IsNullOrEmpty(uStr)) return HygroLogMeasurement.Unit.NONE;
            uStr = uStr.ToUpper().Trim();
            if (uStr.Equals("-")) return HygroLogMeasurement.Unit.NONE;
            switch (uStr)
            {
                case "AW": return HygroLogMeasurement.Unit.HUMI_AW;
                case "RH": return HygroLogMeasurement.Unit.HUMI;
                case "°C": return HygroLogMeasurement.Unit.C;
                case "°F": return HygroLogMeasurement.Unit.F;
                default: return def;
            }
        }

        public class HLNTLogFileContent
        {
            public string HeaderString { get; set; }

            public List<UnitInfo> Units { get; private set; }

            public List<DataEntry> Data { get; private set; }

            public HLNTLogFileContent()
            {
                this.Units = new List<UnitInfo>();
                this.Data = new List<DataEntry>();
            }

            public class DataEntry
            {
                public DateTime TimeStamp { get; set; }
                public float[] Values { get; set; }
            }

            public class UnitInfo
            {
                public string Name { get; set; }
                public HygroLogMeasurement.Unit Unit { get; set; }
            }
        }
    }
}
