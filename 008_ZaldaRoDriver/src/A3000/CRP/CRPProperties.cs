/*
 * Keeps a 1024-byte image of a device memory block that starts at address 1024, and exposes each
 * setting in it as a typed property whose attribute gives a byte offset within the block. Reading
 * works by sending ReadCommand and passing the semicolon-separated reply to SetData, which fills
 * the byte buffer and then hands it to ERDSerializer.TakeData with this object. Writing goes the
 * other way: reading Data first calls ERDSerializer.PutData to copy the properties into the same
 * buffer, then cuts it into 32-byte lines that pair index by index with the EWR entries of
 * Commands, closed by a TST entry. The private address enums mirror the offsets used in the
 * attributes, and the public enums are the value sets kept in the enum slots.
 */
using ZaldaRo.Driver.Attributes;
using System;
using System.Xml.Serialization;
using wDevicePortable.Model;

namespace ZaldaRo.Driver.A3000.CRP
{
    /// <summary>
    /// XmlSerializer writes the root element as DeviceProperties and takes only public properties
    /// with public get and set, so ReadCommand, Commands, Data, MAC (private setter) and the _Data
    /// buffer stay out of the XML; the public parameterless constructor it needs is present.
    /// </summary>
    [XmlRoot("DeviceProperties")]
    public class CRPProperties : IReadObject, IWriteObject
    {
        private static readonly int START = 1024;
        /// <summary>
        /// Size of _Data and the byte count requested; the highest mapped slot, 4 bytes at 0x3e2,
        /// ends at 0x3e5, below 0x400.
        /// </summary>
        private static readonly int LENGTH = 1024;
        /// <summary>
        /// Bytes per write line; 1024 / 32 gives exactly 32 full lines, plus one closing entry
        /// makes 33.
        /// </summary>
        private static readonly int LINELENGTH = 32;
        /// <summary>
        /// Offsets within the block of the general device settings; the trailing comments give slot
        /// widths in bytes.
        /// </summary>
        private enum eAdrDevice
        {
            D_Bits1 = 0x00,
            D_Bits2 = 0x01,
            D_Interval = 0x02,  // 2b
            D_LogInterval = 0x04,  // 2b
            D_DiffPrFilter = 0x06,  // 2b
            D_LockState = 0x08,  // 2b
            D_LockPw = 0x0A, // 8b
            D_FDADate = 0x12,  // 4b UInt32
            D_FDA_ID = 0x16, // 4b UInt32
            D_Reserve1 = 0x1e
        };
        /// <summary>
        /// Bit positions inside D_Bits1, matching ERDBit(0x00, 0) and ERDBit(0x00, 1) on
        /// TrendEnable and LoggingEnable.
        /// </summary>
        private enum Device1Bits
        {
            TrendEnable = 0x00, // 1
            LoggingEnable = 0x01, // 2
        };
        /// <summary>
        /// Description text slots lie 12 bytes apart (0x40, 0x4c, 0x58, ...), the same length given
        /// to each ERDString Description property.
        /// </summary>
        private enum eAdrDescriptions
        {
            D_Device = 0x40, // 10 + 2 x 0
            D_DiffPress = 0x4c, // 10 + 2 x 0
            D_Rel1 = 0x58, // 10 + 2 x 0
            D_Rel2 = 0x64, // 10 + 2 x 0
            D_Rel3 = 0x70, // 10 + 2 x 0
            D_Rel4 = 0x7c, // 10 + 2 x 0
            D_Rel5 = 0x88, // 10 + 2 x 0
            D_Rel6 = 0x94, // 10 + 2 x 0
            D_Probe = 0xa0, // 10 + 2 x 0
            D_AIn1 = 0xac, // 10 + 2 x 0
            D_AIn2 = 0xb8, // 10 + 2 x 0
            D_DIn1 = 0xc4, // 10 + 2 x 0
            D_DIn2 = 0xd0, // 10 + 2 x 0
            D_AmbiPressure = 0xdc, // 10 + 2 x 0
            D_Reserve1 = 0xe8,
        };
        /// <summary>
        /// Enum unit slots sit 2 bytes apart, followed by text units: 2 bytes at 0x10e and 4 bytes
        /// each at 0x110 and 0x114, matching the ERDString lengths.
        /// </summary>
        private enum eAdrUnit
        {
            U_Humi = 0x100, // 1b
            U_Temp = 0x102, // 1b
            U_AmbiPress = 0x104, // 1
            U_Enthalpy = 0x106, // 1
            U_ConcVol = 0x108, // 1
            U_ConcWeight = 0x10a, // 1
            U_DiffPress = 0x10c, // 1
            U_HumiStr = 0x10e, // 2b "" 
            U_AIn1 = 0x110, // 4b "" 
            U_AIn2 = 0x114, // 4b "" 
            U_Reserve1 = 0x118,
        };
        /// <summary>
        /// Members take implicit values from 0 in declared order (Unit_F is 1), so reordering or
        /// inserting members changes the number each name stands for.
        /// </summary>
        public enum eHumiUnit { Unit_RH };
        public enum eTempUnit { Unit_C, Unit_F };
        public enum eAmbiPressUnit { Unit_HPA, Unit_InHG, Unit_PSI };
        public enum eEnthalpyUnit { Unit_KJKG, Unit_BTU_LB };
        public enum eConcVolUnit { Unit_G_M3, Unit_GR_FT3 };
        public enum eConcWeightUnit { Unit_G_KG, Unit_GR_LB };
        public enum eDiffPressUnit { Unit_Pa, Unit_inH2O, Unit_PSI, Unit_mBar, Unit_mmHG, Unit_mmH2O, Unit_Torr, Unit_gcm2 };
        /// <summary>
        /// Fixed-value slots: an enable byte, 4-byte floats spaced 4 apart, and the two digital
        /// values in 2-byte slots.
        /// </summary>
        private enum eAdrFix
        {
            F_EnableBits1 = 0x140, // 1
            F_EnableBits2 = 0x141, // 1
            F_DiffPress = 0x142, // 4b
            F_Humi = 0x146, // 4b
            F_Temp = 0x14a, // 4b
            F_AIn1 = 0x14e, // 4b
            F_AIn2 = 0x152, // 4b
            F_DIn1 = 0x156, // 1b
            F_DIn2 = 0x158, // 1b
            F_Calc = 0x15a, // 4b
            F_Reserve1 = 0x15a, // 4b
        };
        /// <summary>
        /// Bit positions in F_EnableBits1 at 0x140, bit 0 for DP through bit 7 for Calc, as used by
        /// the FixValue...Enable properties.
        /// </summary>
        private enum FixValue1Bits
        {
            EnableDP = 0x00,
            EnableHumi = 0x01,
            EnableTemp = 0x02,
            EnableAIn1 = 0x03,
            EnableAIn2 = 0x04,
            EnableDIn1 = 0x05,
            EnableDIn2 = 0x06,
            EnableCalc = 0x07,
        };
        /// <summary>
        /// Base offsets of four 8-byte output blocks, followed by four 2-byte load-resistor slots.
        /// </summary>
        private enum eAdrOut
        {
            O_DAC1 = 0x180,  // 16b x4 
            O_DAC2 = 0x188,
            O_DAC3 = 0x190,
            O_DAC4 = 0x198,
            O_DAC1_LoadRes = 0x1a0,  // 2 x 4
            O_DAC2_LoadRes = 0x1a2,  // 2 x 4
            O_DAC3_LoadRes = 0x1a4,  // 2 x 4
            O_DAC4_LoadRes = 0x1a6,  // 2 x 4
        };
        /// <summary>
        /// Offsets inside one output block, added to its base: output 2 at 0x188 plus O_ScaleLo
        /// 0x04 gives 0x18c, the offset of Out2Low.
        /// </summary>
        private enum eAdrOut2
        {
            O_Select = 0x00, //1
            O_Range = 0x02, // 1
            O_ScaleLo = 0x04, // 16
            O_ScaleHi = 0x06, // 16
        };
        /// <summary>
        /// Display slots: a flag byte, 2-byte row selectors, 2-byte colours and the brightness
        /// slot.
        /// </summary>
        private enum eAdrDisp
        {
            D_Bits1 = 0x01c0, // 1b
            D_Bits2 = 0x01c1,
            D_Row1 = 0x01c2,  // 1b
            D_Row2 = 0x01c4,  // 1b
            D_Row3 = 0x01c6,  // 1b
            D_Row4 = 0x01c8,  // 1b
            D_Row51 = 0x01ca,  // 1b
            D_Row52 = 0x01cc,  // 1b
            D_PixCol = 0x01d2,  // 2b
            D_PixColAlarm = 0x01d4,  // 2b 
            D_BackColor = 0x01da, // 2b
            D_Dimm = 0x01dc,  // 1b
            D_Reserve1 = 0x01de,
        };
        /// <summary>
        /// Bit 0 of D_Bits1 at 0x1c0, used by DisplayAlarmBlink.
        /// </summary>
        private enum Disp1Bits
        {
            Blink = 0x00,
        }
        /// <summary>
        /// Sel123 serves rows 1 to 3, Sel4 row 4 and Sel5 both row-5 slots; in Sel4 and Sel5, None
        /// is value 0.
        /// </summary>
        public enum eDisplaySel123 { DiffPressure, Humi, Temp };
        public enum eDisplaySel4 { None, Calc, AnalogIn1, AnalogIn2 };
        public enum eDisplaySel5 { None, DigitalIn1, DigitalIn2, AmbientPressure };
        /// <summary>
        /// Unused is 0, then a Low/High pair per source in the same order as Alarm1Bits, so
        /// AlarmTempHigh is 6.
        /// </summary>
        public enum eRelaisSource
        {
            Unused, AlarmDiffPressLow, AlarmDiffPressHigh, AlarmHumiLow, AlarmHumiHigh, AlarmTempLow,
            AlarmTempHigh, AlarmCalcLow, AlarmCalcHigh, AlarmAIn1Low, AlarmAIn1High, AlarmAIn2Low, AlarmAIn2High,
            AlarmDIn1Low, AlarmDIn1High, AlarmDIn2Low, AlarmDIn2High
        };
        /// <summary>
        /// Valve settings; the flags named in Valves1Bits are bits of V_Bits1 at 0x3e0.
        /// </summary>
        private enum eAdrValves
        {
            V_Bits1 = 0x03e0, // 1
            V_Bits2 = 0x03e1, // 1
            V_ZAdjRep = 0x03e2, // 2
            V_Reserve1 = 0x03e8, // x 4
        };
        private enum Valves1Bits
        {
            EnableZeroAdjust = 0x00,
            EnableCalibration = 0x01,
        }
        /// <summary>
        /// Switch settings; the 8-byte lock password at 0x3b8 has the same width as the device
        /// password at 0x0a.
        /// </summary>
        private enum eAdrSwitches
        {
            S_Bits1 = 0x03b0,  // 1b
            S_Bits2 = 0x03b1,  // 1b
            S_Lock = 0x03b6,  // 1b
            S_LockPw = 0x03b8,  // 8b
            S_Reserve1 = 0x03c0,
        };
        private enum Switchtes1Bits
        {
            EnableCleaning = 0x00,
            EnableDelay = 0x01,
        };
        /// <summary>
        /// Base offsets of six 8-byte relay blocks whose inner layout is given by eAdrRelais2.
        /// </summary>
        private enum eAdrRelais
        {
            R_Relais1 = 0x0280,  // 8b x 6
            R_Relais2 = 0x0288,
            R_Relais3 = 0x0290,
            R_Relais4 = 0x0298,
            R_Relais5 = 0x02a0,
            R_Relais6 = 0x02a8,
            R_Reserve1 = 0x02aa,
        };
        /// <summary>
        /// Relay 3 at 0x290 plus R2_OnDelay 0x04 gives 0x294, the offset of Relais3AlarmOnDelay.
        /// </summary>
        private enum eAdrRelais2
        {
            R2_Cfg = 0x00, // 1
            R2_OffFlags = 0x02, // 1
            R2_OnDelay = 0x04, // 2b
            R2_AlarmTimeout = 0x06, // 2b
        };
        /// <summary>
        /// Bit positions in each relay's R2_OffFlags byte, for example 0x282 for relay 1.
        /// </summary>
        private enum RelaisBits
        {
            EndOfAlarm = 0x00,
            AfterMaxTime = 0x01,
        };
        /// <summary>
        /// After two flag bytes, each analog channel (DP, Humi, Temp, Calc, AIn1, AIn2) has a
        /// Low/Hi/Hy triplet of 4-byte floats, 12 bytes per channel, so Humi starts at 0x222 + 12 =
        /// 0x22e.
        /// </summary>
        private enum eAdrAlarm
        {
            A_Bits1 = 0x220, // 1
            A_Bits2 = 0x221, // 1
            A_DiffPressLow = 0x222, // 4b
            A_DiffPressHi = 0x226, // 4b
            A_DiffPressHy = 0x22a, // 4b
            A_HumiLow = 0x22e, // 4b
            A_HumiHi = 0x232, // 4b
            A_HumiHy = 0x236, // 4b
            A_TempLow = 0x23a, // 4b
            A_TempHi = 0x23e, // 4b
            A_TempHy = 0x242, // 4b
            A_CalcLow = 0x246, // 4b
            A_CalcHi = 0x24a, // 4b
            A_CalcHy = 0x24e, // 4b
            A_AIn1Low = 0x252, // 4b
            A_AIn1Hi = 0x256, // 4b
            A_AIn1Hy = 0x25a, // 4b
            A_AIn2Low = 0x25e, // 4b
            A_AIn2Hi = 0x262, // 4b
            A_AIn2Hy = 0x266, // 4b
            A_DIn1 = 0x26a, // 1
            A_DIn2 = 0x26c, // 1
            A_Reserve1 = 0x26e,
        };
        /// <summary>
        /// Bit positions in A_Bits1 at 0x220, one enable bit per alarm channel.
        /// </summary>
        private enum Alarm1Bits
        {
            DiffPressureEnable = 0x00,
            HumiEnable = 0x01,
            TempEnable = 0x02,
            CalcEnable = 0x03,
            AnalogIn1Enable = 0x04,
            AnalogIn2Enable = 0x05,
            DigitalIn1Enable = 0x06,
            DigitalIn2Enable = 0x07,
        };
        /// <summary>
        /// Analog input slots: a flag byte, two type selectors, then four 16-bit range/scale values
        /// per input.
        /// </summary>
        private enum eAdrAnalogIn
        {
            A_Bits1 = 0x02c0, // 1
            A_Bits2 = 0x02c1, // 1
            A_AIn1Select = 0x02c2, // 1
            A_AIn2Select = 0x02c4, // 1
            A_AIn1RangeLo = 0x02c6, // 2b
            A_AIn1RangeHigh = 0x02c8, // 2b
            A_AIn1ScaleLo = 0x02ca, // 2b
            A_AIn1ScaleHi = 0x02cc, // 2b
            A_AIn2RangeLo = 0x02ce, // 2b
            A_AIn2RangeHigh = 0x02d0, // 2b
            A_AIn2ScaleLo = 0x02d2, // 2b
            A_AIn2ScaleHi = 0x02d4, // 2b
            A_Reserver1 = 0x02d6,
        };
        /// <summary>
        /// Bit positions in the analog-input flag byte at 0x2c0.
        /// </summary>
        private enum Analog1Bits
        {
            Input1AutoUnit = 0x00,
            Input2AutoUnit = 0x01,
        };
        /// <summary>
        /// Byte-backed output range values 0 to 4, kept in the OutNRange properties.
        /// </summary>
        public enum eEndstufe : byte
        {
            Endstufe0_1V, Endstufe0_5V, Endstufe0_10V, Endstufe0_20mA, Endstufe4_20mA
        };
        /// <summary>
        /// Byte-backed source choice for each output; Unused is 0.
        /// </summary>
        public enum eDataSelect : byte
        {
            Unused, DiffPressure, Humi, Temp, Calc, AnalogInput1, AnalogInput2, DigitalInput1, DigitalInput2
        };
        public enum eAnalogIn { Voltage, Current };
        /// <summary>
        /// Value kept at 0x200 through Calculation; members count from 0 in declared order.
        /// </summary>
        public enum eCalculation
        {
            CALC_DEWPOINT_DP,
            CALC_FROSTPOINT_FP,
            CALC_WETBULB_Tw,
            CALC_ENTHALPY_H,
            CALC_VAPOR_CONC_Dv,
            CALC_SPEC_HUMI_Q,
            CALC_MIXING_RATIO_R,
            CALC_CONC_AT_SAT_Dvs,
            CALC_PARTIAL_PR_E,
            CALC_SATURATION_PR_Ew
        };
        private enum eAdrCalculation
        {
            C_CalcType = 0x200,
            C_Reserve1 = 0x202,
        };
        /// <summary>
        /// Four 20-byte description texts, each 0x14 after the previous one: 0x2e2 + 0x14 = 0x2f6.
        /// </summary>
        private enum eAdrDigitalIn
        {
            D_Bits1 = 0x02e0,
            D_Bits2 = 0x02e1,
            D_DIn1DescriptLo = 0x2e2, /* 20   - with spaces DEVICE, DEWPOINT, ALARM  */
            D_DIn1DescriptHi = 0x2f6,
            D_DIn2DescriptLo = 0x30a,
            D_DIn2DescriptHi = 0x31e,
            D_Reserve1 = 0x332,
        };
        /// <summary>
        /// Network texts: MAC 17 bytes, then IP, subnet and gateway 16 bytes each at 0x10 spacing.
        /// </summary>
        private enum eAdrEthernet
        {
            D_Bits1 = 0x0340,
            D_Bits2 = 0x0341,
            D_MAC = 0x342, /* 17 - like 00:30:BC:FF:12:01 */
            D_IP = 0x354, /* 16 - IP-Adress */
            D_SUB = 0x364, /* 16 - SUBNET */
            D_GATE = 0x374, /* 16 - GATEWAY */
            D_Reserve1 = 0x384,
        };
        /// <summary>
        /// Bit 0 of the byte at 0x340, used by DHCP.
        /// </summary>
        private enum Ethernet1Bits
        {
            DHCPEnable = 0x00,
        };
        /// <summary>
        /// Kept at 0x3a2 through ModbusMode; WordSwap is 0 and NoChange is 3.
        /// </summary>
        public enum eModbusMode { WordSwap, ByteSwap, ByteWordSwap, NoChange };
        /// <summary>
        /// BL100 is 0 and BL20 is 8; kept at 0x1dc through BacklightBrightness.
        /// </summary>
        public enum eDisplayDim
        {
            BL100,
            BL90,
            BL80,
            BL70,
            BL60,
            BL50,
            BL40,
            BL30,
            BL20,
        };
        /// <summary>
        /// RS485 slots: bus address at 0x3a0 and Modbus mode at 0x3a2.
        /// </summary>
        private enum eAdrRS485
        {
            R_Addr = 0x03a0,
            R_ModBusMode = 0x03a2,
            R_Reserve1 = 0x03a4,
        };
        private enum RS1Bits
        {
            EnableRS485 = 0x00,
        };
        /// <summary>
        /// The one buffer shared by SetData and Data, always LENGTH bytes long; it persists between
        /// calls, so a shorter reply leaves later bytes as they were (zeros on a new object), and
        /// Data starts from whatever the last read left in it.
        /// </summary>
        private byte[] _Data;
        /// <summary>
        /// The buffer starts zeroed; the properties keep their C# defaults (false, 0, null strings,
        /// first enum member) until SetData runs.
        /// </summary>
        public CRPProperties()
        {
            _Data = new byte[LENGTH];
        }
        public string ReadCommand
        {
            // Yields "ERD 0;01024;1024;"; "00000" pads START to five digits and "000" pads LENGTH
            // to at least three, so 1024 prints in full.
            get { return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }
        public void SetData(string data)
        {
            // RemoveEmptyEntries drops the empty pieces left by a trailing or doubled semicolon,
            // so "12;0;255;" yields three tokens.
            String[] d = data.Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < d.Length; i++)
            {
                // Tokens beyond 1024 are ignored, and a shorter reply overwrites only the leading
                // bytes.
                if (_Data.Length <= i)
                    break;
                // byte.Parse throws on any token that is not an integer from 0 to 255, such as
                // "256", leaving the buffer partly overwritten and TakeData uncalled.
                _Data[i] = byte.Parse(d[i]);
            }
            // Runs only after the loop, so the properties are taken from the whole buffer at once.
            ERDSerializer.TakeData(this, _Data);
        }
        public string[] Commands
        {
            get
            {
                // ceil(1024 / 32) + 1 = 33 entries, 32 EWR and a final TST; Data uses the same
                // formula, so both arrays stay the same length and any change to it must be made
                // in both.
                int length = (int)Math.Ceiling(LENGTH / (double)LINELENGTH) + 1;
                string[] cmds = new string[length];
                for (int i = 0; i < length - 1; i++)
                {
                    cmds[i] = "EWR";
                }
                cmds[length - 1] = "TST";
                return cmds;
            }
        }
        public string[] Data
        {
            get
            {
                // Copies the current property values into _Data before the lines are built;
                // reading this property therefore changes the buffer, and without this step
                // property edits would not reach the output.
                ERDSerializer.PutData(this, _Data);
                int length = (int)Math.Ceiling(LENGTH / (double)LINELENGTH) + 1;
                string[] lines = new string[length];
                for (int i = 0; i < lines.Length - 1; i++)
                {
                    string line = string.Format("0;{0:00000};", START + i * LINELENGTH);
                    for (int n = 0; n < LINELENGTH; n++)
                    {
                        int pos = (i * LINELENGTH + n);
                        // This only matters when LENGTH is not a multiple of LINELENGTH: a LENGTH
                        // of 1000 would give 32 lines, the last holding 8 bytes; at 1024 every
                        // line is full.
                        if (pos >= _Data.Length)
                            break;
                        // Each byte is written as three decimal digits and a semicolon (5 becomes
                        // "005;"), so a full line has 8 + 32 × 4 = 136 characters.
                        line = string.Format("{0}{1:000};", line, _Data[pos]);
                    }
                    lines[i] = line;
                }
                // The closing entry, paired with the TST entry in Commands.
                lines[length - 1] = "1;0;0";
                return lines;
            }
        }
        /// <summary>
        /// Both flags share byte 0x00 as bits 0 and 1, the slot that eAdrDevice calls D_Bits1.
        /// </summary>
        [ERDBit(0x00, 0)]
        public bool TrendEnable { get; set; }
        [ERDBit(0x00, 1)]
        public bool LoggingEnable { get; set; }
        [ERDUShort(0x02)]
        public UInt16 MeasureIntervall { get; set; }
        [ERDUShort(0x04)]
        public UInt16 LogIntervall { get; set; }
        [ERDUShort(0x06)]
        public UInt16 DPressureFilter { get; set; }
        [ERDBit(0x08, 0)]
        public bool Protection { get; set; }
        /// <summary>
        /// 8-byte text at 0x0a, the D_LockPw slot.
        /// </summary>
        [ERDString(0x0a, 8)]
        public String Password { get; set; }
        [ERDInt(0x16)]
        public int FDA_ID { get; set; }
        [ERDDateTimeUInt32_2000_5S(0x12)] // 0x12
        public DateTime FDADate { get; set; }
        /// <summary>
        /// Offset 64 is 0x40, the D_Device slot.
        /// </summary>
        [ERDString(64, 12)]
        public String Description { get; set; }
        [ERDString(0x4c, 12)]
        public String DescriptionPressure { get; set; }
        [ERDString(0x58, 12)]
        public String DescriptionRelay1 { get; set; }
        [ERDString(0x64, 12)]
        public String DescriptionRelay2 { get; set; }
        [ERDString(0x70, 12)]
        public String DescriptionRelay3 { get; set; }
        [ERDString(0x7c, 12)]
        public String DescriptionRelay4 { get; set; }
        [ERDString(0x88, 12)]
        public String DescriptionRelay5 { get; set; }
        [ERDString(0x94, 12)]
        public String DescriptionRelay6 { get; set; }
        /// <summary>
        /// Kept in the slot eAdrDescriptions calls D_Probe (0xa0).
        /// </summary>
        [ERDString(0xa0, 12)]
        public String DescriptionHC2 { get; set; }
        [ERDString(0xac, 12)]
        public String DescriptionAnalogIn1 { get; set; }
        [ERDString(0xb8, 12)]
        public String DescriptionAnalogIn2 { get; set; }
        [ERDString(0xc4, 12)]
        public String DescriptionDigitalIn1 { get; set; }
        [ERDString(0xd0, 12)]
        public String DescriptionDigitalIn2 { get; set; }
        [ERDString(0xdc, 12)]
        public String DescriptionAmbientPressure { get; set; }
        [ERDEnum(0x100)]
        public eHumiUnit UnitHumi { get; set; }
        [ERDEnum(0x102)]
        public eTempUnit UnitTemp { get; set; }
        [ERDEnum(0x104)]
        public eAmbiPressUnit UnitAmbiPressure { get; set; }
        [ERDEnum(0x106)]
        public eEnthalpyUnit UnitEnthalpy { get; set; }
        [ERDEnum(0x108)]
        public eConcVolUnit UnitConcentration1 { get; set; }
        [ERDEnum(0x10a)]
        public eConcWeightUnit UnitConcentration2 { get; set; }
        [ERDEnum(0x10c)]
        public eDiffPressUnit UnitDiffPressure { get; set; }
        /// <summary>
        /// 2-byte text at 0x10e; the two analog unit texts that follow take 4 bytes each.
        /// </summary>
        [ERDString(0x10e, 2)]
        public String UnitHumiString { get; set; }
        [ERDString(0x110, 4)]
        public String UnitAnalogIn1 { get; set; }
        [ERDString(0x114, 4)]
        public String UnitAnalogIn2 { get; set; }

