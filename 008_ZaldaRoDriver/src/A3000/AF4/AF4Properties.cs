/*
 * Mirrors a 1024-byte block of device memory, starting at device address 1024, as typed properties
 * that can also be saved as XML. For reading, ReadCommand builds the request and SetData parses
 * the semicolon-separated byte list into a private buffer, which it hands to
 * ERDSerializer.TakeData along with this object. Each property carries an ERD attribute whose
 * first number matches an offset listed in one of the private eAdr enums. For writing, the Data
 * getter lets ERDSerializer.PutData copy the properties into that same buffer and then splits it
 * into 32-byte lines addressed from 1024. Commands returns a list of command names of equal
 * length, so entry k of one belongs with entry k of the other.
 */
using ZaldaRo.Driver.Attributes;
using System;
using System.Linq;
using System.Xml.Serialization;
using wDevicePortable.Model;

namespace ZaldaRo.Driver.A3000.AF4
{
    /// <summary>
    /// XmlSerializer writes this object under a DeviceProperties root element.
    /// </summary>
    [XmlRoot("DeviceProperties")]
    public class AF4Properties : IReadObject, IWriteObject
    {
        /// <summary>
        /// Device address of _Data[0]. The Data getter labels byte line * 32 with address START +
        /// line * 32.
        /// </summary>
        static readonly int START = 1024;
        /// <summary>
        /// Block size in bytes: it sizes the buffer, and it is also the count that ReadCommand
        /// requests.
        /// </summary>
        static readonly int LENGTH = 1024;
        /// <summary>
        /// Bytes per write line: 0x20 = 32, so the 1024-byte block becomes 32 lines.
        /// </summary>
        static readonly int LINELENGTH = 0x20;

        /// <summary>
        /// Allocated once and reused. SetData overwrites it from the reply, and the Data getter
        /// passes the same array to PutData, so entries a reply did not reach keep their earlier
        /// values.
        /// </summary>
        private byte[] _Data;

        //============================================================================================================

        public AF4Properties()
        {
            // Starts as all zeros until SetData fills it.
            _Data = new byte[LENGTH];

            // Every color starts with all components zero and the brightness starts at BL100. The
            // other properties keep their type defaults: false, 0, null or the first enum member.
            BackgroundColor = Color.FromArgb(0, 0, 0);
            PixelColor = Color.FromArgb(0, 0, 0);
            PixelColorAlarm = Color.FromArgb(0, 0, 0);
            PixelColorPreAlarm = Color.FromArgb(0, 0, 0);

            BacklightBrightness = eDisplayDim.BL100;
        }

#region enums ========================================================

        //------------------------------------------------------------------
        private enum eAdrDevice : int
        {
            /// <summary>
            /// Device section offsets. They match the attributes below, for example D_FDA_Date = 2
            /// for FDADate, 14 for Protection and D_LockPw = 16 for Password.
            /// </summary>
            D_Bits1 = 0,
            D_Bits2,
            D_FDA_Date,
            D_FDA_ID = 6,
            D_LockState = 14,
            D_LockPw = 16
        }

        /// <summary>
        /// Bit indices within the byte at offset 0. TrendEnable is bit 0 and ShortcutEnable is bit
        /// 1, as in ERDBit(0, 0) and ERDBit(0, 1).
        /// </summary>
        private enum Device1Bits : int
        {
            TrendEnable = 0,
            ShortcutEnable,
        }

        //------------------------------------------------------------------
        private enum eAdrDescriptions : int
        {
            /// <summary>
            /// Start offsets of text fields spaced 12 apart (32, 44, 56 … 152). That spacing equals
            /// the length given as the second number of each ERDString attribute.
            /// </summary>
            D_Device = 32,
            D_Flow = 44,
            D_VFlow = 56,
            D_MFlow = 68,
            D_CVol = 80,
            D_CMass = 92,
            D_Temp = 104,
            D_ProcP = 116,
            D_AmbiP = 128,
            D_OpTime = 140,
            D_Reserve1 = 152,
        }

