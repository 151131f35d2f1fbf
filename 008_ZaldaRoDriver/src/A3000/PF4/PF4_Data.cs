/*
 * Maps fixed byte windows of a device's memory onto typed properties and back. PF4InternalData,
 * PF4MFG, PF4FDA and PF4DACAdjust each own a private byte buffer whose start address and size are
 * constants, while PF4LanguageData only builds write lines. A read goes from ReadCommand to the
 * device reply to SetData, which parses the reply into the buffer and hands it to
 * ERDSerializer.TakeData. A write goes through Data, which first calls ERDSerializer.PutData on
 * that same buffer, then splits it into address-prefixed lines that pair index by index with the
 * "EWR" entries from Commands. PF4DACAdjust adds a two-point correction of its stored endpoints.
 */
using System.Collections.Generic;
using System.Text;
using System.Xml.Serialization;
using wDevicePortable;
using ZaldaRo.Driver.Attributes;
using System;

namespace ZaldaRo.Driver.A3000.PF4
{
    /// <summary>
    /// Holds a 34-byte block starting at address 0x010E (decimal 270); the eAdr offsets are byte
    /// positions inside that block, not absolute addresses.
    /// </summary>
    [XmlRoot("InternalData")]
    public class PF4InternalData : IReadObject, IWriteObject
    {
        private static readonly int START = 0x010E;
        private static readonly int LENGTH = 0x22;
        /// <summary>
        /// Maximum number of data bytes per write line, so the 34 bytes here need two lines: 26,
        /// then 8.
        /// </summary>
        private static readonly int LINELENGTH = 26;
        /// <summary>
        /// Shared by SetData and Data. It is allocated once in the constructor and never cleared,
        /// so between a read and a later write it keeps the bytes last read.
        /// </summary>
        private byte[] _Data;
        /// <summary>
        /// Each float takes four bytes, hence the steps of 4; Address and WriteProtection are
        /// single bytes at 32 and 33, the last two bytes of the 34-byte buffer.
        /// </summary>
        private enum eAdr
        {
            PressureOffsetRag = 0,
            PressureGainRag = 4,
            TempOffsetRag = 8,
            TempGainRag = 12,
            PressureOffsetUser = 16,
            PressureGainUser = 20,
            TempOffsetUser = 24,
            TempGainUser = 28,
            Address = 32,
            WriteProtection = 33,
        }

        public PF4InternalData()
        {
            _Data = new byte[LENGTH];
        }

        [ERDFloat((int)eAdr.PressureOffsetRag)]
        public float PressureOffsetRag { get; set; }
        [ERDFloat((int)eAdr.PressureGainRag)]
        public float PressureGainRag { get; set; }
        [ERDFloat((int)eAdr.TempOffsetRag)]
        public float TempOffsetRag { get; set; }
        [ERDFloat((int)eAdr.TempGainRag)]
        public float TempGainRag { get; set; }
        [ERDFloat((int)eAdr.PressureOffsetUser)]
        public float PressureOffsetUser { get; set; }
        [ERDFloat((int)eAdr.PressureGainUser)]
        public float PressureGainUser { get; set; }
        [ERDFloat((int)eAdr.TempOffsetUser)]
        public float TempOffsetUser { get; set; }
        [ERDFloat((int)eAdr.TempGainUser)]
        public float TempGainUser { get; set; }
        [ERDByte((int)eAdr.Address)]
        public byte Address { get; set; }
        [ERDByte((int)eAdr.WriteProtection)]
        public byte WriteProtection { get; set; }

        /// <summary>
        /// Formats START and LENGTH in decimal, padded to three digits: "ERD 0;270;034;".
        /// </summary>
        public string ReadCommand
        {
            get
            {
                return string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);
            }
        }