        /// <summary>
        /// All eight enable flags share the byte at 0x140, one bit each, in FixValue1Bits order.
        /// </summary>
        [ERDBit(0x0140, 0)]
        public bool FixValueDPEnable { get; set; }
        [ERDBit(0x0140, 1)]
        public bool FixValueHumiEnable { get; set; }
        [ERDBit(0x0140, 2)]
        public bool FixValueTempEnable { get; set; }
        [ERDBit(0x0140, 3)]
        public bool FixValueAnalogIn1Enable { get; set; }
        [ERDBit(0x0140, 4)]
        public bool FixValueAnalogIn2Enable { get; set; }
        [ERDBit(0x0140, 5)]
        public bool FixValueDigitalIn1Enable { get; set; }
        [ERDBit(0x0140, 6)]
        public bool FixValueDigitalIn2Enable { get; set; }
        [ERDBit(0x0140, 7)]
        public bool FixValueCalcEnable { get; set; }
        /// <summary>
        /// 4-byte floats at 0x142 to 0x152 spaced 4 apart; FixValueCalc follows at 0x15a.
        /// </summary>
        [ERDFloat(0x142)]
        public float FixValueDP { get; set; }
        [ERDFloat(0x146)]
        public float FixValueHumi { get; set; }
        [ERDFloat(0x14a)]
        public float FixValueTemp { get; set; }
        [ERDFloat(0x14e)]
        public float FixValueAnalogIn1 { get; set; }
        [ERDFloat(0x152)]
        public float FixValueAnalogIn2 { get; set; }
        /// <summary>
        /// The digital fixed values use bit 0 of their own bytes, 0x156 and 0x158, not the enable
        /// byte.
        /// </summary>
        [ERDBit(0x156, 0)]
        public bool FixValueDigitalIn1 { get; set; }
        [ERDBit(0x158, 0)]
        public bool FixValueDigitalIn2 { get; set; }
        [ERDFloat(0x15a)]
        public float FixValueCalc { get; set; }