        //------------------------------------------------------------------
        private enum eAdrUnit : int
        {
            /// <summary>
            /// Unit selectors, two bytes apart from 208 to 222. Each one is read into a property of
            /// the matching public unit enum below.
            /// </summary>
            U_Flow = 208,
            U_VFlow = 210,
            U_MFlow = 212,
            U_CVol = 214,
            U_CMass = 216,
            U_Temp = 218,
            U_ProcP = 220,
            U_AmbiP = 222,
            U_Reserve1 = 234
        }

        /// <summary>
        /// Members take the implicit values 0, 1, 2 …, so Unit_KM_H is 1 and Unit_MPH is 3.
        /// Reordering or inserting members changes these numbers.
        /// </summary>
        public enum eFlowUnit : int { Unit_M_S, Unit_KM_H, Unit_FT_S, Unit_MPH };
        public enum eVFlowUnit : int { Unit_M3_H, Unit_M3_MIN, Unit_L_MIN, Unit_L_S, Unit_CFM, Unit_CFS };
        public enum eMFlowUnit : int { Unit_KG_H, Unit_KG_MIN, Unit_KG_S, Unit_LB_H, Unit_LB_MIN, Unit_LB_S };
        public enum eCVolUnit : int { Unit_M3, Unit_L, Unit_FT3 };
        public enum eCMassUnit : int { Unit_KG, Unit_LB };
        public enum eTempUnit : int { Unit_C, Unit_F }
        public enum eProcPUnit : int { Unit_BAR, Unit_KPA, Unit_MH2O, Unit_PSI, Unit_INH2O };
        public enum eAmbiPUnit : int { Unit_HPA, Unit_InHG, Unit_PSI };

        //------------------------------------------------------------------
        private enum FixValue1Bits : int
        {
            /// <summary>
            /// Bit positions in the enable byte at 256, from Flow at bit 0 to AmbiP at bit 7,
            /// matching ERDBit(256, n) on the FixValue properties.
            /// </summary>
            EnableFlow = 0,
            EnableVFlow,
            EnableMFlow,
            EnableCVol,
            EnableCMass,
            EnableTemp,
            EnableProcP,
            EnableAmbiP,
        }
        private enum FixValue2Bits : int
        {
            /// <summary>
            /// OpTime needs a ninth flag, so it takes bit 0 of the next byte, 257.
            /// </summary>
            EnableOpTime = 0,
        }

        //------------------------------------------------------------------
        private enum eAdrOut : int
        {
            /// <summary>
            /// Start of each analog output block, with the blocks 12 bytes apart and the eAdrOut2
            /// offsets applying inside each. The two load resistor fields come after both blocks,
            /// two bytes each.
            /// </summary>
            O_DAC1 = 304,
            O_DAC2 = 316,
            O_DAC1_LoadRes = 328,
            O_DAC2_LoadRes = 330,
        }

        public enum eDataSelect : int { Unused, Flow, VFlow, MFlow, CVol, CMass, Temp, ProcP };
        /// <summary>
        /// Range selection read by Out1Range and Out2Range. The explicit values 0 to 4 equal the
        /// member order.
        /// </summary>
        public enum eEndstufe : int { Endstufe0_1V = 0, Endstufe0_5V=1, Endstufe0_10V=2, Endstufe0_20mA=3, Endstufe4_20mA=4 };

        private enum eAdrOut2 : int
        {
            /// <summary>
            /// Offsets relative to an eAdrOut start. With O_DAC2 = 316, the select is at 316, the
            /// range at 318, the low float at 320 and the high float at 324, which are the Out2
            /// attribute offsets.
            /// </summary>
            O_Select = 0,
            O_Range = 2,
            O_ScaleLo = 4,
            O_ScaleHi = 8,
        }