        /// <summary>
        /// Expects the reply as semicolon-separated decimal byte values, for example "012;255;".
        /// Empty entries from doubled or trailing semicolons are dropped. A value outside 0–255 or
        /// not numeric makes byte.Parse throw, leaving the buffer partly updated and TakeData not
        /// called. A null string throws on Split.
        /// </summary>
        public void SetData(string data)
        {
            string[] tValues = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < tValues.Length; i++)
            {
                // Values beyond the buffer length are ignored; a short reply leaves the remaining
                // bytes as they were before.
                if (_Data.Length <= i)
                {
                    break;
                };
                _Data[i] = byte.Parse(tValues[i]);
            }
            // Runs only after the loop, so the properties come from this reply's bytes together
            // with any leftover bytes from earlier.
            ERDSerializer.TakeData(this, _Data);
        }

        /// <summary>
        /// Uses the same ceiling division as Data, so both arrays have equal length: ceil(34 / 26)
        /// = 2 entries.
        /// </summary>
        public string[] Commands
        {
            get
            {
                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] cmds = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                // Copies the current property values into the buffer before formatting, so edits
                // made through the properties reach the output; it has to come first.
                ERDSerializer.PutData(this, _Data);

                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] data = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    string tLine = string.Format("0;{0:0000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i * LINELENGTH + j;
                        if (index >= _Data.Length)
                        { break; }
                        tLine = string.Format("{0}{1:000};", tLine, _Data[index]);
                    }
                    data[i] = tLine;
                }
                return data;
            }
        }
    }

    /// <summary>
    /// Same read/write scheme over a 36-byte block at address 0: ReadCommand yields "ERD
    /// 0;000;036;".
    /// </summary>
    [XmlRoot("DeviceMFG")]
    public class PF4MFG : IReadObject, IWriteObject
    {
        private static readonly int START = 0x0000;
        private static readonly int LENGTH = 0x24;
        private static readonly int LINELENGTH = 26;
        private byte[] _Data;
        /// <summary>
        /// MFG_Bits2 at offset 1 has no property, so its byte only travels through the buffer from
        /// a read to a write.
        /// </summary>
        private enum eAdr
        {
            MFG_Bits1 = 0,
            MFG_Bits2 = 1,
            MFG_ID = 2,
            MFG_Device = 3,
            MFG_Name = 4,
            MFG_PressSensorTyp = 16,
            MFG_HWVersion = 17,
            MFG_ProdDate = 18,
            MFG_ProdID = 22,
            MFG_SerialNr = 23,
            MFG_ADCRefVoltage = 34,
        }

        public PF4MFG()
        {
            _Data = new byte[LENGTH];
        }

        /// <summary>
        /// These flags share the byte at offset 0; the second attribute argument is the bit
        /// position. No property is declared for bit 6.
        /// </summary>
        [ERDBit((int)eAdr.MFG_Bits1,0)]
        public bool DAC1Enable { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 1)]
        public bool DAC2Enable { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 2)]
        public bool BackLight { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 3)]
        public bool Pt100Enable { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 4)]
        public bool HC2Enable { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 5)]
        public bool PCBTempMonitoringEnable { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 7)]
        public bool ADCCurrentEnable { get; set; }

        [ERDUShort((int)eAdr.MFG_ADCRefVoltage)]
        public ushort ADCRefVoltage { get; set; }

        [ERDChar((int)eAdr.MFG_ID)]
        public char IDChar { get; set; }
        [ERDByte((int)eAdr.MFG_Device)]
        public byte DeviceType { get; set; }
        /// <summary>
        /// The name occupies offsets 4 to 15, ending where PressSensorTyp begins at 16.
        /// </summary>
        [ERDString((int)eAdr.MFG_Name,12)]
        public string DeviceName { get; set; }



        [ERDByte((int)eAdr.MFG_PressSensorTyp)]
        public byte PressSensorTyp { get; set; }

        [ERDByte((int)eAdr.MFG_HWVersion)]
        public byte HWVersion { get; set; }

        /// <summary>
        /// Takes offsets 18 to 21, ending right before ProdID at 22.
        /// </summary>
        [ERDDateTimeUInt32_2007_5S((int)eAdr.MFG_ProdDate)]
        public DateTime ProdDate { get; set; }

        [ERDByte((int)eAdr.MFG_ProdID)]
        public byte ProdID { get; set; }

        /// <summary>
        /// Read-only, computed from ProdID and ProdDate through DeviceBase.FormatRPC; it has no
        /// attribute and no byte position.
        /// </summary>
        public string ProdIDString
        {
            get { return DeviceBase.FormatRPC((int)ProdID, ProdDate); }
        }

        /// <summary>
        /// Starts at offset 23; with a length of 10 it ends at 32, so offset 33 has no property.
        /// </summary>
        [ERDSerialString((int)eAdr.MFG_SerialNr, 10)]
        public string SerialNumber { get; set; }

        public string ReadCommand
        {
            get
            {
                return string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);
            }
        }

        /// <summary>
        /// Same parsing as the other SetData methods: at most 36 bytes are taken, extras are
        /// ignored and byte.Parse failures propagate.
        /// </summary>
        public void SetData(string data)
        {
            string[] tValues = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < tValues.Length; i++)
            {
                if (_Data.Length <= i)
                {
                    break;
                };
                _Data[i] = byte.Parse(tValues[i]);
            }
            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                // ceil(36 / 26) = 2 entries, matching the two lines from Data.
                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] cmds = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                // Lines are addressed from 0 in four digits: "0;0000;" with 26 bytes, then
                // "0;0026;" with the remaining 10.
                ERDSerializer.PutData(this, _Data);

                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] data = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    string tLine = string.Format("0;{0:0000};", START + i* LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i* LINELENGTH + j;
                        if (index >= _Data.Length )
                        {  break;   }
                        tLine = string.Format("{0}{1:000};", tLine, _Data[index]);
                    }
                    data[i] = tLine;
                }
                return data;
            }
        }
    }

    /// <summary>
    /// Same scheme over 40 bytes at 0x00D6 (decimal 214), made of five date/ID pairs at four-byte
    /// steps.
    /// </summary>
    [XmlRoot("DeviceFDAInfo")]
    public class PF4FDA : IReadObject, IWriteObject
    {
        private static readonly int START = 0x00D6;
        private static readonly int LENGTH = 0x28;
        private static readonly int LINELENGTH = 26;
        private byte[] _Data;
        private enum eAdr
        {
            FDA_UpdateDate = 0,
            FDA_UpdateID = 4,
            FDA_OriginalPressureAdjustDate = 8,
            FDA_OriginalPressureAdjustID = 12,
            FDA_OriginalPT100AdjustDate = 16,
            FDA_OriginalPT100AdjustID = 20,
            FDA_PressureAdjustDate = 24,
            FDA_PressureAdjustID = 28,
            FDA_PT100AdjustDate = 32,
            FDA_PT100AdjustID = 36,
        }

        public PF4FDA()
        {
            _Data = new byte[LENGTH];
        }

        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UpdateDate)]
        public DateTime UpdateDate { get; set; }

        [ERDInt((int)eAdr.FDA_UpdateID)]
        public int UpdateID { get; set; }

        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPressureAdjustDate)]
        public DateTime OriginalPressureAdjustDate { get; set; }

        [ERDInt((int)eAdr.FDA_OriginalPressureAdjustID)]
        public int OriginalPressureAdjustID { get; set; }

        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPT100AdjustDate)]
        public DateTime OriginalPT100AdjustDate { get; set; }

        [ERDInt((int)eAdr.FDA_OriginalPT100AdjustID)]
        public int OriginalPT100AdjustID { get; set; }

        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_PressureAdjustDate)]
        public DateTime PressureAdjustDate { get; set; }

        [ERDInt((int)eAdr.FDA_PressureAdjustID)]
        public int PressureAdjustID { get; set; }

        [ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_PT100AdjustDate)]
        public DateTime PT100AdjustDate { get; set; }

        [ERDInt((int)eAdr.FDA_PT100AdjustID)]
        public int PT100AdjustID { get; set; }

        public string ReadCommand
        {
            get
            {
                // Pads the start address to five digits, giving "ERD 0;00214;040;", while the
                // other classes here use three.
                return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
            }
        }

        public void SetData(string data)
        {
            string[] tValues = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < tValues.Length; i++)
            {
                if (_Data.Length <= i)
                {
                    break;
                };
                _Data[i] = byte.Parse(tValues[i]);
            }
            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                // ceil(40 / 26) = 2 entries.
                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] cmds = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                ERDSerializer.PutData(this, _Data);

                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] data = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    // Lines here use three address digits: "0;214;" with 26 bytes, then "0;240;"
                    // with the remaining 14.
                    string tLine = string.Format("0;{0:000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i * LINELENGTH + j;
                        if (index >= _Data.Length)
                        { break; }
                        tLine = string.Format("{0}{1:000};", tLine, _Data[index]);
                    }
                    data[i] = tLine;
                }
                return data;
            }
        }
    }

    /// <summary>
    /// Stores low/high endpoint codes for outputs 1 and 2 in each output stage in a 36-byte block
    /// at 0x00A0 (decimal 160), plus selector and reading properties used by CalcDACAdjust.
    /// </summary>
    [XmlRoot("DeviceCalibrationData")]
    public class PF4DACAdjust : IReadObject, IWriteObject
    {
        /// <summary>
        /// The member order matters: CalcDACAdjust casts Endstufe to int to index its five-entry
        /// target arrays, so adding or reordering members changes which targets apply.
        /// </summary>
        public enum eEndstufe { Endstufe_1V, Endstufe_5V, Endstufe_10V, Endstufe_20mA, Zweileiter }

        private static readonly int START = 0x00A0;
        private static readonly int LENGTH = 0x24;
        private static readonly int LINELENGTH = 26;
        private byte[] _Data;
        /// <summary>
        /// Two bytes per ushort or short; offsets 0–31 hold the low/high pairs grouped by stage,
        /// and 32 and 34 the two load values, filling all 36 bytes.
        /// </summary>
        private enum eAdr
        {
            Out1_1_Low = 0,
            Out1_1_High = 2,
            Out2_1_Low = 4,
            Out2_1_High = 6,
            Out1_5_Low = 8,
            Out1_5_High = 10,
            Out2_5_Low = 12,
            Out2_5_High = 14,
            Out1_10_Low = 16,
            Out1_10_High = 18,
            Out2_10_Low = 20,
            Out2_10_High = 22,
            Out1_20_Low = 24,
            Out1_20_High = 26,
            Out2_20_Low = 28,
            Out2_20_High = 30,
            Load1Komp = 32,
            Load2Komp = 34,
        }

        [ERDUShort((int)eAdr.Out1_1_Low)]
        public ushort Out1_1V_Low { get; set; }
        [ERDUShort((int)eAdr.Out1_1_High)]
        public ushort Out1_1V_High { get; set; }
        [ERDUShort((int)eAdr.Out2_1_Low)]
        public ushort Out2_1V_Low { get; set; }
        [ERDUShort((int)eAdr.Out2_1_High)]
        public ushort Out2_1V_High { get; set; }
        [ERDUShort((int)eAdr.Out1_5_Low)]
        public ushort Out1_5V_Low { get; set; }
        [ERDUShort((int)eAdr.Out1_5_High)]
        public ushort Out1_5V_High { get; set; }
        [ERDUShort((int)eAdr.Out2_5_Low)]
        public ushort Out2_5V_Low { get; set; }
        [ERDUShort((int)eAdr.Out2_5_High)]
        public ushort Out2_5V_High { get; set; }
        [ERDUShort((int)eAdr.Out1_10_Low)]
        public ushort Out1_10V_Low { get; set; }
        [ERDUShort((int)eAdr.Out1_10_High)]
        public ushort Out1_10V_High { get; set; }
        [ERDUShort((int)eAdr.Out2_10_Low)]
        public ushort Out2_10V_Low { get; set; }
        [ERDUShort((int)eAdr.Out2_10_High)]
        public ushort Out2_10V_High { get; set; }
        [ERDUShort((int)eAdr.Out1_20_Low)]
        public ushort Out1_20mA_Low { get; set; }
        [ERDUShort((int)eAdr.Out1_20_High)]
        public ushort Out1_20mA_High { get; set; }
        [ERDUShort((int)eAdr.Out2_20_Low)]
        public ushort Out2_20mA_Low { get; set; }
        [ERDUShort((int)eAdr.Out2_20_High)]
        public ushort Out2_20mA_High { get; set; }
        [ERDShort((int)eAdr.Load1Komp)]
        public short Load1Factor { get; set; }
        [ERDShort((int)eAdr.Load2Komp)]
        public short Load2Factor { get; set; }


        /// <summary>
        /// These four properties carry no ERD attribute, so they are not part of the byte buffer;
        /// they pick the slot and supply the readings for CalcDACAdjust.
        /// </summary>
        public int DACNumber { get; set; }
        public eEndstufe Endstufe { get; set; }
        public float MesswertUnten { get; set; }
        public float MesswertOben { get; set; }

        /// <summary>
        /// DACNumber 0 picks the Out1 set and any other number the Out2 set; Zweileiter reads the
        /// same slot as Endstufe_20mA. An Endstufe value outside the enum falls through and returns
        /// 0.
        /// </summary>
        public int GetLowValue()
        {
            switch (DACNumber)
            {
                case 0:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: return Out1_1V_Low;
                            case eEndstufe.Endstufe_5V: return Out1_5V_Low;
                            case eEndstufe.Endstufe_10V: return Out1_10V_Low;
                            case eEndstufe.Endstufe_20mA: return Out1_20mA_Low;
                            case eEndstufe.Zweileiter:  return Out1_20mA_Low;
                        }
                    }
                    break;
                default:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: return Out2_1V_Low;
                            case eEndstufe.Endstufe_5V: return Out2_5V_Low;
                            case eEndstufe.Endstufe_10V: return Out2_10V_Low;
                            case eEndstufe.Endstufe_20mA: return Out2_20mA_Low;
                            case eEndstufe.Zweileiter: return Out2_20mA_Low;
                        }
                    }
                    break;
            }
            return 0;
        }

        /// <summary>
        /// Mirror of GetLowValue for the high endpoint, with the same selection and the same 0
        /// fallback.
        /// </summary>
        public int GetHighValue()
        {
            switch (DACNumber)
            {
                case 0:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: return Out1_1V_High;
                            case eEndstufe.Endstufe_5V: return Out1_5V_High;
                            case eEndstufe.Endstufe_10V: return Out1_10V_High;
                            case eEndstufe.Endstufe_20mA: return Out1_20mA_High;
                            case eEndstufe.Zweileiter: return Out1_20mA_High;
                        }
                    }
                    break;
                default:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: return Out2_1V_High;
                            case eEndstufe.Endstufe_5V: return Out2_5V_High;
                            case eEndstufe.Endstufe_10V: return Out2_10V_High;
                            case eEndstufe.Endstufe_20mA: return Out2_20mA_High;
                            case eEndstufe.Zweileiter: return Out2_20mA_High;
                        }
                    }
                    break;
            }
            return 0;
        }
       /// <summary>
       /// Writes the slot GetLowValue reads, so with DACNumber and Endstufe unchanged a get then
       /// set round-trips; an Endstufe outside the enum writes nothing.
       /// </summary>
       public void SetLowValue(ushort lowValue)
        {
            switch (DACNumber)
            {
                case 0:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V:  Out1_1V_Low = lowValue;     break;
                            case eEndstufe.Endstufe_5V: Out1_5V_Low = lowValue;     break;
                            case eEndstufe.Endstufe_10V: Out1_10V_Low = lowValue;    break;
                            case eEndstufe.Endstufe_20mA:Out1_20mA_Low = lowValue;   break;
                            case eEndstufe.Zweileiter:  Out1_20mA_Low = lowValue;   break;
                        }
                    }
                    break;
                default:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: Out2_1V_Low = lowValue; break;
                            case eEndstufe.Endstufe_5V: Out2_5V_Low = lowValue; break;
                            case eEndstufe.Endstufe_10V: Out2_10V_Low = lowValue; break;
                            case eEndstufe.Endstufe_20mA: Out2_20mA_Low = lowValue; break;
                            case eEndstufe.Zweileiter: Out2_20mA_Low = lowValue; break;
                        }
                    }
                    break;
            }
            return ;
        }

        /// <summary>
        /// Same selection as SetLowValue, applied to the high endpoint.
        /// </summary>
        public void SetHighValue(ushort highValue)
        {
            switch (DACNumber)
            {
                case 0:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: Out1_1V_High = highValue; break;
                            case eEndstufe.Endstufe_5V: Out1_5V_High = highValue; break;
                            case eEndstufe.Endstufe_10V: Out1_10V_High = highValue; break;
                            case eEndstufe.Endstufe_20mA: Out1_20mA_High = highValue; break;
                            case eEndstufe.Zweileiter: Out1_20mA_High = highValue; break;
                        }
                    }
                    break;
                default:
                    {
                        switch (Endstufe)
                        {
                            case eEndstufe.Endstufe_1V: Out2_1V_High = highValue; break;
                            case eEndstufe.Endstufe_5V: Out2_5V_High = highValue; break;
                            case eEndstufe.Endstufe_10V: Out2_10V_High = highValue; break;
                            case eEndstufe.Endstufe_20mA: Out2_20mA_High = highValue; break;
                            case eEndstufe.Zweileiter: Out2_20mA_High = highValue; break;
                        }
                    }
                    break;
            }
            return;
        }

        /// <summary>
        /// DACNumber 0 sets Load1Factor, any other value sets Load2Factor; CalcDACAdjust does not
        /// touch these.
        /// </summary>
        public void SetLoadFactor(short value)
        {
            switch (DACNumber)
            {
                case 0:
                    {
                        Load1Factor = value;
                    }
                    break;
                default:
                    {
                        Load2Factor = value;
                    }
                    break;
            }
        }

        public PF4DACAdjust()
        {
            _Data = new byte[LENGTH];
        }

        /// <summary>
        /// Two-point linear correction: the stored low and high codes produced the readings
        /// MesswertUnten and MesswertOben, and both codes are extrapolated along that line to the
        /// current stage's targets. Returns true after both new codes are stored; caught exceptions
        /// and the range checks return false.
        /// </summary>
        public bool CalcDACAdjust()
        {
            float tGain = 0;
            float tHigh = 0;
            float tLow = 0;
            // Ist-Wert aus Messungen ermitteln
            float[] tGrenzwerte = { 1000f, 5000f, 10000f, 20000f, 20000f };
            // The array above holds the upper targets by (int)Endstufe: 1000, 5000, 10000, 20000,
            // 20000. This one holds the lower targets: 0 except 4000 for Zweileiter.
            float[] tMAGrenzwerte = { 0, 0, 0, 0, 4000f };

            try
            {
                tLow = GetLowValue();
                tHigh = GetHighValue();
                // Codes per unit of reading. Example, Endstufe_10V: low 1000, high 9000, readings
                // 500 and 9500 give 8000 / 9000 ≈ 0.889. Equal readings do not throw in float math
                // but yield infinity or NaN, which end in false through the checks or
                // Convert.ToUInt16's OverflowException.
                tGain = (float)(tHigh - tLow) / (MesswertOben - MesswertUnten);

                // Extends the high code to the upper target: 9000 + 0.889 × (10000 − 9500) ≈
                // 9444.4.
                tHigh += tGain * (tGrenzwerte[(int)Endstufe] - MesswertOben);
                // Moves the low code to the lower target: 1000 − 0.889 × (500 − 0) ≈ 555.6; for
                // Zweileiter the reading is measured against 4000 instead of 0.
                tLow -= tGain * (MesswertUnten - tMAGrenzwerte[(int)Endstufe]);

                // Results above the ushort range or below zero are refused before SetLowValue
                // runs; an Endstufe outside the enum already threw on the array lookups above.
                if (tHigh > ushort.MaxValue) { return false; }
                if (tLow < 0) { return false; }

                // Convert.ToUInt16 rounds to the nearest integer, ties to even, so the example
                // stores 556 and 9444, where a plain cast would truncate.
                SetLowValue((ushort)Convert.ToUInt16(tLow));
                SetHighValue((ushort)Convert.ToUInt16(tHigh));
                return true;
            }
            catch (Exception)
            {
                // Any exception in the try, such as an index error or a conversion overflow, is
                // reported only as false.
                return false;
            }
        }

        public string ReadCommand
        {
            get
            {
                // Gives "ERD 0;160;036;".
                return string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);
            }
        }

        public void SetData(string data)
        {
            string[] tValues = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < tValues.Length; i++)
            {
                if (_Data.Length <= i)
                {
                    break;
                };
                _Data[i] = byte.Parse(tValues[i]);
            }
            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] cmds = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                ERDSerializer.PutData(this, _Data);

                int tCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] data = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    // Lines start at "0;0160;" with 26 bytes, then "0;0186;" with the last 10.
                    string tLine = string.Format("0;{0:0000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i * LINELENGTH + j;
                        if (index >= _Data.Length)
                        { break; }
                        tLine = string.Format("{0}{1:000};", tLine, _Data[index]);
                    }
                    data[i] = tLine;
                }
                return data;
            }
        }
    }

    /// <summary>
    /// Write-only: builds one line for a 12-byte language header and one per text slot, starting at
    /// 0x0400 (decimal 1024); it has no ReadCommand or SetData.
    /// </summary>
    [XmlRoot("LanguageData")]
    public class PF4LanguageData : IWriteObject
    {
        private static readonly int START = 0x0400;


        public string Version { get; set; }
        public string Device { get; set; }
        public string Language { get; set; }
        public string[] Text_21Chars { get; set; }
        public string[] Text_10Char { get; set; }

        /// <summary>
        /// One "EWR" for the header plus one per text, matching the number of lines from Data; a
        /// null text array throws here.
        /// </summary>
        public string[] Commands
        {
            get
            {
                int tCount = 1;
                tCount +=  Text_21Chars.Length;
                tCount += Text_10Char.Length;
                string[] cmds = new string[tCount];
                for (int i = 0; i < tCount; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                List<string> tDataLines = new List<string>();
                // UTF-8 encoding means a character outside ASCII takes more than one byte.
                Encoding tEncoding = Encoding.UTF8;

                string tLine="";
                int addr;

                // Pads Language with NUL to 12 characters. A longer name is not cut, and multibyte
                // characters make the header longer than 12 bytes, yet the next address is fixed
                // at START + 12.
                string tHeader = Language.PadRight(12,'\0');
                // Addresses in these lines use five digits: "0;01024;".
                tLine = string.Format("0;{0:00000};", START);
                foreach(byte b in tEncoding.GetBytes(tHeader))
                {
                    tLine = string.Format("{0}{1:000};", tLine, b);
                }
                tDataLines.Add(tLine);

                // The 21-byte slots follow the header back to back: 1036, 1057, 1078, and so on.
                addr = START + 12;
                foreach (string tText in Text_21Chars)
                {
                    tLine = string.Format("0;{0:00000};", addr);
                    // Each text is trimmed, then passed with its slot width to
                    // ERDSerializer.GetSlotBytes, whose bytes make up the line.
                    foreach (byte b in ERDSerializer.GetSlotBytes(tEncoding, tText.Trim(), 21))
                    {
                        tLine = string.Format("{0}{1:000};", tLine, b);
                    }
                    tDataLines.Add(tLine);
                    addr += 21;
                }
                // The 10-byte slots start at a fixed 1024 + 12 + 21 × 12 = 1288, whatever the
                // count of 21-byte texts, so the area before 1288 holds twelve of those.
                addr = START + 12 + 21*12;
                foreach (string tText in Text_10Char)
                {
                    tLine = string.Format("0;{0:00000};", addr);
                    foreach (byte b in ERDSerializer.GetSlotBytes(tEncoding, tText.Trim(), 10))
                    {
                        tLine = string.Format("{0}{1:000};", tLine, b);
                    }
                    tDataLines.Add(tLine);
                    // Steps of 10 give 1288, 1298, 1308, and so on.
                    addr += 10;
                }
                return tDataLines.ToArray();
            }
        }

    }

}