        /// <summary>
        /// Output 1 block at 0x180 laid out by eAdrOut2 (select, range, low, high); outputs 2 to 4
        /// repeat it 8, 16 and 24 bytes higher.
        /// </summary>
        [ERDEnum(0x180)]
        public eDataSelect Out1Select { get; set; }
        [ERDEnum(0x182)]
        public eEndstufe Out1Range { get; set; }
        /// <summary>
        /// Low and high scale values are signed 16-bit.
        /// </summary>
        [ERDShort(0x184)]
        public Int16 Out1Low { get; set; }
        [ERDShort(0x186)]
        public Int16 Out1Hi { get; set; }

        [ERDEnum(0x188)]
        public eDataSelect Out2Select { get; set; }
        [ERDEnum(0x18a)]
        public eEndstufe Out2Range { get; set; }
        [ERDShort(0x18c)]
        public Int16 Out2Low { get; set; }
        [ERDShort(0x18e)]
        public Int16 Out2Hi { get; set; }

        [ERDEnum(0x190)]
        public eDataSelect Out3Select { get; set; }
        [ERDEnum(0x192)]
        public eEndstufe Out3Range { get; set; }
        [ERDShort(0x194)]
        public Int16 Out3Low { get; set; }
        [ERDShort(0x196)]
        public Int16 Out3Hi { get; set; }

