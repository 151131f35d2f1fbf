/*
 * Holds the 80-byte DAC output calibration block at 0x02E0 as four 20-byte PortAdjustData records,
 * one per output, and computes new calibration points from two measurements. DACNumber and
 * Endstufe select which record, and which of its four low/high pairs, the Get, Set and calc
 * methods touch. SetData parses the hex reply and hands each slice to its output. Data collects
 * the slices back and renders hex lines for HWR commands.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("HF8PortAdjust")]
    public class HP23PortAdjust : IReadObject, IWriteObject
    {
        private static readonly int START = 0x02e0;
        /// <summary>
        /// Four records of PortAdjustData.LENGTH (20) bytes. The offsets 0, 20, 40 and 60 used in
        /// SetData and Data follow from this.
        /// </summary>
        private static readonly int LENGTH = 4 * 20;
        private static readonly int LINELENGTH = 52; // 0x34;

        private byte[] _Data;

        #region CTOR

        public HP23PortAdjust()
		{
			_Data = new byte[LENGTH];

            Output1 = new PortAdjustData();
            Output2 = new PortAdjustData();
            Output3 = new PortAdjustData();
            Output4 = new PortAdjustData();
		}
		
		#endregion

        #region Properties

        public PortAdjustData Output1 { get; set; }
        public PortAdjustData Output2 { get; set; }
        public PortAdjustData Output3 { get; set; }
        public PortAdjustData Output4 { get; set; }

        #endregion

        #region Side Data

        /// <summary>
        /// Values 0–3 pick Output1–Output4. Any other value leaves no record selected in the
        /// methods below.
        /// </summary>
        public int DACNumber { get; set; }
        public HP23Properties.eEndstufe Endstufe { get; set; }
        public float MesswertUnten { get; set; }
        public float MesswertOben { get; set; }

        #endregion

        #region Methods
        #region ReadWrite

        /// <summary>
        /// Returns the low point of the selected record for the current Endstufe, or 0 when
        /// Endstufe is none of the four handled ranges. If DACNumber is outside 0–3 and Endstufe is
        /// handled, p is null and a NullReferenceException follows.
        /// </summary>
        public int GetLowValue()
        {
            PortAdjustData p = null;
            if (DACNumber == 0)
            {
                p = Output1;
            }
            else if (DACNumber == 1)
            {
                p = Output2;
            }
            else if (DACNumber == 2)
            {
                p = Output3;
            }
            else if (DACNumber == 3)
            {
                p = Output4;
            }

            if (Endstufe == HP23Properties.eEndstufe.Endstufe0_1V)
            {
                return p.U0_1V_Low;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_5V)
            {
                return p.U0_5V_Low;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_10V)
            {
                return p.U0_10V_Low;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_20mA)
            {
                return p.U0_20mA_Low;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Uses the same selection as GetLowValue but returns the high point.
        /// </summary>
        public int GetHighValue()
        {
            PortAdjustData p = null;
            if (DACNumber == 0)
            {
                p = Output1;
            }
            else if (DACNumber == 1)
            {
                p = Output2;
            }
            else if (DACNumber == 2)
            {
                p = Output3;
            }
            else if (DACNumber == 3)
            {
                p = Output4;
            }

            if (Endstufe == HP23Properties.eEndstufe.Endstufe0_1V)
            {
                return p.U0_1V_High;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_5V)
            {
                return p.U0_5V_High;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_10V)
            {
                return p.U0_10V_High;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_20mA)
            {
                return p.U0_20mA_High;
            }
            else
            {
                return 0;
            }
        }

        /// <summary>
        /// Changes only the record's properties; they reach the device bytes when Data is read. An
        /// unhandled Endstufe changes nothing. A DACNumber outside 0–3 with a handled Endstufe
        /// throws NullReferenceException.
        /// </summary>
        public void SetLowValue(UInt16 lowValue)
        {
            PortAdjustData p = null;
            if (DACNumber == 0)
            {
                p = Output1;
            }
            else if (DACNumber == 1)
            {
                p = Output2;
            }
            else if (DACNumber == 2)
            {
                p = Output3;
            }
            else if (DACNumber == 3)
            {
                p = Output4;
            }

            if (Endstufe == HP23Properties.eEndstufe.Endstufe0_1V)
            {
                p.U0_1V_Low = lowValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_5V)
            {
                p.U0_5V_Low = lowValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_10V)
            {
                p.U0_10V_Low = lowValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_20mA)
            {
                p.U0_20mA_Low = lowValue;
            }
        }

        public void SetHighValue(UInt16 highValue)
        {
            PortAdjustData p = null;
            if (DACNumber == 0)
            {
                p = Output1;
            }
            else if (DACNumber == 1)
            {
                p = Output2;
            }
            else if (DACNumber == 2)
            {
                p = Output3;
            }
            else if (DACNumber == 3)
            {
                p = Output4;
            }

            if (Endstufe == HP23Properties.eEndstufe.Endstufe0_1V)
            {
                p.U0_1V_High = highValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_5V)
            {
                p.U0_5V_High = highValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_10V)
            {
                p.U0_10V_High = highValue;
            }
            else if (Endstufe == HP23Properties.eEndstufe.Endstufe0_20mA)
            {
                p.U0_20mA_High = highValue;
            }
        }

        /// <summary>
        /// Unlike the other setters, this dereferences p for every Endstufe, so a DACNumber outside
        /// 0–3 always throws NullReferenceException.
        /// </summary>
        public void SetLoadFactor(Int16 value)
        {
            PortAdjustData p = null;

            if (DACNumber == 0)
            {
                p = Output1;
             }
            else if (DACNumber == 1)
            {
                p = Output2;
             }
            else if (DACNumber == 2)
            {
                p = Output3;
            }
            else if (DACNumber == 3)
            {
                p = Output4;
            }
            
            p.LoadFactor = value;
        }

        /// <summary>
        /// Performs a two-point linear fit. fakt is DAC counts per measured unit between the stored
        /// points, and each point is moved so the output reaches 0 and the range's entry in fakt2.
        /// Example: low 1000, high 9000, measured 100 and 900, entry 1000. Then fakt = 8000 / 800 =
        /// 10, the high point becomes 9000 + 10 * 100 = 10000, and the low point becomes 1000 - 10
        /// * 100 = 0.
        /// </summary>
        public Boolean CalcDACAdjust()
        {
            float fakt = 0;
            float up = 0;
            float un = 0;

            float[] fakt2 = { 1000, 5000, 10000, 20000 };
            float[] fakt3 = { 0, 0, 0, 0 };

            try
            {
                un = GetLowValue();
                up = GetHighValue();
                fakt = (up - un) / (MesswertOben - MesswertUnten);
                // fakt2 is indexed by the numeric value of Endstufe. A value of 4 or more throws
                // IndexOutOfRangeException, which the catch turns into false.
                up += fakt * (fakt2[(int)Endstufe] - MesswertOben);
                un -= fakt * (MesswertUnten - fakt3[(int)Endstufe]);

                // Results over 65535 or below 0 are rejected before anything is stored. Equal
                // measurements give an infinite or NaN factor, which ends either in this check or
                // in a conversion exception; both return false.
                if (up > UInt16.MaxValue) { return false; }
                if (un < 0) { return false; }

                // Convert.ToUInt16 rounds to the nearest integer. The low point is stored first,
                // so if the high conversion throws (for example when up is below -0.5), the new
                // low value stays in place while false is returned.
                SetLowValue(Convert.ToUInt16(un));
                SetHighValue(Convert.ToUInt16(up));

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion

        #endregion

        #region IReadObject Member

        public String ReadCommand
        {
            get { return String.Format("HRD {0:X4}{1:X4}", START, LENGTH); }
        }

        public void SetData(String data)
        {
            // Fill all data
            for (int i = 0; i < LENGTH; i++)
            {
                // Reads two hex characters per byte. A short reply stops early and keeps the
                // remaining bytes from before.
                if (data.Length < (i * 2) + 2) { break; }

                String value = data.Substring(i * 2, 2);
                _Data[i] = Convert.ToByte(value, 16);
            }

            // Nun verteilen wir das auf unsere Werte
            ERDSerializer.TakeData(this, _Data);
            // Each output takes its own 20-byte slice at offset 0, 20, 40 or 60 and decodes it
            // into its properties.
            Output1.SetData(_Data, 0);
            Output2.SetData(_Data, 20);
            Output3.SetData(_Data, 40);
            Output4.SetData(_Data, 60);
        }

        #endregion

        #region IWriteObject Member

        public String[] Commands
        {
            get
            {
                // 80 / 52 rounds up to 2, so there is one HWR per Data line.
                int count = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                String[] commands = new String[count];
                for (int i = 0; i < count; i++)
                {
                    commands[i] = "HWR";
                }

                return commands;
            }
        }

        public String[] Data
        {
            get
            {
                ERDSerializer.PutData(this, _Data);
                // The outputs are copied in after PutData, so their records are what fills bytes 0
                // to 79 of the lines.
                Output1.GetData(_Data, 0);
                Output2.GetData(_Data, 20);
                Output3.GetData(_Data, 40);
                Output4.GetData(_Data, 60);

                String[] values = new String[(int)Math.Ceiling((double)LENGTH / LINELENGTH)];
                for (int lines = 0; lines < values.Length; lines++)
                {
                    // Produces two lines: 02E0 with 52 bytes and 0314 with the remaining 28.
                    String curLine = String.Format("{0:X4}", START + (lines * LINELENGTH));

                    for (int byteIndex = 0; byteIndex < LINELENGTH; byteIndex++)
                    {
                        int curIndex = (lines * LINELENGTH) + byteIndex;
                        if (curIndex >= _Data.Length) { break; }

                        curLine = String.Format("{0}{1:X2}", curLine, _Data[curIndex]);
                    }

                    values[lines] = curLine;
                }
                return values;
            }
        }

        #endregion
    }

    /// <summary>
    /// One output's 20-byte calibration record. It holds four low/high UInt16 pairs at offsets
    /// 0–14, then LoadFactor at 16 and LoadADCMax at 18 as Int16.
    /// </summary>
    public class PortAdjustData
    {
        private static readonly int LENGTH = 20;

        private byte[] _Data;

        #region CTOR

        internal PortAdjustData()
        {
            _Data = new byte[LENGTH];
        }
        
        #endregion

        #region Properties

        [ERDUShort(0)]
        public UInt16 U0_1V_Low { get; set; }

        [ERDUShort(2)]
        public UInt16 U0_1V_High { get; set; }

        [ERDUShort(4)]
        public UInt16 U0_5V_Low { get; set; }

        [ERDUShort(6)]
        public UInt16 U0_5V_High { get; set; }

        [ERDUShort(8)]
        public UInt16 U0_10V_Low { get; set; }

        [ERDUShort(10)]
        public UInt16 U0_10V_High { get; set; }

        [ERDUShort(12)]
        public UInt16 U0_20mA_Low { get; set; }

        [ERDUShort(14)]
        public UInt16 U0_20mA_High { get; set; }

        [ERDShort(16)]
        public Int16 LoadFactor { get; set; }

        [ERDShort(18)]
        public Int16 LoadADCMax { get; set; }

        #endregion

        #region Methods

        internal void SetData(byte[] data, Int32 offset)
        {
            // Needs offset + 20 to lie within data; otherwise Array.Copy throws ArgumentException.
            Array.Copy(data, offset, _Data, 0, LENGTH);
            ERDSerializer.TakeData(this, _Data);
        }

        internal void GetData(byte[] data, Int32 offset)
        {
            // Serializes the properties into the private buffer first, so the copy carries any
            // changes made through the Set methods.
            ERDSerializer.PutData(this, _Data);
            Array.Copy(_Data, 0, data, offset, LENGTH);
        }
        #endregion
    }

}
