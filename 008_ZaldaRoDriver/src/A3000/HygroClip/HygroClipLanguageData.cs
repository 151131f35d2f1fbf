using System;
using System.Collections.Generic;
using System.Text;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    /// <summary>
    /// HygroClip LanguageDate Object
    /// Device dependet
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("LanguageData")]
    public class HygroClipLanguageData : IWriteObject
    {
        /// <summary>
        /// Version information of the XML file
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// Device Type
        /// </summary>
        public string Device { get; set; }

        /// <summary>
        /// language of the device software
        /// </summary>
        public string Language { get; set; }

        /// <summary>
        /// text data with up to 21 char lenght
        /// </summary>
        public string[] Text_21Chars { get; set; }

        /// <summary>
        /// text data with up to 10 char lenght
        /// </summary>
        public string[] Text_10Char { get; set; }

        /// <summary>
        /// send commands to device
        /// </summary>
        public string[] Commands
        {
            get
            {
                // language count and langauge text(one line)
                int numberOfLines = 1;
                numberOfLines += Text_21Chars.Length;
                numberOfLines += Text_10Char.Length;

                // create return array
                string[] result = new string[numberOfLines];
                for (int i = 0; i < numberOfLines; i++)
                {
                    result[i] = "EWR";
                }

                return result;
            }
        }

        /// <summary>
        /// get data stream for send to device
        /// </summary>
        public string[] Data
        {
            get
            {
                List<string> strings = new List<string>();
                Encoding windows1252 = Encoding.GetEncoding(1252);

                string st;
                string st2;
                string st3;

                // langauge text
                st2 = Language.PadRight(12, Convert.ToChar(0));
                st = string.Format("{0};{1:00000};", 1, 0);
                foreach (byte b in windows1252.GetBytes(st2))
                {
                    st = string.Format("{0}{1:000};", st, b);
                }
                strings.Add(st);

                int address = 12;

                // fill 21 char
                foreach (string item in Text_21Chars)
                {
                    st = string.Format("{0};{1:00000};", 1, address);
                    st3 = item.Trim().PadRight(21, Convert.ToChar(0));
                    foreach (byte b in windows1252.GetBytes(st3))
                    {
                        st = string.Format("{0}{1:000};", st, b);
                    }

                    strings.Add(st);

                    address += 21;
                }


                // fill 10 char
                address = 264;
                foreach (string item in Text_10Char)
                {
                    st = string.Format("{0};{1:00000};", 1, address);
                    st3 = item.Trim().PadRight(10, Convert.ToChar(0));
                    foreach (byte b in windows1252.GetBytes(st3))
                    {
                        st = string.Format("{0}{1:000};", st, b);
                    }

                    strings.Add(st);

                    address += 10;
                }

                return strings.ToArray();
            }
        }

    }

}