        [ERDEnum(0x198)]
        public eDataSelect Out4Select { get; set; }
        [ERDEnum(0x19a)]
        public eEndstufe Out4Range { get; set; }
        [ERDShort(0x19c)]
        public Int16 Out4Low { get; set; }
        [ERDShort(0x19e)]
        public Int16 Out4Hi { get; set; }

        /// <summary>
        /// Four unsigned 16-bit load-resistor values spaced 2 apart, after the output blocks.
        /// </summary>
        [ERDUShort(0x1a0)]
        public UInt16 Out1LoadResistor { get; set; }
        [ERDUShort(0x1a2)]
        public UInt16 Out2LoadResistor { get; set; }
        [ERDUShort(0x1a4)]
        public UInt16 Out3LoadResistor { get; set; }
        [ERDUShort(0x1a6)]
        public UInt16 Out4LoadResistor { get; set; }

        [ERDBit(0x01c0, 0)]
        public bool DisplayAlarmBlink { get; set; }
        /// <summary>
        /// Row selectors sit 2 bytes apart, from 0x1c2 to 0x1cc.
        /// </summary>
        [ERDEnum(0x1c2)]
        public eDisplaySel123 DisplayRow1 { get; set; }
        [ERDEnum(0x1c4)]
        public eDisplaySel123 DisplayRow2 { get; set; }
        [ERDEnum(0x1c6)]
        public eDisplaySel123 DisplayRow3 { get; set; }
        [ERDEnum(0x1c8)]
        public eDisplaySel4 DisplayRow4 { get; set; }
        [ERDEnum(0x1ca)]
        public eDisplaySel5 DisplayRow51 { get; set; }
        [ERDEnum(0x1cc)]
        public eDisplaySel5 DisplayRow52 { get; set; }