        //------------------------------------------------------------------
        public enum eDisplaySel123 { None, Flow, VFlow, MFlow, CVol, CMass, Temp, ProcP, AmbiP, OpTime }
        /// <summary>
        /// Row 4 adds Diameter, Standard and PFact after OpTime. None through OpTime are 0 to 9 in
        /// both display enums.
        /// </summary>
        public enum eDisplaySel4 { None, Flow, VFlow, MFlow, CVol, CMass, Temp, ProcP, AmbiP, OpTime, Diameter, Standard, PFact }
        /// <summary>
        /// Backed by a byte: BL20 = 0 up to BL100 = 8, with the names stepping by 10.
        /// </summary>
        public enum eDisplayDim : byte { BL20 = 0, BL30, BL40, BL50, BL60, BL70, BL80, BL90, BL100 };

        private enum eAdrDisp : int
        {
            /// <summary>
            /// Display section: flag bytes 352 and 353, then two-byte fields from 354. These are
            /// four row selectors, four colors (362 to 368) and the dimming level at 370.
            /// </summary>
            D_Bits1 = 352,
            D_Bits2,
            D_Row1 = 354,
            D_Row2 = 356,
            D_Row3 = 358,
            D_Row4 = 360,
            D_PixCol = 362,
            D_PixColAlarm = 364,
            D_PixColPreAlarm = 366,
            D_BackColor = 368,
            D_Dimm = 370,
            D_Reserve1 = 372,
        };

        //------------------------------------------------------------------
        private enum Alarm1Bits : int
        {
            /// <summary>
            /// Bit positions in the alarm enable byte at 416, used by ERDBit(416, n). Flow is bit 0
            /// and ProcP is bit 6.
            /// </summary>
            FlowEnable = 0,
            VFlowEnable,
            MFlowEnable,
            CVolEnable,
            CMassEnable,
            TempEnable,
            ProcPEnable,
        };

        private enum eAdrAlarm : int
        {
            /// <summary>
            /// After the flag bytes 416 and 417, each measurand has a 20-byte block of five floats:
            /// Low +0, PreLow +4, Hi +8, PreHi +12, Hy +16. For Flow these are 418, 422, 426, 430
            /// and 434.
            /// </summary>
            A_Bits1 = 416,
            A_Bits2,
            A_FlowLow,
            A_PreFlowLow = 422,
            A_FlowHi = 426,
            A_PreFlowHi = 430,
            A_FlowHy = 434,

            A_VFlowLow = 438,
            A_PreVFlowLow = 442,
            A_VFlowHi = 446,
            A_PreVFlowHi = 450,
            A_VFlowHy = 454,

            A_MFlowLow = 458,
            A_PreMFlowLow = 462,
            A_MFlowHi = 466,
            A_PreMFlowHi = 470,
            A_MFlowHy = 474,

            A_CVolLow = 478,
            A_PreCVolLow = 482,
            A_CVolHi = 486,
            A_PreCVolHi = 490,
            A_CVolHy = 494,

            A_CMassLow = 498,
            A_PreCMassLow = 502,
            A_CMassHi = 506,
            A_PreCMassHi = 510,
            A_CMassHy = 514,

            A_TempLow = 518,
            A_PreTempLow = 522,
            A_TempHi = 526,
            A_PreTempHi = 530,
            A_TempHy = 534,

            A_ProcPLow = 538,
            A_PreProcPLow = 542,
            A_ProcPHi = 546,
            A_PreProcPHi = 550,
            A_ProcPHy = 554,

            A_Reserve1 = 538,
        }

        //------------------------------------------------------------------
        public enum eAnalogIn : int
        {
            /// <summary>
            /// Voltage is 0 and Current024 is 1. AnalogInType at 626 holds this choice.
            /// </summary>
            Voltage,
            Current024,
        };

        private enum eAdrAnalogIn : int
        {
            /// <summary>
            /// Analog input section: flag bytes 624 and 625, a selector at 626, then four floats
            /// four bytes apart from 628 to 640.
            /// </summary>
            A_Bits1 = 624,
            A_Bits2,
            A_AInSelect = 626,
            A_AInRangeLo = 628,
            A_AInRangeHigh = 632,
            A_AInScaleLo = 636,
            A_AInScaleHi = 640,
            A_Reserve1 = 644,
        };

