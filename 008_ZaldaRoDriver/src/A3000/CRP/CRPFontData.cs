/*
 * Parses a hex text listing into address-tagged byte blocks and turns them into write lines for a
 * device. ParseTextFile builds the list of DataEntry records. ByteCount totals their sizes, and
 * the two IWriteObject properties split each block into packets of up to 32 bytes. Commands and
 * Data use the same packet count, so the nth "EWR" command pairs with the nth data line.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.CRP
{
    [XmlRoot("FontData")]
    public class CRPFontData: IWriteObject
    {
        /// <summary>
        /// One contiguous run of bytes, plus the device address its first byte is written to.
        /// </summary>
        private class DataEntry
        {
            public uint StartAddress { get; set; }
            public byte[] Data { get; set; }
        }

        /// <summary>
        /// Blocks in the order they appear in the parsed text; only ParseTextFile adds to this
        /// list.
        /// </summary>
        private List<DataEntry> _Data;

        public CRPFontData()
        {
            this._Data = new List<DataEntry>();
        }

        public int ByteCount
        {
            get
            {
                return _Data.Select(de => de.Data.Length).Sum();
            }
        }
        /// <summary>
        /// A line starting with 0y opens a new block at the 8 hex digits after the prefix, and each
        /// 0x line appends bytes to the open block. The previous block is stored when the next
        /// header arrives, and the last one is stored after the loop. Any exception returns null.
        /// That includes a 0x line before any header, because sData is still null there.
        /// </summary>
        public static CRPFontData ParseTextFile(string contet)
        {
            try
            {
                CRPFontData steckerl = new CRPFontData();

                int currStartAdr = -1;
                MemoryStream sData = null;


                // Splitting on both \n and \r with empty entries removed treats LF and CRLF
                // endings alike.
                foreach (string line in contet.Split(new string[] { "\n", "\r" }, StringSplitOptions.RemoveEmptyEntries))
                {
                    if (line.StartsWith("//")) continue;

                    if (line.StartsWith("0y") && line.Length >= 10)
                    {
                        if((currStartAdr != -1) && (sData != null))
                        {
                            DataEntry df = new DataEntry() { StartAddress = (uint)currStartAdr, Data = sData.ToArray() };
                            steckerl._Data.Add(df);
                        }

                        // For example, "0y00000100" gives address 256.
                        currStartAdr = Convert.ToInt32(line.Substring(2, 8), 16);
                        sData = new MemoryStream();
                    }
                    else if (line.StartsWith("0x"))
                    {
                        foreach (string tmpData in line.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries))
                        {
                            string trimTmp = tmpData.Trim();
                            if (trimTmp.StartsWith("0x"))
                            {
                                trimTmp = trimTmp.Substring(2);
                                // Each token is read as consecutive digit pairs, so "0xA1B2"
                                // yields two bytes; with an odd digit count the last digit is
                                // ignored.
                                for (int i = 0; i < (trimTmp.Length / 2); i++)
                                {
                                    byte bdata = Convert.ToByte(trimTmp.Substring(i * 2, 2), 16);
                                    sData.WriteByte(bdata);
                                }
                            }
                        }
                    }
                }

                // A header with no data lines after it still stores an empty block.
                if (currStartAdr != -1)
                {
                    DataEntry df = new DataEntry() { StartAddress = (uint)currStartAdr, Data = sData.ToArray() };
                    steckerl._Data.Add(df);
                }

                return steckerl;
            }
            catch (Exception)
            {
                return null;
            }
        }

      
        #region IWriteObject

        public string[] Commands
        {
            get
            {
                int allLen = 0;
                foreach (DataEntry de in _Data)
                {
                    // Ceiling division: 40 bytes give 2 packets and 0 bytes give 0.
                    int packCount = (int)Math.Ceiling((double)de.Data.Length / 32.0);
                    allLen += packCount;
                }

                return Enumerable.Range(0, allLen).Select(x => "EWR").ToArray();
            }
        }

        public string[] Data
        {
            get
            {
                int allLen = 0;
                foreach (DataEntry de in _Data)
                {
                    int packCount = (int)Math.Ceiling((double)de.Data.Length / 32.0);
                    allLen += packCount;
                }

                string[] rdata = new string[allLen];
                int rIndex = 0;
                foreach (DataEntry entry in _Data)
                {
                    int packCount = (int)Math.Ceiling((double)entry.Data.Length / 32.0);
                    for (int i = 0; i < packCount; i++)
                    {
                        // Each packet's address advances by 32. A 40-byte block at 256 yields
                        // "0;00256;" followed by 32 three-digit byte values, then "0;00288;"
                        // followed by the remaining 8.
                        string lData = String.Format("0;{0:00000};", entry.StartAddress + (i * 32));
                        for (int j = 0; j < 32; j++)
                        {
                            int iIndex = (i * 32) + j;
                            if (iIndex >= entry.Data.Length) break;
                            lData = String.Format("{0}{1:000};", lData, entry.Data[iIndex]);
                        }

                        rdata[rIndex] = lData;
                        rIndex++;
                    }

                }

                return rdata;
            }
        }
        #endregion
    }
}
