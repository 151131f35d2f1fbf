/*
 * Holds a block of LENGTH bytes read from device address 274, split into two tables of 101 signed
 * 16-bit values in hundredths of a percent: the default curve in bytes 0..201 and the user
 * adjustment curve in bytes 202..403. ReadCommand and SetData load the block, and the table
 * properties decode it on every get and encode it on every set. CalcA1 interpolates the default
 * curve and CalcA2 the adjustment curve. AdjustToDefault combines both into a new default table
 * and clears the adjustment table. Commands and Data return parallel arrays that send the block in
 * 26-byte EWR lines, followed by a TST line.
 */
using System;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    /// <summary>
    /// HygroClip Humidity Characteristic
    /// </summary>
    [System.Xml.Serialization.XmlRootAttribute("HumiCharacteristic")]
    public class HygroClipHumiCharacteristic : IReadObject, IWriteObject
    {
        /// <summary>
        /// Data start address
        /// </summary>
        private static readonly int START = 274;
        /// <summary>
        /// Data length
        /// </summary>
        private static readonly int LENGTH = 404;
        /// <summary>
        /// max lengths of string array element
        /// </summary>
        private static readonly int LINELENGTH = 26;

        /// <summary>
        /// raw data
        /// </summary>
        private byte[] _Data;

        /// <summary>
        /// HygroClipHumiCharacteristic constructor
        /// </summary>
        public HygroClipHumiCharacteristic()
        {
            // 404 bytes is exactly two tables of 101 values at 2 bytes each.
            _Data = new byte[LENGTH];
        }

        /// <summary>
        /// Default characteristic values contain 101 reference points.They are evenly spaced within the moisture range from 0% to 100%RH.
        /// </summary>
        public short[] DefaultValues
        {
            get
            {
                // Each get decodes a new array from _Data, so editing the returned array changes
                // nothing until it is assigned back through the setter.
                short[] result = new short[101];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToInt16(_Data, i * 2);
                }
                return result;
            }
            set
            {
                // An input shorter than 101 values is padded with zeros; values past index 100 are
                // ignored.
                for (int i = 0; i < 101; i++)
                {
                    short value2Write = 0;
                    if (value.Length > i)
                    {
                        value2Write = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(value2Write), 0, _Data, i * 2, 2);
                }
            }
        }

        /// <summary>
        /// The characteristic curve can be set by the user for adjustment. A total of 101 values are accepted in the range from 0%RH to 100%RH, which will be evenly distributed.
        /// </summary>
        public short[] AdjustValues
        {
            get
            {
                short[] result = new short[101];
                for (int i = 0; i < result.Length; i++)
                {
                    // Offset 202 is just past the 101 two-byte default values.
                    result[i] = BitConverter.ToInt16(_Data, 202 + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 101; i++)
                {
                    short value2Write = 0;
                    if (value.Length > i)
                    {
                        value2Write = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(value2Write), 0, _Data, 202 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// function to calculate adjustment table
        /// </summary>
        /// <param name="H0">value</param>
        /// <returns>calculated value</returns>
        public float CalcA1(float H0)
        {
            float h1 = 0;
            float h2 = 0;
            float f_h1 = 0;
            float f_h2 = 0;

            int n_anz = 0;
            // Finds the first index n whose shifted position n - D[n]/100 reaches H0, then
            // interpolates the correction linearly between points n-1 and n. For example, with
            // D[4]=50 and D[5]=100, H0=3.8 stops at n=5 (4.0 >= 3.8), so h1=3.5, h2=4.0 and the
            // result is 0.5 + 1.0*0.3 = 0.8.
            for (n_anz = 0; n_anz < 101; n_anz++)
            {
                if (((n_anz - (DefaultValues[n_anz] / 100F)) >= H0) | (n_anz == 100))
                {
                    // the inital index has to be in the range of 1..100 to do following calc
                    if (n_anz == 0)
                    {
                        // Index 0 has no left neighbour, so an H0 below the first point is
                        // extrapolated from the 0..1 segment; at n=100 a larger H0 is extrapolated
                        // from the last segment.
                        n_anz = 1;
                    }
                    h1 = n_anz - 1 - (DefaultValues[n_anz - 1] / 100F);
                    h2 = n_anz - 0 - (DefaultValues[n_anz] / 100F);
                    f_h1 = DefaultValues[n_anz - 1] / 100F;
                    f_h2 = DefaultValues[n_anz] / 100F;
                    break;
                }
            }

            return (f_h2 - f_h1) / (h2 - h1) * (H0 - h1) + f_h1;
        }

        /// <summary>
        /// function to calculate Adjustment values
        /// </summary>
        /// <param name="H0">value</param>
        /// <returns>calculated value</returns>
        public float CalcA2(float H0)
        {
            short n_HT1 = 0;
            short n_HT0 = 0;
            float f_H0 = 0;

            // The segment index is clamped to 0..99 so that n_HT1+1 never passes 100; outside
            // 0..100 the edge segment is extrapolated. For example, H0=42.3 uses A[42] +
            // 0.3*(A[43]-A[42]), scaled by 1/100.
            if ((H0 > 0) & (H0 < 100))
            {
                n_HT1 = (short)Math.Floor(H0);
            }
            else
            {
                if (H0 >= 100)
                {
                    n_HT1 = 99;
                }

                if (H0 <= 0)
                {
                    n_HT1 = 0;
                }
            }

            n_HT0 = (short)(n_HT1 + 1);
            f_H0 = H0 - n_HT1;

            return (((AdjustValues[n_HT0] / 100F) - (AdjustValues[n_HT1] / 100F)) * f_H0) + (AdjustValues[n_HT1] / 100F);
        }

        /// <summary>
        /// calculate adjustment table
        /// </summary>
        /// <returns>success or fail</returns>
        public bool AdjustToDefault()
        {
            short[] nTempBuffer = new short[201];
            short[] nDefaultBuffer = new short[101];
            short[] nAdjustBuffer = new short[101];
            int i = 0;
            int n_anz = 0;
            int n_Part = 0;
            float f_Mean1 = 0;
            float f_Mean2 = 0;
            int n = 0;

            try
            {
                // The loop body runs at most once and does not use n_Part. When every adjustment
                // value is zero, nothing changes and the method still returns true.
                for (n_Part = 0; n_Part < 101; n_Part++)
                {
                    if (AdjustValues[n_Part] != 0)
                    {
                        // For each whole value from -50 to 150, stores the default correction plus
                        // the adjustment correction taken at the already corrected value, in
                        // hundredths, at index i+50.
                        for (i = -50; i <= 150; i++)
                        {
                            f_Mean1 = CalcA1(i);
                            f_Mean2 = f_Mean1 + CalcA2(i + f_Mean1);
                            nTempBuffer[i + 50] = Convert.ToInt16(f_Mean2 * 100);
                        }

                        n_anz = 0;
                        // Sweeps -50.00 to 150.00 in steps of 0.01 and interpolates nTempBuffer
                        // between neighbouring whole values to get the corrected reading. For
                        // example, i=-4973 gives n=0 and scale=0.27.
                        for (i = -5000; i <= 15000; i++)
                        {
                            n = (int)(Math.Floor(i / 100.0) + 50);
                            float scale = (Math.Abs((i + 5000) % 100) / 100F);
                            f_Mean2 = i / 100F + ((nTempBuffer[n] + (scale * (nTempBuffer[n + 1] - nTempBuffer[n]))) / 100F);
                            if (f_Mean2 >= n_anz)
                            {
                                // Stores the new default so that n_anz - D/100 equals the raw
                                // value i/100. For example, if target 10 is first reached at
                                // i=980, D[10]=20.
                                nDefaultBuffer[n_anz] = Convert.ToInt16((100 * n_anz) - i);
                                n_anz++;
                                if (n_anz > 100)
                                {
                                    break;
                                }
                            }
                        }

                        // The combined correction becomes the default table and the adjustment
                        // table is zeroed, so the adjustment is not applied twice afterwards.
                        DefaultValues = nDefaultBuffer;
                        AdjustValues = nAdjustBuffer;

                        break;
                    }
                }

                return true;
            }
            catch (Exception)
            {
                return false;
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
            // The reply is a list of decimal byte values separated by ';'. Values past the buffer
            // are dropped, a short reply leaves the remaining bytes unchanged, and a non-numeric
            // entry makes byte.Parse throw.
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
                // Ceiling(404/26) = 16 write lines plus one TST gives 17 commands. Each command is
                // sent with the Data entry at the same index.
                int numberOfLines = (int)Math.Ceiling(LENGTH / (double)LINELENGTH) + 1;
                string[] result = new string[numberOfLines];

                for (int i = 0; i < numberOfLines - 1; i++)
                {
                    result[i] = "EWR";
                }
                result[numberOfLines - 1] = "TST";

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
                ERDSerializer.PutData(this, _Data);

                int numberOfLines = (int)Math.Ceiling(LENGTH / (double)LINELENGTH) + 1;
                string[] result = new string[numberOfLines];
                for (int i = 0; i < result.Length - 1; i++)
                {
                    // Each line is "0;" plus a four-digit start address and up to 26 three-digit
                    // bytes. The last line starts at 274+390=664 and carries only the remaining 14
                    // bytes.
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
                // This argument goes with the TST command in the last slot of Commands.
                result[numberOfLines - 1] = "18;";

                return result;
            }
        }
    }

}