        //------------------------------------------------------------------
        public enum eModbusMode : int { WordSwap, ByteSwap, ByteWordSwap, NoChange };

        private enum eAdrRS485 : int
        {
            /// <summary>
            /// A two-byte bus address at 688, followed by the byte-order mode at 690.
            /// </summary>
            R_Addr = 688,
            R_ModBusMode = 690,
            R_Reserve1 = 692,
        }

        //------------------------------------------------------------------
        private enum eAdrSwitches : int
        {
            S_Bits1 = 704,      // 704
            S_Bits2,            // 705
            /// <summary>
            /// S_Lock is read as a single bit by SwitchLockState through ERDBit(706, 0).
            /// </summary>
            S_Lock,             // 706
            S_Code = 708,       // 708
            S_Reserve1 = 710,   // 710
        }
        //------------------------------------------------------------------
        public enum eFlowStandard : int { DIN1343, DIN1945, USER, LIVE_T, LIVE_TP };
        public enum eProcPType : int { REL, ABS };
        public enum eProcPSel : int { MEASURED, FIXED };
        public enum eFlowGas : int
        {
            /// <summary>
            /// Read by FlowGas at 754. AIR is 0 and H20, the last member, is 12.
            /// </summary>
            AIR = 0,
            AR,
            CO2,
            CO,
            HE,
            H2,
            CH4,
            N2,
            O2,
            C3H8,
            SO2,
            DRYAIR,
            H20
        };

        public enum eFlowDiamType : int
        {
            /// <summary>
            /// MM, CM, IN and FT are 0 to 3, and the DN entries run from 4 (DN15) to 17 (DN300).
            /// </summary>
            MM = 0,
            CM,
            IN,
            FT,
            DN15,
            DN20,
            DN25,
            DN32,
            DN40,
            DN50,
            DN65,
            DN80,
            DN100,
            DN125,
            DN150,
            DN200,
            DN250,
            DN300
        };
        public enum eFlowMeasurand : int { Flow, VFlow, MFlow };
        public enum eFlowProfileType : int { TAB, USER };

        private enum eAdrFlow : int
        {
            /// <summary>
            /// Flow configuration: flag bytes 736 and 737, a two-byte filter at 738, selectors two
            /// bytes apart, and four-byte floats where marked. For example, F_UserProcP covers 746
            /// to 749, ahead of F_UserProcT at 750.
            /// </summary>
            F_Bits1 = 736,
            F_Bits2,
            F_Filter = 738,
            F_Standard = 740,
            F_ProcPType = 742,
            F_ProcPSel = 744,
            F_UserProcP = 746, //float
            F_UserProcT = 750, //float
            F_Gas = 754,
            F_DiamType = 756,
            F_Diam = 758, //float
            F_PFactType = 762,
            F_PFact = 764, //float
            F_Measurand = 768,
        };

        private enum eAdrFix : int
        {
            /// <summary>
            /// Fix-value section: enable bits at 256 and 257, then nine four-byte floats from 258
            /// to 290.
            /// </summary>
            F_EnableBits1 = 256,
            F_EnableBits2,
            F_Flow = 258,
            F_VFlow = 262,
            F_MFlow = 266,
            F_CVol = 270,
            F_CMass = 274,
            F_Temp = 278,
            F_ProcP = 282,
            F_AmbiP = 286,
            F_OpTime = 290,
            F_Reserve1 = 294,
        };

        //------------------------------------------------------------------
        private enum eAdrBluetooth : int
        {
            /// <summary>
            /// Bluetooth section: flag bytes 792 and 793, a name from 794 and a two-byte number at
            /// 800.
            /// </summary>
            Bt_Bits1 = 792,
            Bt_Bits2,
            Bt_Name = 794,
            Bt_Nr = 800,
        }
#endregion enums


