/*
 * Maps a 256-byte device block at 0x0200 onto date and ID properties through ERD attributes.
 * SetData parses a semicolon-separated decimal reply into a private buffer, then lets
 * ERDSerializer.TakeData fill the properties from it. Reading Data first runs
 * ERDSerializer.PutData to write the properties back into the same buffer, then formats the buffer
 * as eight lines of 32 bytes. Bytes that no property covers go back to the device as last read, or
 * as zero if nothing was read.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.PF5
{
    [XmlRootAttribute( "DeviceFDAInfo")]
    public class PF5FDA : IReadObject, IWriteObject
    {
        /// <summary>
        /// ReadCommand therefore yields "ERD 0;00512;256;", and Commands and Data each have 256 /
        /// 32 = 8 entries.
        /// </summary>
        private static readonly int START = 0x0200;
        private static readonly int LENGTH = 0x100;
        private static readonly int LINELENGTH = 32;

        private byte[] _Data;

        public PF5FDA()
        {
            _Data = new byte[LENGTH];
        }

        #region protocol attributes
        /// <summary>
        /// Each date is stored as five-second steps from the ERDDateTimeUInt32_2000 base time, as
        /// decoded by ERDSerializer.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UpdateDate)]
        public DateTime UpdateDate { get; set; }
        [ERDInt((int)eAdr.FDA_UpdateId)]
        public int UpdateID { get; set; }


        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPressDate)]
        public DateTime OriginalPressureAdjustDate { get; set; }
        [ERDInt((int)eAdr.FDA_OriginalPressId)]
        public int OriginalPressureAdjustID { get; set; }


        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UserPressDate)]
        public DateTime PressureAdjustDate { get; set; }
        [ERDInt((int)eAdr.FDA_UserPressId)]
        public int PressureAdjustID { get; set; }


        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPT100Date)]
        public DateTime OriginalPT100AdjustDate { get; set; }
        [ERDInt((int)eAdr.FDA_OriginalPT100Id)]
        public int OriginalPT100AdjustID { get; set; }


        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UserPT100Date)]
        public DateTime PT100AdjustDate { get; set; }
        [ERDInt((int)eAdr.FDA_UserPT100Id)]
        public int PT100AdjustID { get; set; }

        #endregion attributes

        #region contents enum
        /// <summary>
        /// Offsets are relative to the start of the buffer, not device addresses. Each date is
        /// followed four bytes later by its ID, and both take four-byte values in the serializer.
        /// </summary>
        private enum eAdr : int
        {
            FDA_UpdateDate = 0x00,
            FDA_UpdateId = 0x04,

            FDA_OriginalPressDate = 0x08,
            FDA_OriginalPressId = 0x0C,

            FDA_UserPressDate = 0x10,
            FDA_UserPressId = 0x14,

            FDA_OriginalPT100Date = 0x18,
            FDA_OriginalPT100Id = 0x1c,

            FDA_UserPT100Date = 0x20,
            FDA_UserPT100Id = 0x24,




        }
        #endregion contents enum

        #region interface members
        public string ReadCommand { get { return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); } }
        /// <summary>
        /// Replies with fewer than 256 values leave the rest of the buffer unchanged from before,
        /// and TakeData still decodes every field from it.
        /// </summary>
        public void SetData(string data)
        {
            string[] sa = data.Split(new char[]{';'}, StringSplitOptions.RemoveEmptyEntries);
            for(int i = 0; i < sa.Length; i++)
            {
                if (_Data.Length <= i) break;
                _Data[i] = Byte.Parse(sa[i]);
            }

            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                
                int n = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                var ss = new string[n];
                for (int i = 0; i < n; i++)
                {
                    ss[i] = "EWR";
                }
                return ss;
            }
        }

        public string[] Data
        { 
            get
            {
                // This must run before the lines are built, or property changes made since the
                // last SetData would not be sent.
                ERDSerializer.PutData(this, _Data);

                int n = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                var sa = new string[n];

                for (int i = 0; i < n; i++)
                {
                    string s = string.Format("0;{0:00000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int k = i * LINELENGTH + j;
                        if (k >= _Data.Length) break;
                        s = string.Format("{0}{1:000};", s, _Data[k]);
                    }

                    sa[i] = s;
                }
                return sa;
            }
        }
        #endregion interface members

    }
}