        /// <summary>
        /// Each colour fills a 2-byte slot.
        /// </summary>
        [ERDUShortColor(0x1d2)]
        public Color PixelColor { get; set; }
        [ERDUShortColor(0x1d4)]
        public Color PixelColorAlarm { get; set; }
        [ERDUShortColor(0x01da)]
        public Color BackgroundColor { get; set; }
        [ERDEnum(0x01dc)]
        public eDisplayDim BacklightBrightness { get; set; }
        [ERDEnum(0x200)]
        public eCalculation Calculation { get; set; }

        /// <summary>
        /// Alarm enable flags share the byte at 0x220 as bits 0 to 7, in Alarm1Bits order.
        /// </summary>
        [ERDBit(0x220, 0)]
        public bool AlarmDPEnable { get; set; }
        [ERDBit(0x220, 1)]
        public bool AlarmHumiEnable { get; set; }
        [ERDBit(0x220, 2)]
        public bool AlarmTempEnable { get; set; }
        [ERDBit(0x220, 3)]
        public bool AlarmCalcEnable { get; set; }
        [ERDBit(0x220, 4)]
        public bool AlarmAnalogIn1Enable { get; set; }
        [ERDBit(0x220, 5)]
        public bool AlarmAnalogIn2Enable { get; set; }
        [ERDBit(0x220, 6)]
        public bool AlarmDigitalIn1Enable { get; set; }
        [ERDBit(0x220, 7)]
        public bool AlarmDigitalIn2Enable { get; set; }