        //============================================================================================================
#region Read
        [ERDBit(0, 0)]
        public bool TrendEnable { get; set; }

        [ERDBit(0, 1)]
        public bool ShortcutEnable { get; set; }

        /// <summary>
        /// Each attribute's first number equals the matching eAdr offset. ERDBit also gives a bit
        /// index, and ERDString gives a length.
        /// </summary>
        [ERDInt(6)]
        public int FDA_ID { get; set; }

        /// <summary>
        /// Starts at offset 2, after the flag bytes 0 and 1 and before FDA_ID at 6, which leaves it
        /// four bytes.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S(2)]
        public DateTime FDADate { get; set; }

        [ERDBit(14, 0)]
        public bool Protection { get; set; }

        /// <summary>
        /// Eight bytes from 16, ending before the device description at 32.
        /// </summary>
        [ERDString(16, 8)]
        public string Password { get; set; }

        //------------------------------------------------------------------
        [ERDString(32, 12)]
        public string Description { get; set; }

        [ERDString(44, 12)]
        public string DescriptionFlow { get; set; }

        [ERDString(56, 12)]
        public string DescriptionVFlow { get; set; }

        [ERDString(68, 12)]
        public string DescriptionMFlow { get; set; }

        [ERDString(80, 12)]
        public string DescriptionCVol { get; set; }

        [ERDString(92, 12)]
        public string DescriptionCMass { get; set; }

        [ERDString(104, 12)]
        public string DescriptionTemp { get; set; }

        [ERDString(116, 12)]
        public string DescriptionProcP { get; set; }

        [ERDString(128, 12)]
        public string DescriptionAmbiP { get; set; }

        [ERDString(140, 12)]
        public string DescriptionOpTime { get; set; }

        //------------------------------------------------------------------
        [ERDEnum(208)]
        public eFlowUnit UnitFlow { get; set; }

        [ERDEnum(210)]
        public eVFlowUnit UnitVFlow { get; set; }

        [ERDEnum(212)]
        public eMFlowUnit UnitMFlow { get; set; }

        [ERDEnum(214)]
        public eCVolUnit UnitCVol { get; set; }

        [ERDEnum(216)]
        public eCMassUnit UnitCMass { get; set; }

        [ERDEnum(218)]
        public eTempUnit UnitTemp { get; set; }

        [ERDEnum(220)]
        public eProcPUnit UnitProcP { get; set; }

        [ERDEnum(222)]
        public eAmbiPUnit UnitAmbiP { get; set; }

        //------------------------------------------------------------------
        [ERDBit(256, 0)]
        public bool FixValueFlowEnable { get; set; }

        [ERDBit(256, 1)]
        public bool FixValueVFlowEnable { get; set; }

        [ERDBit(256, 2)]
        public bool FixValueMFlowEnable { get; set; }

        [ERDBit(256, 3)]
        public bool FixValueCVolEnable { get; set; }

        [ERDBit(256, 4)]
        public bool FixValueCMassEnable { get; set; }

        [ERDBit(256, 5)]
        public bool FixValueTempEnable { get; set; }

        [ERDBit(256, 6)]
        public bool FixValueProcPEnable { get; set; }

        [ERDBit(256, 7)]
        public bool FixValueAmbiPEnable { get; set; }

        [ERDBit(257, 0)]
        public bool FixValueOpTimePEnable { get; set; }

        [ERDFloat(258)]
        public float FixValueFlow { get; set; }

        [ERDFloat(262)]
        public float FixValueVFlow { get; set; }

        [ERDFloat(266)]
        public float FixValueMFlow { get; set; }

        [ERDFloat(270)]
        public float FixValueCVol { get; set; }

        [ERDFloat(274)]
        public float FixValueCMass { get; set; }

        [ERDFloat(278)]
        public float FixValueTemp { get; set; }

        [ERDFloat(282)]
        public float FixValueProcP { get; set; }

        [ERDFloat(286)]
        public float FixValueAmbiP { get; set; }

