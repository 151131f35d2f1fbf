/*
 * Holds one file's name, size, creation and write times as decoded by the directory listing, and
 * derives a probe index from the fifth character of the name.
 */
using System;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public class HLNTDirectoryEntry
    {
        public string FileName { get; set; }
        public int ProbeNr
        {
            get
            {
                if (string.IsNullOrEmpty(FileName))
                {
                    return -1;
                }
                if (FileName.Length < 5)
                {
                    return -1;
                }
                int res = 0;
                // Only one digit is read. "ABCD3XYZ.LOG" gives 3; a non-digit or a name shorter
                // than 5 characters gives -1.
                if (int.TryParse(FileName[4].ToString(), out res))
                {
                    return res;
                }
                else
                {
                    return -1;
                }
            }
        }
        public int Length { get; set; }

        public DateTime CreationTime { get; set; }

        public DateTime WriteTime { get; set; }
    }
}
