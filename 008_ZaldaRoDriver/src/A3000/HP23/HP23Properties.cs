/*
 * Holds the HP23 device configuration as a 384-byte image and moves it between the device's hex
 * text protocol and typed properties. SetData turns a hex reply to ReadCommand into the private
 * buffer. It then hands fixed-offset slices to two ProbeSettings, four OutSettings and four
 * RelaisSettings objects, and lets ERDSerializer fill the attribute-tagged properties of the main
 * class from the same buffer. For writing, Data runs the reverse path and cuts the buffer into hex
 * lines that pair index by index with the strings from Commands. Offsets in each private eAdr enum
 * count from buffer index 0, which sits at device address START.
 */
using System;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
    [System.Xml.Serialization.XmlRoot("HP23Properties")]
    public class HP23Properties : IReadObject, IWriteObject
    {
        /// <summary>
        /// Device address of buffer byte 0, written as the first four hex digits of ReadCommand and
        /// of every line built by Data.
        /// </summary>
        private static readonly int START = 0x40;
        /// <summary>
        /// 384 bytes in total; ReadCommand sends this as 0180.
        /// </summary>
        private static readonly int LENGTH = 24 * 16;


        /// <summary>
        /// Bytes per HWR line in Data: 384 / 52 rounds up to 8 lines, and the last line holds only
        /// bytes 364..383 (20 bytes).
        /// </summary>
        private static readonly int LINELENGTH = 52;

        /// <summary>
        /// The whole configuration image, created in the constructor and kept between calls, so
        /// bytes not covered by any property keep whatever the last SetData put there.
        /// </summary>
        private byte[] _Data;

        /// <summary>
        /// Byte offsets into the buffer. Members without a value count on from the one before, so
        /// LcdProbe 189 gives Intervall 190 through DeltaTQuick 200, and the floats sit 4 bytes
        /// apart (DeltaTQuick 200..203 before DeltaTAWE 204). Probe blocks are 80 bytes (Probe1
        /// 4..83, Probe2 84..163), Out blocks 6 bytes (220..243) and Relais blocks 20 bytes
        /// (256..335). Moving an entry must keep these ranges from overlapping.
        /// </summary>
        private enum eAdr
        {
            Bits1 = 0,
            Bits2 = 1,
            AutoPowerOff = 2,
            Probe1 = 4, // .. 83 = 20 Byte * 4
            Probe2 = 84,
            UnitHumiString = 164,
            UnitHumi = 166,
            UnitTemp = 167,
            UnitPressure = 168,
            UnitEnthalpie = 169,
            UnitConc1 = 170,
            UnitConc2 = 171,
            Language = 172,
            DateFormat = 173,
            DateSeparator = 174,
            TimeFormat = 175,
            Description = 176,
            LargeFontView = 188,
            LcdProbe = 189,
            Intervall,
            BattTyp,
            BacklightMode,
            BacklightTimeout,
            LcdView,
            LcdAccuracy,
            Reserve2,
            LcdKontrast,
            AwQuickMode,
            DwellTime,
            DeltaTQuick,
            DeltaTAWE = 204,
            DeltaHAWE = 208,
            DeltaTTrend = 212,
            PressureConst = 216,
            Out1 = 220,
            Out2 = 226,
            Out3 = 232,
            Out4 = 238,
            Endstufe = 244,
            BeepMode,
            Reserve3,
            Protection = 247,
            /// <summary>
            /// An 8-character password at 248..255 ends right before Relais1 at 256.
            /// </summary>
            Password = 248,
            Relais1 = 256,
            Relais2 = 276,
            Relais3 = 296,
            Relais4 = 316,
            Reserve4 = 336,
        }

        #region AutoPowerOffsaa

        public enum ePowerOff
        {
            Off = 0,
            Delay1min = 1,
            Delay5min = 2,
            Delay15min = 3,
            Delay30min = 4,
            Delay45min = 5,
            Delay60min = 6
        }

        /// <summary>
        /// Shared by all unit properties; the unit text getters below map only some of these values
        /// and return "?" for the rest.
        /// </summary>
        public enum eUnit
        {
            UNIT_NONE = 0,
            UNIT_HUMI = 1,
            UNIT_HUMI_AW = 2,
            UNIT_C = 3,
            UNIT_F = 4,
            UNIT_hPa = 5,
            UNIT_InHG = 6,
            UNIT_PSI = 7,
            UNIT_kJkg = 8,
            UNIT_BTUlb = 9,
            UNIT_gm3 = 10,
            UNIT_grft3 = 11,
            UNIT_gkg = 12,
            UNIT_grlb = 13,
            UNIT_USER = 100
        }

        public enum eDateFormat
        {
            ddmmyyyy = 0,
            mmddyyyy = 1,
            yyyymmdd = 2
        }

        public enum eTimeFormat
        {
            H24 = 0,
            H12 = 1
        }

        public enum eView
        {
            View_Normal = 0,
            View_Calc = 1,
            View_Large = 2
        }

        public enum eIntervall
        {
            Interval_1s = 0,
            Interval_10s = 1,
            Interval_1min = 2,
            Interval_10min = 3
        }

        public enum eBattType
        {
            Battery = 0,
            Accu = 1
        }

        public enum eBacklightMode
        {
            AllwaysOff = 0,
            AllwaysOn = 1,
            AtKeyPress = 2
        }

        public enum eAWMode
        {
            AWE = 0,
            AWQ = 1
        }

        public enum eEndstufe : byte
        {
            Endstufe0_1V = 0,
            Endstufe0_5V = 1,
            Endstufe0_10V = 2,
            Endstufe0_20mA = 3,
            Endstufe4_20mA = 4
        }

        public enum eBeepMode
        {
            Disabled = 0,
            NoTimeout = 1,
            Timeout10s = 2,
            Timeout1min = 3,
            Timeout10min = 4
        }

        /// <summary>
        /// Each ERDBit pair gives a byte offset and a bit number, e.g. KeyEnable is bit 0 of byte 0
        /// and AwBeepEnable is bit 5 of byte 1.
        /// </summary>
        [ERDBit((int) eAdr.Bits1, 0)]
        public bool KeyEnable { get; set; }

        [ERDBit((int) eAdr.Bits1, 1)]
        public bool MenuEnable { get; set; }

        [ERDBit((int) eAdr.Bits1, 2)]
        public bool TrendEnable { get; set; }

        [ERDBit((int) eAdr.Bits1, 3)]
        public bool ShowDiffProbe { get; set; }

        [ERDBit((int) eAdr.Bits1, 5)]
        public bool AWQEnable { get; set; }

        [ERDBit((int) eAdr.Bits1, 6)]
        public bool LoadCompensation { get; set; }

        [ERDBit((int) eAdr.Bits2, 4)]
        public bool AwSaveResult { get; set; }

        [ERDBit((int) eAdr.Bits2, 5)]
        public bool AwBeepEnable { get; set; }


        [ERDEnum((int) eAdr.AutoPowerOff)]
        public ePowerOff AutoPowerOff { get; set; }


        #region Probe

        /// <summary>
        /// Two probe blocks at eAdr.Probe1 and Probe2; SetData, Data and CalcUnitString1/2 index
        /// [0] and [1] directly, so the array has to keep at least two entries.
        /// </summary>
        public ProbeSettings[] Probes { get; set; }

        #endregion

        #region Output

        /// <summary>
        /// Four analog output blocks at Out1..Out4, indexed [0]..[3] by SetData and Data.
        /// </summary>
        public OutSettings[] DAC { get; set; }

        #endregion

        #region Relais


        /// <summary>
        /// Four relay blocks at Relais1..Relais4, 20 bytes each, indexed [0]..[3] by SetData and
        /// Data.
        /// </summary>
        public RelaisSettings[] Relais { get; set; }

        #endregion


        /// <summary>
        /// Two characters at bytes 164..165, just before the UnitHumi byte.
        /// </summary>
        [ERDString((int) eAdr.UnitHumiString, 2)]
        public string UnitHumiString { get; set; }

        [ERDEnum((int) eAdr.UnitHumi)]
        public eUnit UnitHumi { get; set; }

        [ERDEnum((int) eAdr.UnitTemp)]
        public eUnit UnitTemp { get; set; }

        /// <summary>
        /// Display text for UnitTemp; only Celsius and Fahrenheit have a symbol, and any other
        /// stored value yields "?".
        /// </summary>
        public string TempUnitString
        {
            get
            {
                switch (UnitTemp)
                {
                    case eUnit.UNIT_C:
                        return "°C";
                    case eUnit.UNIT_F:
                        return "°F";
                    default:
                        return "?";
                }
            }
        }


        [ERDEnum((int) eAdr.UnitPressure)]
        public eUnit UnitPressure { get; set; }

        /// <summary>
        /// Display text for UnitPressure; only hPa and InHG map to text, and every other value
        /// yields "?".
        /// </summary>
        public string PressureUnitString
        {
            get
            {
                switch (UnitPressure)
                {
                    case eUnit.UNIT_hPa:
                        return "hPa";
                    case eUnit.UNIT_InHG:
                        return "Inch HG";
                    default:
                        return "?";
                }
            }
        }


        /// <summary>
        /// Unit text for the calculated value of the first probe, chosen from that probe's
        /// Calculation through GetCalcUnitString.
        /// </summary>
        public string CalcUnitString1
        {
            get { return GetCalcUnitString(Probes[0].Calculation); }
        }

        public string CalcUnitString2
        {
            get { return GetCalcUnitString(Probes[1].Calculation); }
        }

        /// <summary>
        /// Picks the unit setting that matches a calculation type. Dew, frost and wet-bulb points
        /// reuse the temperature text, enthalpy reads UnitEnthalpie, and the two vapour pressures
        /// reuse the pressure text. Volume concentrations read UnitConcVolume, and specific
        /// humidity and mixing ratio read UnitConcWeigth. CALC_NONE and the two formula types
        /// return "?". Example: CALC_VAPOR_CONC_Dv with UnitConcVolume set to UNIT_gm3 returns
        /// "g/m3".
        /// </summary>
        private string GetCalcUnitString(ProbeSettings.eCalculation calc)
        {
            switch (calc)
            {
                case ProbeSettings.eCalculation.CALC_DEWPOINT_DP:
                case ProbeSettings.eCalculation.CALC_FROSTPOINT_FP:
                case ProbeSettings.eCalculation.CALC_WETBULB_Tw:
                    return TempUnitString;
                case ProbeSettings.eCalculation.CALC_ENTHALPY_H:
                    switch (UnitEnthalpie)
                    {
                        case eUnit.UNIT_kJkg:
                            return "kJ/kg";
                        case eUnit.UNIT_BTUlb:
                            return "BTU/lb";
                        default:
                            return "?";
                    }
                case ProbeSettings.eCalculation.CALC_PARTIAL_PR_E:
                case ProbeSettings.eCalculation.CALC_SATURATION_PR_Ew:
                    return PressureUnitString;
                case ProbeSettings.eCalculation.CALC_VAPOR_CONC_Dv:
                case ProbeSettings.eCalculation.CALC_CONC_AT_SAT_Dvs:
                    switch (UnitConcVolume)
                    {
                        case eUnit.UNIT_gm3:
                            return "g/m3";
                        case eUnit.UNIT_grft3:
                            return "gr/ft3";
                        default:
                            return "?";
                    }
                case ProbeSettings.eCalculation.CALC_SPEC_HUMI_Q:
                case ProbeSettings.eCalculation.CALC_MIXING_RATIO_R:
                    switch (UnitConcWeigth)
                    {
                        case eUnit.UNIT_gkg:
                            return "g/kh";
                        case eUnit.UNIT_grlb:
                            return "gr/lb";
                        default:
                            return "?";
                    }
                default:
                    return "?";
            }
        }


        [ERDEnum((int) eAdr.UnitEnthalpie)]
        public eUnit UnitEnthalpie { get; set; }

        [ERDEnum((int) eAdr.UnitConc1)]
        public eUnit UnitConcVolume { get; set; }

        [ERDEnum((int) eAdr.UnitConc2)]
        public eUnit UnitConcWeigth { get; set; }

        [ERDByte((int) eAdr.Language)]
        public byte Language { get; set; }

        [ERDEnum((int) eAdr.DateFormat)]
        public eDateFormat DateFormat { get; set; }

        /// <summary>
        /// One character at byte 174.
        /// </summary>
        [ERDChar((int) eAdr.DateSeparator)]
        public char DateSeparator { get; set; }

        [ERDEnum((int) eAdr.TimeFormat)]
        public eTimeFormat TimeFormat { get; set; }

        /// <summary>
        /// Device description, 12 characters at bytes 176..187.
        /// </summary>
        [ERDString((int) eAdr.Description, 12)]
        public string Description { get; set; }

        [ERDByte((int) eAdr.LargeFontView)]
        public byte LargeFontView { get; set; }

        [ERDEnum((int) eAdr.Intervall)]
        public eIntervall Intervall { get; set; }

        [ERDEnum((int) eAdr.BattTyp)]
        public eBattType BattType { get; set; }

        [ERDEnum((int) eAdr.BacklightMode)]
        public eBacklightMode BacklightMode { get; set; }

        [ERDByte((int) eAdr.BacklightTimeout)]
        public byte BacklightTimeout { get; set; }

        [ERDEnum((int) eAdr.LcdView)]
        public eView LcdView { get; set; }

        [ERDByte((int) eAdr.LcdAccuracy)]
        public byte LcdAccuracy { get; set; }

        [ERDByte((int) eAdr.LcdProbe)]
        public byte LcdProbe { get; set; }

        [ERDByte((int) eAdr.LcdKontrast)]
        public byte LcdKontrast { get; set; }
        
        [ERDEnum((int) eAdr.AwQuickMode)]
        public eAWMode AWMode { get; set; }

        [ERDByte((int) eAdr.DwellTime)]
        public byte DwellTime { get; set; }

        [ERDFloat((int) eAdr.DeltaTQuick)]
        public float DeltaTQuick { get; set; }

        [ERDFloat((int) eAdr.DeltaTAWE)]
        public float DeltaTAWE { get; set; }
        
        [ERDFloat((int) eAdr.DeltaHAWE)]
        public float DeltaHAWE { get; set; }

        [ERDFloat((int) eAdr.DeltaTTrend)]
        public float DeltaTTrend { get; set; }

        [ERDFloat((int) eAdr.PressureConst)]
        public float PressureConst { get; set; }

        [ERDEnum((int) eAdr.Endstufe)]
        public eEndstufe Endstufe { get; set; }

        [ERDEnum((int) eAdr.BeepMode)]
        public eBeepMode BeepMode { get; set; }
        
        //1 byte Reserve
        [ERDBit((int) eAdr.Protection, 0)]
        public bool Protection { get; set; }

        /// <summary>
        /// Eight characters at bytes 248..255.
        /// </summary>
        [ERDString((int) eAdr.Password, 8)]
        public string Password { get; set; }
        
        /// <summary>
        /// Read request for the whole image: HRD followed by start address and byte count as four
        /// hex digits each, which gives "HRD 00400180".
        /// </summary>
        public string ReadCommand
        {
            get
            {
                return string.Format("HRD {0:X4}{1:X4}", START, LENGTH);
            }
        }

        /// <summary>
        /// Expects two hex digits per byte, starting at buffer byte 0, e.g. "0A1F..." gives byte 0
        /// = 0x0A and byte 1 = 0x1F.
        /// </summary>
        public void SetData(string data)
        {
            for (int i = 0; i < LENGTH; i++)
            {
                // A shorter reply stops the loop, so bytes past its end keep their previous values
                // instead of being zeroed; characters past the first 768 are ignored.
                if (data.Length < i * 2 + 2)
                    break;
                string s = data.Substring(i * 2, 2);
                // Convert.ToByte with base 16 throws FormatException on a pair that is not hex,
                // leaving the buffer partly updated.
                _Data[i] = Convert.ToByte(s, 16);
            }

            // Each sub-object copies its own slice out of the freshly filled buffer and parses it;
            // the offsets here and in Data must stay identical.
            Probes[0].SetData(_Data, (int)eAdr.Probe1);
            Probes[1].SetData(_Data, (int)eAdr.Probe2);

            DAC[0].SetData(_Data, (int)eAdr.Out1);
            DAC[1].SetData(_Data, (int)eAdr.Out2);
            DAC[2].SetData(_Data, (int)eAdr.Out3);
            DAC[3].SetData(_Data, (int)eAdr.Out4);

            Relais[0].SetData(_Data, (int)eAdr.Relais1);
            Relais[1].SetData(_Data, (int)eAdr.Relais2);
            Relais[2].SetData(_Data, (int)eAdr.Relais3);
            Relais[3].SetData(_Data, (int)eAdr.Relais4);
            
            // Fills the ERD-attributed properties of this class from the same buffer.
            ERDSerializer.TakeData(this, _Data);
        }

        #endregion

        #region Implementation of IWriteObject

        /// <summary>
        /// Command list that pairs index by index with Data: one HWR per 52-byte line, then a final
        /// TST. With 384 bytes, ceil(384 / 52) = 8, so count is 9 and the array holds eight HWR
        /// followed by TST.
        /// </summary>
        public string[] Commands
        {
            get
            {
                int count = (int)(Math.Ceiling((double)LENGTH / LINELENGTH) + 1);
                var cmd = new string[count];

                for (int i = 0; i < count - 1; i++)
                {
                    cmd[i] = "HWR";
                }
                cmd[count - 1] = "TST";
                return cmd;
            }
        }

        /// <summary>
        /// Builds the write payload: the buffer is refreshed from the current property values, then
        /// printed as hex lines, each prefixed by its device address.
        /// </summary>
        public string[] Data
        {
            get
            {
                // The main-class properties go into the buffer first and the sub-objects then copy
                // in their slices, so every byte range reflects the current settings when the
                // lines are built.
                ERDSerializer.PutData(this, _Data);
                Probes[0].GetData(_Data, (int)eAdr.Probe1);
                Probes[1].GetData(_Data, (int)eAdr.Probe2);
                DAC[0].GetData(_Data, (int)eAdr.Out1);
                DAC[1].GetData(_Data, (int)eAdr.Out2);
                DAC[2].GetData(_Data, (int)eAdr.Out3);
                DAC[3].GetData(_Data, (int)eAdr.Out4);

                Relais[0].GetData(_Data, (int)eAdr.Relais1);
                Relais[1].GetData(_Data, (int)eAdr.Relais2);
                Relais[2].GetData(_Data, (int)eAdr.Relais3);
                Relais[3].GetData(_Data, (int)eAdr.Relais4);
               
                // Same count formula as Commands; the two must agree so each HWR gets its line and
                // TST gets the last entry.
                int count = (int)(Math.Ceiling((double)LENGTH / LINELENGTH) + 1);
                var cmd = new string[count];

                for (int line = 0; line < cmd.Length - 1; line++)
                {
                    string s = string.Format("{0:X4}", START + (line * LINELENGTH));
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int idx = line * LINELENGTH + i;
                        if (idx >= _Data.Length)
                            break;

                        // Each byte becomes two upper-case hex digits appended after the address.
                        s = string.Format("{0}{1:X2}", s, _Data[idx]);
                    }
                    cmd[line] = s;
                }
                // Data for the closing TST command, a fixed entry that does not come from the
                // buffer.
                cmd[count - 1] = "18;";

                return cmd;
            }
        }

        #endregion

        /// <summary>
        /// Creates the zeroed buffer and every sub-object up front, so SetData, Data and the
        /// CalcUnitString getters can index Probes, DAC and Relais straight away.
        /// </summary>
        public HP23Properties()
        {
            _Data = new byte[LENGTH];

            Probes = new ProbeSettings[2];
            for (int i = 0; i < Probes.Length; i++)
            {
                Probes[i] = new ProbeSettings();
            }

            DAC = new OutSettings[4];
            for (int i = 0; i < DAC.Length; i++)
            {
                DAC[i] = new OutSettings();
            }

            Relais = new RelaisSettings[4];
            for (int i = 0; i < Relais.Length; i++)
            {
                Relais[i] = new RelaisSettings();
            }
        }
    }

    /// <summary>
    /// Settings for one relay, held as a 20-byte slice of the main image: alarm triggers in bytes 0
    /// and 1, switch-off behaviour in byte 3, delays at 6 and 8, a time window at 10 and 12, and
    /// weekday bits in byte 14.
    /// </summary>
    public class RelaisSettings
    {
        private static readonly int LENGTH = 20;
        private byte[] _Data;

        internal RelaisSettings()
        {
            _Data = new byte[LENGTH];
        }

        [ERDBit(0x00, 0)]
        public bool OnHumiAlarm1 { get; set; }
        [ERDBit(0x00, 1)]
        public bool OnTempAlarm1 { get; set; }
        [ERDBit(0x00, 2)]
        public bool OnCalcAlarm1 { get; set; }

        [ERDBit(0x01, 0)]
        public bool OnHumiAlarm2 { get; set; }
        [ERDBit(0x01, 1)]
        public bool OnTempAlarm2 { get; set; }
        [ERDBit(0x01, 2)]
        public bool OnCalcAlarm2 { get; set; }

        [ERDBit(0x03, 0)]
        public bool OffAfterTimeout { get; set; }
        [ERDBit(0x03, 1)]
        public bool OffWhenAlarmEnds { get; set; }

        [ERDUShort(6)]
        public ushort OnDelay { get; set; }
        [ERDUShort(8)]
        public ushort Timeout { get; set; }

        [ERDDateTimeUInt16_2000_MIN(10)]
        public DateTime TimeWindowBegin { get; set; }
        [ERDDateTimeUInt16_2000_MIN(12)]
        public DateTime TimeWindowEnd { get; set; }

        /// <summary>
        /// Bits 0..6 of byte 14 select Monday to Sunday; bit 7 turns the time window on.
        /// </summary>
        [ERDBit(0x0E, 0)]
        public bool Monday { get; set; }
        [ERDBit(0x0E, 1)]
        public bool Tuesday { get; set; }
        [ERDBit(0x0E, 2)]
        public bool Wednesday { get; set; }
        [ERDBit(0x0E, 3)]
        public bool Thursday { get; set; }
        [ERDBit(0x0E, 4)]
        public bool Friday { get; set; }
        [ERDBit(0x0E, 5)]
        public bool Saturday { get; set; }
        [ERDBit(0x0E, 6)]
        public bool Sunday { get; set; }
        [ERDBit(0x0E, 7)]
        public bool EnableTimeWindow { get; set; }

        
        /// <summary>
        /// Copies LENGTH bytes from the given offset into its own buffer, then parses them;
        /// Array.Copy throws ArgumentException if offset + 20 runs past the end of the source
        /// array.
        /// </summary>
        internal void SetData(byte[] data, int offset)
        {
            Array.Copy(data, offset, _Data, 0, LENGTH);
            ERDSerializer.TakeData(this, _Data);
        }

        /// <summary>
        /// Reverse of SetData: writes the properties into its own buffer, then copies all 20 bytes
        /// to the given offset in the caller's array, starting from the bytes last read.
        /// </summary>
        internal void GetData(byte[] data, int offset)
        {
            ERDSerializer.PutData(this, _Data);
            Array.Copy(_Data, 0, data, offset, LENGTH);
        }
    }

    /// <summary>
    /// One probe block of 80 bytes, placed by HP23Properties at offsets 4 and 84.
    /// </summary>
    public class ProbeSettings
    {
        private static readonly int LENGTH = 80;
        private byte[] _Data;

        internal ProbeSettings()
        {
            _Data = new byte[LENGTH];
        }
        

        public enum eProbeType : byte
        {
            PROBE_DIGITAL = 0,
            PROBE_ANALOG = 1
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
            CALC_FORMULA_1 = 11,
            CALC_FORMULA_2 = 12
        }

        public enum eProbePower
        {
            PowerVDD = 0,
            Power5V = 1
        }

        /// <summary>
        /// Offsets within the 80-byte block; AlarmEnable follows SetupTime as 3, and Reserve
        /// follows SupplyMode as 71. The floats sit 4 bytes apart, so FixValue2 at 76..79 ends the
        /// block.
        /// </summary>
        private enum eAdr
        {
            ProbeType = 0,
            CalcSelect = 1,
            SetupTime = 2,
            AlarmEnable,
            Alarm1Lo = 4,
            Alarm1Hi = 8,
            Alarm1Hy = 12,
            Alarm2Lo = 16,
            Alarm2Hi = 20,
            Alarm2Hy = 24,
            Alarm3Lo = 28,
            Alarm3Hi = 32,
            Alarm3Hy = 36,
            ULow = 40,
            UHi = 42,
            RangeLow = 44,
            RangeHigh = 48,
            ADCUnit = 52,
            Prefix = 56,
            Description = 58,
            SupplyMode = 70,
            Reserve,
            FixValue1 = 72,
            FixValue2 = 76
        }


        [ERDEnum((int)eAdr.ProbeType)]
        public eProbeType Type { get; set; }

        [ERDEnum((int)eAdr.CalcSelect)]
        public eCalculation Calculation { get; set; }

        [ERDByte((int)eAdr.SetupTime)]
        public byte SetupTime { get; set; }

        /// <summary>
        /// Byte 3 carries the three alarm switches (bits 0..2), the fixed-value switches (bits
        /// 3..5) and IsPressure (bit 6).
        /// </summary>
        [ERDBit((int)eAdr.AlarmEnable, 0)]
        public bool Alarm1Enable { get; set; }
        [ERDBit((int)eAdr.AlarmEnable, 1)]
        public bool Alarm2Enable { get; set; }
        [ERDBit((int)eAdr.AlarmEnable, 2)]
        public bool Alarm3Enable { get; set; }

        [ERDBit((int)eAdr.AlarmEnable, 3)]
        public bool FixValue1Enable { get; set; }
        [ERDBit((int)eAdr.AlarmEnable, 4)]
        public bool FixValue2Enable { get; set; }
        [ERDBit((int)eAdr.AlarmEnable, 5)]
        public bool FixValueIfNoProbe { get; set; }

        [ERDFloat((int)eAdr.Alarm1Lo)]
        public float Alarm1Low { get; set; }
        [ERDFloat((int)eAdr.Alarm1Hi)]
        public float Alarm1Hi { get; set; }
        [ERDFloat((int)eAdr.Alarm1Hy)]
        public float Alarm1Hy { get; set; }

        [ERDFloat((int)eAdr.Alarm2Lo)]
        public float Alarm2Low { get; set; }
        [ERDFloat((int)eAdr.Alarm2Hi)]
        public float Alarm2Hi { get; set; }
        [ERDFloat((int)eAdr.Alarm2Hy)]
        public float Alarm2Hy { get; set; }

        [ERDFloat((int)eAdr.Alarm3Lo)]
        public float Alarm3Low { get; set; }
        [ERDFloat((int)eAdr.Alarm3Hi)]
        public float Alarm3Hi { get; set; }
        [ERDFloat((int)eAdr.Alarm3Hy)]
        public float Alarm3Hy { get; set; }

        /// <summary>
        /// The two 16-bit values at 40 and 42 come before the float range limits at 44 and 48.
        /// </summary>
        [ERDShort((int)eAdr.ULow)]
        public short ULow { get; set; }
        [ERDShort((int)eAdr.UHi)]
        public short UHigh { get; set; }
        [ERDFloat((int)eAdr.RangeLow)]
        public float RangeLow { get; set; }
        [ERDFloat((int)eAdr.RangeHigh)]
        public float RangeHigh { get; set; }

        [ERDString((int)eAdr.ADCUnit, 4)]
        public string AnalogUnit { get; set; }

        [ERDString((int)eAdr.Prefix, 2)]
        public string Prefix { get; set; }

        [ERDBit((int)eAdr.AlarmEnable, 6)]
        public bool IsPressure { get; set; }


        [ERDString((int)eAdr.Description, 12)]
        public string Description { get; set; }

        [ERDEnum((int)eAdr.SupplyMode)]
        public eProbePower ProbePower { get; set; }

        // 1 byte Reserve
        [ERDFloat((int)eAdr.FixValue1)]
        public float FixValue1 { get; set; }
        [ERDFloat((int)eAdr.FixValue2)]
        public float FixValue2 { get; set; }



        /// <summary>
        /// Same slice handling as RelaisSettings.SetData, with 80 bytes.
        /// </summary>
        internal void SetData(byte[] data, int offset)
        {
            Array.Copy(data, offset, _Data, 0, LENGTH);
            ERDSerializer.TakeData(this, _Data);
        }

        internal void GetData(byte[] data, int offset)
        {
            ERDSerializer.PutData(this, _Data);
            Array.Copy(_Data, 0, data, offset, LENGTH);
        }


    }

    /// <summary>
    /// One analog output block of 6 bytes: a data-source selector at byte 0 and two 16-bit limits
    /// at bytes 2 and 4.
    /// </summary>
    public class OutSettings
    {
        private static readonly int LENGTH = 6;
        private byte[] _Data;

        internal OutSettings()
        {
            _Data = new byte[LENGTH];
        }

        public enum eDataSelect : byte
        {
            Unused = 0,
            Humi1 = 1,
            Temp1 = 2,
            Calc1 = 3,
            Humi2 = 4,
            Temp2 = 5,
            Calc2 = 6,
            Humi3 = 7,
            Temp3 = 8,
            Calc3 = 9
        }

        [ERDEnum(0)]
        public eDataSelect Out1Select { get; set; }
        [ERDShort(2)]
        public short Out1Low { get; set; }
        [ERDShort(4)]
        public short Out1Hi { get; set; }

        /// <summary>
        /// Same slice handling as RelaisSettings.SetData, with 6 bytes taken from Out1..Out4.
        /// </summary>
        internal void SetData(byte[] data, int offset)
        {
            Array.Copy(data, offset, _Data, 0, LENGTH);
            ERDSerializer.TakeData(this, _Data);
        }

        internal void GetData(byte[] data, int offset)
        {
            ERDSerializer.PutData(this, _Data);
            Array.Copy(_Data, 0, data, offset, LENGTH);
        }
    }
}