        /// <summary>
        /// Low, high and hysteresis thresholds as 4-byte floats, three per channel.
        /// </summary>
        [ERDFloat(0x222)]
        public float AlarmDPLow { get; set; }
        [ERDFloat(0x226)]
        public float AlarmDPHi { get; set; }
        [ERDFloat(0x22a)]
        public float AlarmDPHy { get; set; }
        [ERDFloat(0x22e)]
        public float AlarmHumiLow { get; set; }
        [ERDFloat(0x232)]
        public float AlarmHumiHi { get; set; }
        [ERDFloat(0x236)]
        public float AlarmHumiHy { get; set; }
        [ERDFloat(0x23a)]
        public float AlarmTempLow { get; set; }
        [ERDFloat(0x23e)]
        public float AlarmTempHi { get; set; }
        [ERDFloat(0x242)]
        public float AlarmTempHy { get; set; }
        [ERDFloat(0x246)]
        public float AlarmCalcLow { get; set; }
        [ERDFloat(0x24a)]
        public float AlarmCalcHi { get; set; }
        [ERDFloat(0x24e)]
        public float AlarmCalcHy { get; set; }
        [ERDFloat(0x252)]
        public float AlarmAnalogIn1Low { get; set; }
        [ERDFloat(0x256)]
        public float AlarmAnalogIn1Hi { get; set; }
        [ERDFloat(0x25a)]
        public float AlarmAnalogIn1Hy { get; set; }
        [ERDFloat(0x25e)]
        public float AlarmAnalogIn2Low { get; set; }
        [ERDFloat(0x262)]
        public float AlarmAnalogIn2Hi { get; set; }
        [ERDFloat(0x266)]
        public float AlarmAnalogIn2Hy { get; set; }
        /// <summary>
        /// The digital alarm states use bit 0 of the bytes at 0x26A and 0x26c.
        /// </summary>
        [ERDBit(0x26A, 0)]
        public bool AlarmDigitalIn1 { get; set; }
        [ERDBit(0x26c, 0)]
        public bool AlarmDigitalIn2 { get; set; }

