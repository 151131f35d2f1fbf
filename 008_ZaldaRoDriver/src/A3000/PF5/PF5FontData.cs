/*
 * Loads font data from a text file into blocks of bytes, each tagged with a device start address,
 * and emits them as 32-byte write lines. Blocks are added only by ParseTextFile. In that file, a
 * "0y" line with eight hex digits starts a new block at that address, and "0x" lines append bytes
 * to the current block. Commands and Data both count ceil(length / 32) lines per block, so each
 * "EWR" in Commands pairs with the Data line at the same index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.IO;

namespace ZaldaRo.Driver.A3000.PF5
{
    [XmlRoot("FontData")]
    public class PF5FontData : IWriteObject
    {
        private List<DataEntry> _Data;

        public PF5FontData()
        {
            _Data = new List<DataEntry>();
        }

        /// <summary>
        /// Total number of data bytes over all blocks, not counting addresses.
        /// </summary>
        public int ByteCount
        {
            get
            {
                return _Data.Select(de => de.Data.Length).Sum();
            }
        }

        #region data entry

        private class DataEntry
        {
            public UInt32 StartAddress { get; set; }
            public byte[] Data { get; set; }
        }
        #endregion 


        /// <summary>
        /// Returns null when any step throws, for example on bad hex or on data lines that come
        /// before any "0y" line, because no stream exists yet. Lines are split on both "\n" and
        /// "\r", and empty lines are dropped.
        /// </summary>
        public static PF5FontData ParseTextFile(string contet)
        {
            try
            {
                var pf5fd = new PF5FontData();
                int currPos = -1;
                MemoryStream ms = null;
                string[] lines = contet.Split(new string[] { "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string line in lines)
                {
                    if (line.StartsWith("//")) continue;
                    if (line.StartsWith("0y") && 10 <= line.Length)
                    {
                        // Starting a new block saves the bytes collected for the previous one.
                        if (currPos != -1 && ms != null)
                        {
                            var de = new DataEntry { StartAddress = (uint)currPos, Data = ms.ToArray() };
                            pf5fd._Data.Add(de);
                        }
                        // The eight characters after "0y" are read as a hexadecimal address; any
                        // further text on the line is ignored.
                        currPos = Convert.ToInt32(line.Substring(2, 8), 16);
                        ms = new MemoryStream();
                    }
                    else if (line.StartsWith("0x"))
                    {
                        string[] bytes = line.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
                        foreach (string _b in bytes)
                        {
                            string b = _b.Trim();
                            if (b.StartsWith("0x"))
                            {
                                b = b.Substring(2);
                                // Each token after its "0x" is read as pairs of hex digits; for
                                // example, "0x1A2B" yields 0x1A then 0x2B, and an odd last digit
                                // is dropped.
                                for (int i = 0; i < b.Length / 2; i++)
                                {
                                    byte bv = Convert.ToByte(b.Substring(i * 2, 2), 16);
                                    ms.WriteByte(bv);
                                }
                            }
                        }
                    }
                }

                // The last block has no following "0y" line, so it is saved here.
                if (currPos != -1)
                {
                    var de = new DataEntry { StartAddress = (uint)currPos, Data = ms.ToArray() };
                    pf5fd._Data.Add(de);
                }



                return pf5fd;
            }
            catch (Exception)
            {
                return null;
            }

        }

        #region contract
        public string[] Commands
        {
            get
            {
                int rl = 0;
                foreach (DataEntry _d in _Data)
                {
                    int _rl = (int)Math.Ceiling(_d.Data.Length / 32.0);
                    rl += _rl;
                }
                return Enumerable.Range(0, rl).Select(x => "EWR").ToArray();
            }
        }

        public string[] Data
        {
            get
            {
                int rl = 0;
                foreach (DataEntry _d in _Data)
                {
                    // A block of 70 bytes needs ceil(70 / 32) = 3 lines holding 32, 32 and 6
                    // bytes.
                    int _rl = (int)Math.Ceiling(_d.Data.Length / 32.0);
                    rl += _rl;
                }
                string[] ss = new string[rl];
                int n = 0;
                foreach (DataEntry d in _Data)
                {
                    int _rl = (int)Math.Ceiling(d.Data.Length / 32.0);
                    for (int i = 0; i < _rl; i++)
                    {
                        // Addresses restart at each block's StartAddress and step by 32; the
                        // five-digit format is a minimum width, so larger addresses print more
                        // digits.
                        string s = string.Format("0;{0:00000};", d.StartAddress + i * 32);
                        for (int j = 0; j < 32; j++)
                        {
                            int k = i * 32 + j;
                            if (k >= d.Data.Length) break;
                            s = string.Format("{0}{1:000};", s, d.Data[k]);
                        }

                        ss[n] = s;
                        n++;
                    }
                }
                return ss;
            }
        }
        #endregion contract
    }
}
