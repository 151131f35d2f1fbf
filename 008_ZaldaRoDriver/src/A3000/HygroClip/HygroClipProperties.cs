/*
 * Holds the 155-byte settings block of a HygroClip device, stored at device addresses 52 to 206,
 * and maps it onto typed properties through ERD attributes. ReadCommand requests that range.
 * SetData parses the semicolon-separated reply into the private buffer and hands it to
 * ERDSerializer.TakeData. Data calls ERDSerializer.PutData before slicing the buffer into 26-byte
 * lines for EWR. Commands and Data each end with one extra entry: a TST command and the fixed text
 * "5;0;0;". CalcUnitString and TempUnitString build display text from the enum settings and do not
 * read the buffer.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.A3000.Common;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Utilities;

namespace ZaldaRo.Driver.A3000.HygroClip
{

    [XmlRoot("DeviceProperties")]
    public class HygroClipProperties : IReadObject, IWriteObject
    {
        #region enums
        public enum eBacklight : byte
        {
            AllwaysOff = 0,
            AllwaysOn = 1,
            OnAfterKeyPress = 2,
        }
        public enum eEndstufe : byte
        {
            Unused = 0,
            Endstufe0_1V = 1,
            Endstufe0_2V = 2,
            Endstufe0_5V = 3,
            Endstufe0_10V = 4,
            Endstufe0_20mA = 5,
            Endstufe4_20mA = 6,
        }
        public enum eDataSelect : byte
        {
            Unused = 0,
            Humi = 1,
            Temp = 2,
            Calc = 3,
        }
        public enum eCalculation
        {
            CALC_NONE = 0,
            CALC_DEWPOINT_DP = 1,
            CALC_FROSTPOINT_FP = 2,
            CALC_WETBULB_Tw = 3,
            CALC_ENTHALPY_H = 4,
            CALC_VAPOR_CONC_Dv = 5,
            CALC_SPEC_HUMI_Q = 6,
            CALC_MIXING_RATIO_R = 7,
            CALC_CONC_AT_SAT_Dvs = 8,
            CALC_PARTIAL_PR_E = 9,
            CALC_SATURATION_PR_Ew = 10,
        }
        public enum eTempUnit
        {
            Celcius = 0,
            Farenheit = 1
        }
        public enum eDisplayMode
        {
            HumiTemp = 0,
            HumiCalc = 1,
        }
        public enum eRelais
        {
            Unused = 0,
            Humi = 1,
            Temperature = 2,
            Calculation = 3,
        }
        public enum eRelaisAlarm
        {
            Off = 0,
            LowAlarm = 1,
            HiAlarm = 2
        }
        public enum eProtocollMode
        {
            Normal = 0,
            User = 1,
            Modbus = 2,
            I2c = 3,
            Unprogrammed = 255, // value of eeprom after uartzero since 2023-03-16
        }
        #endregion
        #region private constants
        /// <summary>
        /// Offsets inside the buffer, counted from START rather than as device addresses, so Bits1
        /// at 0 is device address 52. The gaps give widths: shorts take 2 bytes (Out1Low 24 to
        /// Out1Hi 26), floats take 4 (Fix1 44 to Fix2 48), and strings match their ERDString
        /// lengths, for example LockPassword 141 to UserDataSeparator 149 is 8.
        /// </summary>
        private enum eAdr
        {
            Bits1 = 0,
            Bits2 = 1,
            Relais1 = 2,
            Relais1Alarm = 3,
            Relais2 = 4,
            Relais2Alarm = 5,
            Out1Endstufe = 6,
            Out1Select = 7,
            Out2Endstufe = 8,
            Out2Select = 9,
            CalcSelect = 10,
            UnitTemp = 11,
            Reserve_UnitCalc = 12,
            Reserve_DateFormat = 13,
            Reserve_Intervall = 14,
            Reserve_Baudrate = 15,
            LedTimeout = 16,
            LcdMode = 17,
            LcdAccuracy = 18,
            Lcd_Timeout = 19,
            LcdKontrast = 20,
            LCDBacklight = 21,
            ByteReserve = 22,
            Out1Low = 24,
            Out1Hi = 26,
            Out2Low = 28,
            Out2Hi = 30,
            ADC1Low = 32,
            ADC1Hi = 34,
            ADC2Low = 36,
            ADC2Hi = 38,
            WordReserve = 40,
            Fix1 = 44,
            Fix2 = 48,
            Alarm1Lo = 52,
            Alarm1Hi = 56,
            Alarm1Hy = 60,
            Alarm2Lo = 64,
            Alarm2Hi = 68,
            Alarm2Hy = 72,
            Alarm3Lo = 76,
            Alarm3Hi = 80,
            Alarm3Hy = 84,
            Relais1Hy = 88,
            Relais2Hy = 90,
            Relais1Th = 92,
            Relais2Th = 94,
            UnitHumi = 96,
            Descrition = 98,
            Relais1Desc = 110,
            Relais2Desc = 122,
            ProtocollMode = 134,
            StartChar = 135,
            Stopchar = 136,
            UserData1 = 137,
            UserData2 = 138,
            UserData3 = 139,
            LockStatus = 140,
            LockPassword = 141,
            UserDataSeparator = 149,
            QueryString = 150,
            /// <summary>
            /// Last byte of the block, so LENGTH is Reserve plus one (154 + 1 = 155).
            /// </summary>
            Reserve = 154,
        }
        /// <summary>
        /// ReadCommand formats these as "ERD 0;052;155;", three digits each.
        /// </summary>
        private static readonly int START = 52;
        private static readonly int LENGTH = 155;
        /// <summary>
        /// 155 / 26 is about 5.96, so six lines are needed and the last one is short.
        /// </summary>
        private static readonly int LINELENGTH = 26;
        #endregion
        #region private fields
        /// <summary>
        /// Index 0 corresponds to device address START (52). All bytes are zero until the first
        /// SetData.
        /// </summary>
        private byte[] _Data;
        #endregion
        #region c'tor
        public HygroClipProperties()
        {
            _Data = new byte[LENGTH];
        }
        #endregion
        #region public methods
        #region IO

        public string ReadCommand => $"ERD 0;{START:000};{LENGTH:000};";
        public void SetData(string data)
        {
            // RemoveEmptyEntries keeps a trailing semicolon from reaching byte.Parse as an empty
            // token. A null reply throws on Split.
            string[] split = data.Split(new[]
            { ';' }, System.StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < split.Length; i++)
            {
                // A reply with more than 155 values is cut off. A shorter one leaves the tail of
                // the buffer as it was.
                if (_Data.Length <= i)
                    break;

                // Throws on any token that is not a number from 0 to 255. The earlier bytes are
                // already stored by then, and TakeData does not run.
                _Data[i] = byte.Parse(split[i]);
            }
            // The properties are refreshed only once the whole reply has been copied into the
            // buffer.
            ERDSerializer.TakeData(this, _Data);
        }
        public string[] Commands
        {
            get
            {
                // Ceiling of 155 / 26 gives 6 EWR lines, plus 1 slot for the closing TST, making 7
                // entries. That is the same count the Data getter builds.
                int n_Count = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH) + 1;
                string[] ret = new string[n_Count];
                for (int n = 0; n < n_Count - 1; n++)
                {
                    ret[n] = "EWR";
                }
                // TST always takes the final slot, after every EWR.
                ret[n_Count - 1] = "TST";
                return ret;
            }
        }
        public string[] Data
        {
            get
            {
                // The properties are written into the buffer first, so the lines carry the current
                // settings rather than the last bytes read.
                ERDSerializer.PutData(this, _Data);
                // Same count as Commands, 6 + 1 = 7, so every index of Commands has an entry here.
                int n_Count = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH) + 1;
                string[] ret = new string[n_Count];
                // Stops one short of the array's end, leaving the last slot for the fixed closing
                // entry.
                for (int n = 0; n < ret.Length - 1; n++)
                {
                    // The address field adds START while the buffer index starts at n * 26. So the
                    // lines begin at 0052, 0078, 0104, 0130, 0156 and 0182.
                    string zeile = string.Format("0;{0:0000};", START + (n * LINELENGTH));
                    for (int k = 0; k < LINELENGTH; k++)
                    {
                        int adr = n * LINELENGTH + k;
                        // Only the sixth line hits this. It starts at index 130 and breaks at 155,
                        // so it carries 25 bytes instead of 26.
                        if (adr >= _Data.Length)
                            break;

                        // Three-digit byte values: 255 becomes "255;" and 0 becomes "000;".
                        zeile = $"{zeile}{_Data[adr]:000};";
                    }
                    ret[n] = zeile;
                }
                // Fixed data for the TST entry. It does not come from the buffer or the
                // properties.
                ret[n_Count - 1] = "5;0;0;";
                return ret;
            }
        }
        #endregion
        #endregion
        #region public properties

        #region Serializer-Properties part3
        /// <summary>
        /// Flag properties pair a buffer offset from eAdr with a bit index inside that byte. Bits1
        /// and Bits2 are offsets 0 and 1.
        /// </summary>
        [ERDBit((byte)eAdr.Bits1, 1)]
        public bool MenuEnable { get; set; }
        [ERDBit((byte)eAdr.Bits1, 2)]
        public bool TrendEnable { get; set; }
        [ERDBit((byte)eAdr.Bits1, 4)]
        public bool FixValue1Enable { get; set; }
        [ERDBit((byte)eAdr.Bits1, 5)]
        public bool FixValue2Enable { get; set; }
        [ERDBit((byte)eAdr.Bits1, 6)]
        public bool EnableHumiLimit { get; set; }
        [ERDBit((byte)eAdr.Bits1, 7)]
        public bool MonologEnable { get; set; }
        [ERDBit((byte)eAdr.Bits2, 0)]
        public bool Alarm1Enable { get; set; }
        [ERDBit((byte)eAdr.Bits2, 1)]
        public bool Alarm2Enable { get; set; }
        [ERDBit((byte)eAdr.Bits2, 2)]
        public bool Alarm3Enable { get; set; }

        [ERDEnum((byte)eAdr.Relais1)]
        public eRelais Relais1 { get; set; }
        [ERDEnum((byte)eAdr.Relais1Alarm)]
        public eRelaisAlarm Relais1Alarm { get; set; }

        [ERDEnum((byte)eAdr.Relais2)]
        public eRelais Relais2 { get; set; }
        [ERDEnum((byte)eAdr.Relais2Alarm)]
        public eRelaisAlarm Relais2Alarm { get; set; }

        [ERDEnum((byte)eAdr.Out1Endstufe)]
        public eEndstufe Endstufe { get; set; }
        [ERDEnum((byte)eAdr.Out1Select)]
        public eDataSelect Out1Select { get; set; }
        [ERDEnum((byte)eAdr.Out2Select)]
        public eDataSelect Out2Select { get; set; }
        /// <summary>
        /// CalcUnitString reads this value, so changing it also changes the unit text shown for the
        /// calculated quantity.
        /// </summary>
        [ERDEnum((byte)eAdr.CalcSelect)]
        public eCalculation Calculation { get; set; }

        /// <summary>
        /// Only CALC_DEWPOINT_DP and CALC_FROSTPOINT_FP map to a unit, and that unit is whatever
        /// TempUnitString returns. All other values, CALC_NONE included, give "?". For example,
        /// CALC_DEWPOINT_DP with UnitTemp = Farenheit returns "°F".
        /// </summary>
        public string CalcUnitString
        {
            get
            {
                switch (Calculation)
                {
                    case eCalculation.CALC_DEWPOINT_DP:
                    case eCalculation.CALC_FROSTPOINT_FP:
                        return TempUnitString;
                    default:
                        return "?";
                }
            }
        }
        [ERDEnum((byte)eAdr.UnitTemp)]
        public eTempUnit UnitTemp { get; set; }

        /// <summary>
        /// A UnitTemp value outside the two named members, such as (eTempUnit)2, falls through to
        /// the default and returns "?".
        /// </summary>
        public string TempUnitString
        {
            get
            {
                switch (UnitTemp)
                {
                    case eTempUnit.Celcius:
                        return "°C";
                    case eTempUnit.Farenheit:
                        return "°F";
                    default:
                        return "?";
                }
            }
        }
        [ERDByte((byte)eAdr.LedTimeout)]
        public byte BacklightTimeout { get; set; }

        [ERDEnum((byte)eAdr.LcdMode)]
        public eDisplayMode DisplayMode { get; set; }
        [ERDByte((byte)eAdr.LcdAccuracy)]
        public byte DisplayAccuracy { get; set; }
        [ERDByte((byte)eAdr.LcdKontrast)]
        public byte DisplayKontrast { get; set; }
        [ERDEnum((byte)eAdr.LCDBacklight)]
        public eBacklight BacklightMode { get; set; }

        /// <summary>
        /// Low and Hi values for outputs 1 and 2 and for ADC 1 and 2 sit at the even offsets 24 to
        /// 38, two bytes each.
        /// </summary>
        [ERDShort((byte)eAdr.Out1Low)]
        public short Out1Low { get; set; }
        [ERDShort((byte)eAdr.Out1Hi)]
        public short Out1Hi { get; set; }
        [ERDShort((byte)eAdr.Out2Low)]
        public short Out2Low { get; set; }
        [ERDShort((byte)eAdr.Out2Hi)]
        public short Out2Hi { get; set; }
        [ERDShort((byte)eAdr.ADC1Low)]
        public short ADC1Low { get; set; }
        [ERDShort((byte)eAdr.ADC1Hi)]
        public short ADC1Hi { get; set; }
        [ERDShort((byte)eAdr.ADC2Low)]
        public short ADC2Low { get; set; }
        [ERDShort((byte)eAdr.ADC2Hi)]
        public short ADC2Hi { get; set; }
        /// <summary>
        /// Four-byte floats run from offset 44 to 87: the two fixed values, then Low, Hi and Hy for
        /// each of the three alarms.
        /// </summary>
        [ERDFloat((byte)eAdr.Fix1)]
        public float FixValue1 { get; set; }
        [ERDFloat((byte)eAdr.Fix2)]
        public float FixValue2 { get; set; }
        [ERDFloat((byte)eAdr.Alarm1Lo)]
        public float Alarm1Low { get; set; }
        [ERDFloat((byte)eAdr.Alarm1Hi)]
        public float Alarm1Hi { get; set; }
        [ERDFloat((byte)eAdr.Alarm1Hy)]
        public float Alarm1Hy { get; set; }
        [ERDFloat((byte)eAdr.Alarm2Lo)]
        public float Alarm2Low { get; set; }
        [ERDFloat((byte)eAdr.Alarm2Hi)]
        public float Alarm2Hi { get; set; }
        [ERDFloat((byte)eAdr.Alarm2Hy)]
        public float Alarm2Hy { get; set; }
        [ERDFloat((byte)eAdr.Alarm3Lo)]
        public float Alarm3Low { get; set; }
        [ERDFloat((byte)eAdr.Alarm3Hi)]
        public float Alarm3Hi { get; set; }
        [ERDFloat((byte)eAdr.Alarm3Hy)]
        public float Alarm3Hy { get; set; }
        /// <summary>
        /// Two-byte fields at offsets 88, 90, 92 and 94, which ERDShortAsFloatFact10 turns into
        /// float properties.
        /// </summary>
        [ERDShortAsFloatFact10((byte)eAdr.Relais1Hy)]
        public float Relais1Hysterese { get; set; }
        [ERDShortAsFloatFact10((byte)eAdr.Relais2Hy)]
        public float Relais2Hysterese { get; set; }
        [ERDShortAsFloatFact10((byte)eAdr.Relais1Th)]
        public float Relais1Setpoint { get; set; }
        [ERDShortAsFloatFact10((byte)eAdr.Relais2Th)]
        public float Relais2Setpoint { get; set; }
        /// <summary>
        /// Two bytes at offsets 96-97, ending just before Description at 98.
        /// </summary>
        [ERDString((byte)eAdr.UnitHumi, 2)]
        public string HumiUnit { get; set; }

        /// <summary>
        /// Description and the two relay descriptions are 12 bytes each, at offsets 98, 110 and
        /// 122, filling the space up to ProtocolMode at 134.
        /// </summary>
        [ERDString((byte)eAdr.Descrition, 12)]
        public string Description { get; set; }

        [ERDString((byte)eAdr.Relais1Desc, 12)]
        public string Relais1Desc { get; set; }
        /// <summary>
        /// Covers offsets 122-133, so it is split across the fifth and sixth write lines, which
        /// start at indexes 104 and 130.
        /// </summary>
        [ERDString((byte)eAdr.Relais2Desc, 12)]
        public string Relais2Desc { get; set; }

        /// <summary>
        /// Offset 134, like every field after it up to Reserve at 154, travels in the last, 25-byte
        /// write line.
        /// </summary>
        [ERDEnum((byte)eAdr.ProtocollMode)]
        public eProtocollMode ProtocolMode { get; set; }

        [ERDByte((byte)eAdr.StartChar)]
        public byte StartChar { get; set; }
        [ERDByte((byte)eAdr.Stopchar)]
        public byte StopChar { get; set; }

        [ERDEnum((byte)eAdr.UserData1)]
        public eDataSelect UserData1 { get; set; }
        [ERDEnum((byte)eAdr.UserData2)]
        public eDataSelect UserData2 { get; set; }
        [ERDEnum((byte)eAdr.UserData3)]
        public eDataSelect UserData3 { get; set; }

        /// <summary>
        /// Only bit 0 of the LockStatus byte at offset 140 is mapped.
        /// </summary>
        [ERDBit((byte)eAdr.LockStatus, 0)]
        public bool Protection { get; set; }

        /// <summary>
        /// Eight bytes at offsets 141-148, just before UserDataSeparator at 149.
        /// </summary>
        [ERDString((byte)eAdr.LockPassword, 8)]
        public string Password { get; set; }

        [ERDByte((byte)eAdr.UserDataSeparator)]
        public byte UserDataSeparator { get; set; }

        /// <summary>
        /// Four bytes at offsets 150-153. Offset 154, Reserve, is the block's final byte.
        /// </summary>
        [ERDString((byte)eAdr.QueryString, 4)]
        public string QueryString { get; set; }
        #endregion

        #endregion
    }
}