        [ERDFloat(290)]
        public float FixValueOpTime { get; set; }

        //------------------------------------------------------------------
        [ERDEnum(304)]
        public eDataSelect Out1Select { get; set; }

        [ERDEnum(306)]
        public eEndstufe Out1Range { get; set; }

        [ERDFloat(308)]
        public float Out1Low { get; set; }

        [ERDFloat(312)]
        public float Out1Hi { get; set; }

        /// <summary>
        /// The load resistor fields sit at 328 and 330, after both output blocks rather than inside
        /// them.
        /// </summary>
        [ERDUShort(328)]
        public ushort Out1LoadResistor{ get; set; }

        /// <summary>
        /// Output 2 repeats the output 1 layout 12 bytes later: 316, 318, 320, 324.
        /// </summary>
        [ERDEnum(316)]
        public eDataSelect Out2Select { get; set; }

        [ERDEnum(318)]
        public eEndstufe Out2Range { get; set; }

        [ERDFloat(320)]
        public float Out2Low { get; set; }

        [ERDFloat(324)]
        public float Out2Hi { get; set; }

        [ERDUShort(330)]
        public ushort Out2LoadResistor { get; set; }

        //------------------------------------------------------------------
        [ERDEnum(354)]
        public eDisplaySel123 DisplayRow1 { get; set; }

        [ERDEnum(356)]
        public eDisplaySel123 DisplayRow2 { get; set; }

        [ERDEnum(358)]
        public eDisplaySel123 DisplayRow3 { get; set; }

        [ERDEnum(360)]
        public eDisplaySel4 DisplayRow4 { get; set; }

        /// <summary>
        /// XmlElement gives these colors the *Str element names in XML. In the buffer they sit two
        /// bytes apart, from 362 to 368.
        /// </summary>
        [ERDUShortColor(362), XmlElement("PixelColorStr")]
        public Color PixelColor { get; set; }

        [ERDUShortColor(364), XmlElement("PixelColorAlarmStr")]
        public Color PixelColorAlarm { get; set; }

        [ERDUShortColor(366), XmlElement("PixelColorPreAlarmStr")]
        public Color PixelColorPreAlarm { get; set; }

        [ERDUShortColor(368), XmlElement("BackgroundColorStr")]
        public Color BackgroundColor { get; set; }

        /// <summary>
        /// Dimming level at 370. The constructor sets it to BL100.
        /// </summary>
        [ERDEnum(370)]
        public eDisplayDim BacklightBrightness { get; set; }

        //------------------------------------------------------------------
        [ERDBit(416, 0)]
        public bool AlarmFlowEnable { get; set; }

        [ERDBit(416, 1)]
        public bool AlarmVFlowEnable { get; set; }

        [ERDBit(416, 2)]
        public bool AlarmMFlowEnable { get; set; }

        [ERDBit(416, 3)]
        public bool AlarmCVolEnable { get; set; }

        [ERDBit(416, 4)]
        public bool AlarmCMassEnable { get; set; }

        [ERDBit(416, 5)]
        public bool AlarmTempEnable { get; set; }

        [ERDBit(416, 6)]
        public bool AlarmProcPEnable { get; set; }

        //alarms
        //Flow
        [ERDFloat(418)]
        public float AlarmFlowLow { get; set; }

        [ERDFloat(426)]
        public float AlarmFlowHi { get; set; }

        [ERDFloat(434)]
        public float AlarmFlowHy { get; set; }

        /// <summary>
        /// Pre-alarm limits lie between the alarm limits in memory: 422 follows AlarmFlowLow at
        /// 418, and 430 follows AlarmFlowHi at 426.
        /// </summary>
        [ERDFloat(422)]
        public float PreAlarmFlowLow { get; set; }

        [ERDFloat(430)]
        public float PreAlarmFlowHi { get; set; }

        //VFlow
        [ERDFloat(438)]
        public float AlarmVFlowLow { get; set; }