        /// <summary>
        /// Relay 1 block at 0x280: source, off flags at +2, on-delay at +4 and timeout at +6, as in
        /// eAdrRelais2.
        /// </summary>
        [ERDEnum(0x280)]
        public eRelaisSource Relais1AlarmSource { get; set; }
        [ERDBit(0x282, 0)]
        public bool Relais1OffEndOfAlarm { get; set; }
        [ERDBit(0x282, 1)]
        public bool Relais1OffAfterMaxTime { get; set; }
        [ERDUShort(0x284)]
        public UInt16 Relais1AlarmOnDelay { get; set; }
        [ERDUShort(0x286)]
        public UInt16 Relais1AlarmTimeout { get; set; }

        [ERDEnum(0x288)]
        public eRelaisSource Relais2AlarmSource { get; set; }
        [ERDBit(0x28A, 0)]
        public bool Relais2OffEndOfAlarm { get; set; }
        [ERDBit(0x28A, 1)]
        public bool Relais2OffAfterMaxTime { get; set; }
        [ERDUShort(0x28c)]
        public UInt16 Relais2AlarmOnDelay { get; set; }
        [ERDUShort(0x28e)]
        public UInt16 Relais2AlarmTimeout { get; set; }

        [ERDEnum(0x290)]
        public eRelaisSource Relais3AlarmSource { get; set; }
        [ERDBit(0x292, 0)]
        public bool Relais3OffEndOfAlarm { get; set; }
        [ERDBit(0x292, 1)]
        public bool Relais3OffAfterMaxTime { get; set; }
        [ERDUShort(0x294)]
        public UInt16 Relais3AlarmOnDelay { get; set; }
        [ERDUShort(0x296)]
        public UInt16 Relais3AlarmTimeout { get; set; }

        [ERDEnum(0x298)]
        public eRelaisSource Relais4AlarmSource { get; set; }
        [ERDBit(0x29A, 0)]
        public bool Relais4OffEndOfAlarm { get; set; }
        [ERDBit(0x29A, 1)]
        public bool Relais4OffAfterMaxTime { get; set; }
        [ERDUShort(0x29c)]
        public UInt16 Relais4AlarmOnDelay { get; set; }
        [ERDUShort(0x29e)]
        public UInt16 Relais4AlarmTimeout { get; set; }

