using System;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HygroClip{/// <summary>
    /// HygroClip Adjustment Object
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("DeviceFDAInfo")]
    public class HygroClipFDA : IReadObject, IWriteObject
    {
        /// <summary>
        /// FDA read start address
        /// </summary>
        private static readonly int START = 1698;
        /// <summary>
        /// FDA read length
        /// </summary>
        private static readonly int LENGTH = 123;
        /// <summary>
        /// max lengths of string array element
        /// </summary>
        private static readonly int LINELENGTH = 26;

        /// <summary>
        /// raw data
        /// </summary>
        private byte[] _Data;

        /// <summary>
        /// HygroClipFDA constructor
        /// </summary>
        public HygroClipFDA()
        {
            _Data = new byte[123];
        }

        /// <summary>
        /// Date of the last humidity sensor adjustment.
        /// You can verify the adjustment at a later date.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(0)]
        public System.DateTime OriginalHumiDate
        {
            get;
            set;
        }

        /// <summary>
        /// No of the adjustment point of the last adjustment of the humidity sensor.
        /// </summary>
        [ERDInt(4)]
        public int OriginalHumiID
        {
            get;
            set;
        }

        /// <summary>
        /// number of adjustment points of the last adjustment of the humidity sensor.
        /// </summary>
        [ERDByte(8)]
        public byte OriginalHumiCount
        {
            get;
            set;
        }

        /// <summary>
        /// number of correction points of the humidity sensor during the last temperature correction.
        /// </summary>
        [ERDByte(9)]
        public byte OriginalTempKompCount
        {
            get;
            set;
        }

        /// <summary>
        /// Correction points of the relative humidity reading obtained during the last humidity adjustment.
        /// </summary>
        public float[] OriginalHumiPoints
        {
            get
            {
                float[] result = new float[10];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 10 + i * 2);
                    result[i] = value / 100F;
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 10; i++)
                {
                    int int16Value = 0;
                    if (value.Length > i)
                    {
                        int16Value = Convert.ToInt16(value[i] * 100);
                    }
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 10 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Correction points of the temperature sensor during temperature correction.
        /// </summary>
        public float[] OriginalTempKompPoints
        {
            get
            {
                float[] result = new float[5];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 30 + i * 2);
                    result[i] = value / 100F;
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 5; i++)
                {
                    int int16Value = 0;
                    if (value.Length > i)
                    {
                        int16Value = Convert.ToInt16(value[i] * 100);
                    }
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 30 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Date of last temperature adjustment.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(40)]
        public System.DateTime OriginalTempDate
        {
            get;
            set;
        }

        /// <summary>
        /// No of last adjustment point of temperature adjustment.
        /// </summary>
        [ERDInt(44)]
        public int OriginalTempID
        {
            get;
            set;
        }

        /// <summary>
        /// Number of adjustment points of the last adjustment of the temperature sensor.
        /// </summary>
        [ERDByte(48)]
        public byte OriginalTempCount
        {
            get;
            set;
        }

        /// <summary>
        /// Adjustment points of the temperature reading obtained during the last temperature adjustment.
        /// </summary>
        public float[] OriginalTempPoints
        {
            get
            {
                float[] result = new float[2];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 49 + i * 2);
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
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 49 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Date of the last humidity correction.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(53)]
        public System.DateTime HumiAdjustDate
        {
            get;
            set;
        }

        /// <summary>
        /// No of adjustment point of the last humidity correction
        /// </summary>
        [ERDInt(57)]
        public int HumiAdjustID
        {
            get;
            set;
        }

        /// <summary>
        /// Number of points of the humidity correction.
        /// </summary>
        [ERDByte(61)]
        public byte HumiAdjustCount
        {
            get;
            set;
        }

        /// <summary>
        /// Adjustment points of the relative humidity values obtained during the last humidity adjustment.
        /// </summary>
        public float[] HumiAdjustPoints
        {
            get
            {
                float[] result = new float[10];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 62 + i * 2);
                    result[i] = value / 100F;
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 10; i++)
                {
                    int int16Value = 0;
                    if (value.Length > i)
                    {
                        int16Value = Convert.ToInt16(value[i] * 100);
                    }
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 62 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Date of last temperature adjustment.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(82)]
        public System.DateTime TempAdjustDate
        {
            get;
            set;
        }

        /// <summary>
        /// No of adjustment point of the last temperature adjustment.
        /// </summary>
        [ERDInt(86)]
        public int TempAdjustID
        {
            get;
            set;
        }

        /// <summary>
        /// Number of points of the temperature adjustment.
        /// </summary>
        [ERDByte(90)]
        public byte TempAdjustCount
        {
            get;
            set;
        }

        /// <summary>
        /// Adjustment points of the temperature values obtained during the last temperature adjustment.
        /// </summary>
        public float[] TempAdjustPoints
        {
            get
            {
                float[] result = new float[2];
                for (int i = 0; i < result.Length; i++)
                {
                    short value = BitConverter.ToInt16(_Data, 91 + i * 2);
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
                    Array.Copy(BitConverter.GetBytes(int16Value), 0, _Data, 91 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Update date will be updated after every change.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(95)]
        public System.DateTime UpdateDate
        {
            get;
            set;
        }

        /// <summary>
        /// ID will be incremented by one after every change.
        /// </summary>
        [ERDInt(99)]
        public int UpdateID
        {
            get;
            set;
        }

        /// <summary>
        /// Date of the last modification to interchangeable measuring ranges, adjustment and conversion tables.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(103)]
        public System.DateTime PropertyDate
        {
            get;
            set;
        }

        /// <summary>
        /// Counter: measuring ranges and adjustment and conversion tables changed counter.
        /// </summary>
        [ERDInt(107)]
        public int PropertyID
        {
            get;
            set;
        }

        /// <summary>
        /// Date of last measurement data recording.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(111)]
        public System.DateTime RecordingDate
        {
            get;
            set;
        }

        /// <summary>
        /// Counter of the measurement data boards.
        /// </summary>
        [ERDInt(115)]
        public int RecordingID
        {
            get;
            set;
        }

        /// <summary>
        /// Date of the last measured value query in the outer buffer.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(119)]
        public System.DateTime AquireDate
        {
            get;
            set;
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
    }}