        [ERDFloat(446)]
        public float AlarmVFlowHi { get; set; }

        [ERDFloat(454)]
        public float AlarmVFlowHy { get; set; }

        [ERDFloat(442)]
        public float PreAlarmVFlowLow { get; set; }

        [ERDFloat(450)]
        public float PreAlarmVFlowHi { get; set; }

        //MFlow
        [ERDFloat(458)]
        public float AlarmMFlowLow { get; set; }

        [ERDFloat(466)]
        public float AlarmMFlowHi { get; set; }

        [ERDFloat(474)]
        public float AlarmMFlowHy { get; set; }

        [ERDFloat(462)]
        public float PreAlarmMFlowLow { get; set; }

        [ERDFloat(470)]
        public float PreAlarmMFlowHi { get; set; }

        //CVol
        [ERDFloat(478)]
        public float AlarmCVolLow { get; set; }

        [ERDFloat(486)]
        public float AlarmCVolHi { get; set; }

        [ERDFloat(494)]
        public float AlarmCVolHy { get; set; }

        [ERDFloat(482)]
        public float PreAlarmCVolLow { get; set; }

        [ERDFloat(490)]
        public float PreAlarmCVolHi { get; set; }

        //CMass
        [ERDFloat(498)]
        public float AlarmCMassLow { get; set; }

        [ERDFloat(506)]
        public float AlarmCMassHi { get; set; }

        [ERDFloat(514)]
        public float AlarmCMassHy { get; set; }

        [ERDFloat(502)]
        public float PreAlarmCMassLow { get; set; }

        [ERDFloat(510)]
        public float PreAlarmCMassHi { get; set; }

        //Temp
        [ERDFloat(518)]
        public float AlarmTempLow { get; set; }

        [ERDFloat(526)]
        public float AlarmTempHi { get; set; }

        [ERDFloat(534)]
        public float AlarmTempHy { get; set; }

        [ERDFloat(522)]
        public float PreAlarmTempLow { get; set; }

        [ERDFloat(530)]
        public float PreAlarmTempHi { get; set; }

        //ProcP
        [ERDFloat(538)]
        public float AlarmProcPLow { get; set; }

        [ERDFloat(546)]
        public float AlarmProcPHi { get; set; }

        [ERDFloat(554)]
        public float AlarmProcPHy { get; set; }

        [ERDFloat(542)]
        public float PreAlarmProcPLow { get; set; }

        [ERDFloat(550)]
        public float PreAlarmProcPHi { get; set; }

        //----------------------------------------------------
        [ERDEnum(626)]
        public eAnalogIn AnalogInType { get; set; }

        /// <summary>
        /// Range and scale are four-byte floats at 628, 632, 636 and 640.
        /// </summary>
        [ERDFloat(628)]
        public float AnalogInRangeLow { get; set; }

        [ERDFloat(632)]
        public float AnalogInRangeHigh { get; set; }

        [ERDFloat(636)]
        public float AnalogInScaleLow { get; set; }

        [ERDFloat(640)]
        public float AnalogInScaleHigh { get; set; }

        //------------------------------------------------------------------
        [ERDUShort(688)]
        public ushort RS485Address { get; set; }

        [ERDEnum(690)]
        public eModbusMode ModbusMode { get; set; }

        //------------------------------------------------------------------
        [ERDBit(706, 0)]
        public bool SwitchLockState { get; set; }

        [ERDUShort(708)]
        public ushort SwitchCode { get; set; }

        //------------------------------------------------------------------
        [ERDUShort(738)]
        public ushort FlowFilter { get; set; }

        [ERDEnum(740)]
        public eFlowStandard FlowStandard { get; set; }

        [ERDEnum(742)]
        public eProcPType FlowProcPType { get; set; }

        [ERDEnum(744)]
        public eProcPSel FlowProcPSel { get; set; }

        [ERDFloat(746)]
        public float FlowUserProcP { get; set; }

        [ERDFloat(750)]
        public float FlowUserProcT { get; set; }