        [ERDEnum(0x2a0)]
        public eRelaisSource Relais5AlarmSource { get; set; }
        [ERDBit(0x2A2, 0)]
        public bool Relais5OffEndOfAlarm { get; set; }
        [ERDBit(0x2A2, 1)]
        public bool Relais5OffAfterMaxTime { get; set; }
        [ERDUShort(0x2a4)]
        public UInt16 Relais5AlarmOnDelay { get; set; }
        [ERDUShort(0x2a6)]
        public UInt16 Relais5AlarmTimeout { get; set; }

        [ERDEnum(0x2a8)]
        public eRelaisSource Relais6AlarmSource { get; set; }
        /// <summary>
        /// Relay 6 flags are at 0x2a8 + 0x02 = 0x2AA.
        /// </summary>
        [ERDBit(0x2AA, 0)]
        public bool Relais6OffEndOfAlarm { get; set; }
        [ERDBit(0x2AA, 1)]
        public bool Relais6OffAfterMaxTime { get; set; }
        [ERDUShort(0x2ac)]
        public UInt16 Relais6AlarmOnDelay { get; set; }
        [ERDUShort(0x2ae)]
        public UInt16 Relais6AlarmTimeout { get; set; }

        /// <summary>
        /// Both auto-unit flags share the byte at 0x2c0 as bits 0 and 1.
        /// </summary>
        [ERDBit(0x02c0, 0)]
        public Boolean AnalogIn1AutoUnit { get; set; }
        [ERDBit(0x02c0, 1)]
        public Boolean AnalogIn2AutoUnit { get; set; }
        [ERDEnum(0x02c2)]
        public eAnalogIn AnalogIn1Type { get; set; }
        [ERDEnum(0x02c4)]
        public eAnalogIn AnalogIn2Type { get; set; }
        /// <summary>
        /// Range and scale values are signed 16-bit; input 2's group starts 8 bytes after input 1's
        /// (0x2c6 to 0x2ce).
        /// </summary>
        [ERDShort(0x02c6)]
        public Int16 AnalogIn1RangeLow { get; set; }
        [ERDShort(0x02c8)]
        public Int16 AnalogIn1RangeHigh { get; set; }
        [ERDShort(0x02ca)]
        public Int16 AnalogIn1ScaleLow { get; set; }
        [ERDShort(0x02cc)]
        public Int16 AnalogIn1ScaleHigh { get; set; }
        [ERDShort(0x02ce)]
        public Int16 AnalogIn2RangeLow { get; set; }
        [ERDShort(0x02d0)]
        public Int16 AnalogIn2RangeHigh { get; set; }
        [ERDShort(0x02d2)]
        public Int16 AnalogIn2ScaleLow { get; set; }
        [ERDShort(0x02d4)]
        public Int16 AnalogIn2ScaleHigh { get; set; }

        /// <summary>
        /// Each digital input has a low and a high text of 20 bytes.
        /// </summary>
        [ERDString(0x2e2, 20)]
        public String DescriptionDigitalIn1Low { get; set; }
        [ERDString(0x2f6, 20)]
        public String DescriptionDigitalIn1High { get; set; }
        [ERDString(0x30a, 20)]
        public String DescriptionDigitalIn2Low { get; set; }
        [ERDString(0x31e, 20)]
        public String DescriptionDigitalIn2High { get; set; }

        [ERDBit(0x0340, 0)]
        public bool DHCP { get; set; }
        /// <summary>
        /// The private setter lets outside code read the MAC text but not assign it.
        /// </summary>
        [ERDString(0x0342, 17)]
        public string MAC { get; private set; }
        [ERDString(0x0354, 16)]
        public string IP { get; set; }
        [ERDString(0x0364, 16)]
        public string Subnet { get; set; }
        [ERDString(0x0374, 16)]
        public string Gateway { get; set; }

        /// <summary>
        /// The unsigned 16-bit bus address, followed by the Modbus mode enum at 0x3a2.
        /// </summary>
        [ERDUShort(0x03a0)]
        public UInt16 RS485Address { get; set; }
        [ERDEnum(0x03a2)]
        public CRPProperties.eModbusMode ModbusMode { get; set; }

        [ERDBit(0x03b0, 0)]
        public bool EnableSwitchCleaning { get; set; }
        [ERDBit(0x03b0, 1)]
        public bool EnableSwitchDelay { get; set; }
        /// <summary>
        /// The lock flag is bit 0 at 0x3b6, and the lock password is 8 bytes at 0x3b8.
        /// </summary>
        [ERDBit(0x03b6, 0)]
        public bool SwitchLockState { get; set; }
        [ERDString(0x03b8, 8)]
        public String SwitchLockPassword { get; set; }

        [ERDBit(0x03e0, 0)]
        public bool ValvesEnableZeroAdjust { get; set; }
        [ERDBit(0x03e0, 1)]
        public bool ValvesEnableCalibration { get; set; }
        /// <summary>
        /// An unsigned 4-byte value at 0x3e2, the highest mapped slot; it ends at 0x3e5, inside the
        /// 1024-byte buffer.
        /// </summary>
        [ERDUInt(0x03e2)]
        public UInt32 ValvesZeroAdjustRepeatTime { get; set; }
    }
}
