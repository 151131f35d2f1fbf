using System;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip{/// <summary>
    /// HygroClip FDA UserOnly Temperature
    /// </summary>
    public class HygroClipFDA_UserOnly_Temp : IReadObject, IWriteObject
    {
        /// <summary>
        /// FDA read start address
        /// </summary>
        private static readonly int START = 1780;
        /// <summary>
        /// FDA read length
        /// </summary>
        private static readonly int LENGTH = 29;
        /// <summary>
        /// max lengths of string array element
        /// </summary>
        private static readonly int LINELENGTH = 26;

        /// <summary>
        /// raw data
        /// </summary>
        private byte[] _Data;

        /// <summary>
        /// HygroClipFDA_UserOnly_Temp constructor
        /// </summary>
        public HygroClipFDA_UserOnly_Temp()
        {
            _Data = new byte[29];
        }

        /// <summary>
        /// Date of last temperature adjustment (user adjustment).
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(0)]
        public System.DateTime TempAdjustDate
        {
            get;
            set;
        }

        /// <summary>
        /// No of adjustment point of the last temperature adjustment (user adjustment).
        /// </summary>
        [ERDInt(4)]
        public int TempAdjustID
        {
            get;
            set;
        }

        /// <summary>
        /// Number of adjustment points for the last adjustment (user adjustment).
        /// </summary>
        [ERDByte(8)]
        public byte TempAdjustCount
        {
            get;
            set;
        }

        /// <summary>
        /// Adjustment points of the temperature determined during the last adjustment (user adjustment).
        /// </summary>
        public float[] TempAdjustPoints
        {
            get
            {
                float[] result = new float[2];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 9 + i * 2);
                    result[i] = value / 100F;
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 2; i++)
                {
                    int int16Value = 0;
                    if (value.Length > i)
                    {
                        int16Value = Convert.ToInt16(value[i] * 100);
                    }
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 9 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// send command to get data from device
        /// </summary>
        public string ReadCommand
        {
            get
            {
                return string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);
            }
        }

        /// <summary>
        /// store answer from send command from device
        /// </summary>
        /// <param name="data">answer</param>
        public void SetData(string data)
        {
            string[] split = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < split.Length; i++)
            {
                // more data as buffer assigned
                if (_Data.Length <= i)
                {
                    break;
                }

                _Data[i] = byte.Parse(split[i]);
            }

            // fill properties
            ERDSerializer.TakeData(this, _Data);
        }

        /// <summary>
        /// send commads to device
        /// </summary>
        public string[] Commands
        {
            get
            {
                int numberOfLines = (int)Math.Ceiling(LENGTH / (double)LINELENGTH);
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
                // fill buffer
                ERDSerializer.PutData(this, _Data);

                int numberOfLines = (int)Math.Ceiling(LENGTH / (double)LINELENGTH);
                string[] result = new string[numberOfLines];
                for (int i = 0; i < result.Length; i++)
                {
                    string st = string.Format("0;{0:0000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i * LINELENGTH + j;
                        if (index >= _Data.Length)
                        {
                            break;
                        }

                        st = string.Format("{0}{1:000};", st, _Data[index]);
                    }
                    result[i] = st;
                }

                return result;
            }
        }
    }

}