        [ERDEnum(754)]
        public eFlowGas FlowGas { get; set; }

        /// <summary>
        /// Listed among the flow fields, but its offset 768 lies after the profile factor fields at
        /// 762 and 764.
        /// </summary>
        [ERDEnum(768)]
        public eFlowMeasurand FlowMeasurand { get; set; }

        [ERDEnum(756)]
        public eFlowDiamType FlowDiamType { get; set; }

        [ERDFloat(758)]
        public float FlowDiam { get; set; }

        [ERDEnum(762)]
        public eFlowProfileType FlowPFactType { get; set; }

        [ERDFloat(764)]
        public float FlowPFact { get; set; }

        //------------------------------------------------------------------
        [ERDString(794, 6)]
        public string BluetoothName { get; set; }

        /// <summary>
        /// Two-byte number at 800, directly after the name bytes 794 to 799.
        /// </summary>
        [ERDUShort(800)]
        public ushort BluetoothNumber { get; set; }

        //------------------------------------------------------------------
#endregion Read

        #region ReadCommand

        public string ReadCommand
        {
            get
            {
                // Yields "ERD 0;01024;1024;". The address is padded to five digits, while the
                // length already has four digits, so the three-digit format adds no padding.
                return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
            }
        }

        /// <summary>
        /// Copies decimal byte values from the semicolon-separated text into _Data, then passes the
        /// whole buffer to ERDSerializer.TakeData.
        /// </summary>
        public void SetData(string data)
        {
            // RemoveEmptyEntries drops the blank after a trailing ';', so "1;2;3;" gives three
            // values. A null argument throws before anything is written.
            var arrString = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            for (int t = 0; t < arrString.Length; t++)
            {
                // Values past 1024 are ignored. A shorter list overwrites only the leading bytes
                // and leaves the rest unchanged.
                if (_Data.Length <= t)
                    break;

                // byte.Parse throws on text that is not a whole number from 0 to 255. In that case
                // _Data stays partly updated and TakeData is not reached.
                _Data[t] = byte.Parse(arrString[t]);
            }

            // TakeData gets all 1024 bytes, including any this reply did not cover.
            ERDSerializer.TakeData(this, _Data);
        }
        #endregion read command

        #region Write Command

        //------------------------------------------------------------------

        public string[] Commands
        {
            get
            {
                // ceil(1024 / 32) = 32 lines. Ceiling would add one partial line if LENGTH were
                // not a multiple of 32.
                int length = (int)(Math.Ceiling(((double)LENGTH) / LINELENGTH));
                string[] strings = new string[length];
                for (int c = 0; c < length; c++)
                    strings[c] = "EWR";

                var list = strings.ToList();

                // The extra "TST" makes 33 entries, the same count as Data, whose last entry is
                // "1;0;0".
                list.Add("TST");

                strings = list.ToArray();
                return strings;
            }
        }

        //------------------------------------------------------------------
        public string[] Data
        {
            get
            {
                // Runs first so that the formatted lines show the current property values.
                ERDSerializer.PutData(this, _Data);

                int length = (int)(Math.Ceiling(((double)LENGTH) / LINELENGTH));
                string[] dataString = new string[length];

                for (int line = 0; line < dataString.Length; line++)
                {
                    string data = string.Format("0;{0:00000};", START + line * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int index = line * LINELENGTH + i;
                        // While LENGTH stays a multiple of 32, this never ends a line early.
                        if (index >= _Data.Length)
                            break;

                        // Each byte becomes three digits, so 7 is written as "007;". A full line
                        // is 8 + 32 * 4 = 136 characters.
                        data = string.Format("{0}{1:000};", data, _Data[index]);
                    }
                    dataString[line] = data;
                }

                var list = dataString.ToList();

                // Appended after the 32 data lines, at the same index as "TST" in Commands.
                list.Add("1;0;0");

                dataString = list.ToArray();
                return dataString;
            }
        }
        #endregion Write Commmand

    }
}
