/*
 * Holds a device's parameter block as one byte buffer of LENGTH bytes that starts at device
 * address START, plus typed properties that each mirror a slice of that buffer. The ERD attributes
 * give each property its byte offset, and where needed a bit number or string length, using the
 * offset enums below. A read sends ReadCommand, passes the device's semicolon-separated byte list
 * to SetData, and ERDSerializer.TakeData then fills the properties from the buffer. A write reads
 * Data, which first calls ERDSerializer.PutData to copy the properties back into the buffer and
 * then splits it into address-prefixed lines, sent alongside Commands. Both arrays end in one
 * extra closing entry, so each has 33 entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;
using wDevicePortable.Model;

namespace ZaldaRo.Driver.A3000.PF5
{
    /// <summary>
    /// Property-Klasse für ein PF5-Devices
    /// </summary>
    [XmlRoot("DeviceProperties")]
    public class PF5Properties : IReadObject, IWriteObject
    {
        #region Public Enums

        /// <summary>
        /// Unit Feuchte
        /// </summary>
        public enum eHumiUnit : byte
        {
            /// <summary>
            /// The only humidity unit, stored as 0.
            /// </summary>
            Unit_RH = 0
        }
        /// <summary>
        /// Unit Temperatur
        /// </summary>
        public enum eTempUnit : byte
        {
            /// <summary>
            /// Members without an initializer count up from 0, so Unit_C is stored as 0 and Unit_F
            /// as 1; the same rule numbers the other unit enums.
            /// </summary>
            Unit_C,
            Unit_F,
        }
        /// <summary>
        /// Unit Atmosphärendruck
        /// </summary>
        public enum eAmbiPressUnit : byte
        {
            /// <summary>
            /// Stored as 0, 1 and 2 in declaration order.
            /// </summary>
            Unit_HPA,
            Unit_InHG,
            Unit_PSI
        }
        /// <summary>
        /// Unit Enthalpie
        /// </summary>
        public enum eEnthalpyUnit : byte
        {
            Unit_KJKG,
            Unit_BTU_LB
        }
        /// <summary>
        /// Unit Volumenkonzentration
        /// </summary>
        public enum eConcVolUnit : byte
        {
            Unit_G_M3,
            Unit_GR_FT3,
        }
        /// <summary>
        /// Unit gewichtete Konzentration
        /// </summary>
        public enum eConcWeightUnit : byte
        {
            Unit_G_KG,
            Unit_GR_LB,
        }
        /// <summary>
        /// Unit Differenzdruck
        /// </summary>
        public enum eDiffPressUnit : byte
        {
            /// <summary>
            /// Eight units numbered 0 to 7, so Unit_gcm2 is stored as 7.
            /// </summary>
            Unit_Pa,
            Unit_inH2O,
            Unit_PSI,
            Unit_mBar,
            Unit_mmHG,
            Unit_mmH2O,
            Unit_Torr,
            Unit_gcm2
        }
        /// <summary>
        /// Unit Luftgeschwindigkeit
        /// </summary>
        public enum eFlowUnit : byte
        {
            Unit_M_S,
            Unit_KM_H,
            Unit_FT_S,
            Unit_MPH
        }

        /// <summary>
        /// Unit Volumenstrom
        /// </summary>
        public enum eVFlowUnit : byte
        {
            /// <summary>
            /// Six units numbered 0 to 5, with Unit_CFS as 5.
            /// </summary>
            Unit_M3_H,
            Unit_M3_MIN,
            Unit_L_MIN,
            Unit_L_S,
            Unit_CFM,
            Unit_CFS
        }

        /// <summary>
        /// Auswahl der Fix-Values
        /// </summary>
        public enum eDataSelect : byte
        {
            /// <summary>
            /// Uses the same order as eDisplaySel123, so one number picks the same quantity for an
            /// output and a display row; for example 3 is Temp in both.
            /// </summary>
            Unused = 0,
            DiffPressure,
            Humi,
            Temp,
            Calc,
            AnalogInput,
            AmbiP,
            Flow,
            VFlow
        }

        /// <summary>
        /// Endstufentyp
        /// </summary>
        public enum eEndstufe : byte
        {
            /// <summary>
            /// Stored as 0 to 4, with Endstufe4_20mA as 4.
            /// </summary>
            Endstufe0_1V = 0,
            Endstufe0_5V,
            Endstufe0_10V,
            Endstufe0_20mA,
            Endstufe4_20mA
        }

        /// <summary>
        /// Display-Anzeige Row1-Row3
        /// </summary>
        public enum eDisplaySel123 : byte
        {
            None = 0,
            DiffPressure,
            Humi,
            Temp,
            Calc,
            AnalogInput,
            AmbiP,
            Flow,
            VFlow
        }

        /// <summary>
        /// Display-Anzeige Row4
        /// </summary>
        public enum eDisplaySel4 : byte
        {
            /// <summary>
            /// Same numbering as eDisplaySel123 with Area added as 9, so only row 4 can show the
            /// area.
            /// </summary>
            None = 0,
            DiffPressure,
            Humi,
            Temp,
            Calc,
            AnalogInput,
            AmbiP,
            Flow,
            VFlow,
            Area
        }

        /// <summary>
        /// Display Dimming
        /// </summary>
        public enum eDisplayDim : byte
        {
            /// <summary>
            /// The stored value is the step position, not the number in the name: BL20 is 0, BL50
            /// is 3 and BL100 is 8.
            /// </summary>
            BL20 = 0,
            BL30,
            BL40,
            BL50,
            BL60,
            BL70,
            BL80,
            BL90,
            BL100
        }
        /// <summary>
        /// Rechenroutinen
        /// </summary>
        public enum eCalculation : byte
        {
            /// <summary>
            /// Ten routines numbered 0 to 9, so CALC_SATURATION_PR_Ew is stored as 9.
            /// </summary>
            CALC_DEWPOINT_DP = 0,
            CALC_FROSTPOINT_FP,
            CALC_WETBULB_Tw,
            CALC_ENTHALPY_H,
            CALC_VAPOR_CONC_Dv,
            CALC_SPEC_HUMI_Q,
            CALC_MIXING_RATIO_R,
            CALC_CONC_AT_SAT_Dvs,
            CALC_PARTIAL_PR_E,
            CALC_SATURATION_PR_Ew,
        }

        /// <summary>
        /// Art der Alarmauslösung
        /// </summary>
        public enum eRelaisAlarmMode : byte
        {
            /// <summary>
            /// These values 0 to 3 follow the off, low, high and low-plus-high meaning noted at
            /// A_Bits2.
            /// </summary>
            Off = 0,
            LowAlarm,
            HighAlarm,
            BothAlarm
        }

        /// <summary>
        /// Art der Abschaltung
        /// </summary>
        enum RelaisOffBits : int
        {
            /// <summary>
            /// Bit numbers inside the byte at eAdrRelais.R_OffFlags, not masks.
            /// </summary>
            EndOfAlarm = 0,
            AfterMaxTime = 1,
        }

        /// <summary>
        /// Art der Alarmauslösung
        /// </summary>
        enum RelaisSrcBits : int
        {
            OnLowAarm = 0,
            OnHighAarm = 1,
        }

        /// <summary>
        /// Analog-Input: Type von Value
        /// </summary>
        public enum eAnalogIn : byte
        {
            /// <summary>
            /// Values stored at eAdrAnalogIn.A_AInSelect.
            /// </summary>
            VOLTAGE = 0,
            CURRENT = 1,
        }

        /// <summary>
        /// Einheit für den Querschnitt
        /// </summary>
        public enum eAreaUnit : byte
        {
            /// <summary>
            /// Stored at eAdrUnit.U_AirFlA and numbered 0 to 3.
            /// </summary>
            Unit_CM2 = 0,
            Unit_M2,
            Unit_IN2,
            Unit_YA2
        }

        /// <summary>
        /// Modus des RS485-Modbus-Protokolls
        /// </summary>
        public enum eModbusMode : byte
        {
            /// <summary>
            /// Stored at eAdrRS485.R_ModBusMode and numbered 0 to 3.
            /// </summary>
            WordSwap = 0,
            ByteSwap,
            ByteWordSwap,
            NoChange
        }

        #endregion

        #region ERD-PropertyNames

        /// <summary>
        /// The *Bits enums give bit numbers inside a single byte, not masks: TrendEnable is bit 0
        /// of the byte at offset 0.
        /// </summary>
        enum Device1Bits : int
        {
            TrendEnable = 0
        }

        enum FixValue1Bits : int
        {
            /// <summary>
            /// All eight enable flags share the byte at F_EnableBits1, filling bits 0 to 7, so
            /// EnableVFlow is bit 7 of byte 256.
            /// </summary>
            EnableDP = 0,
            EnableHumi = 1,
            EnableTemp = 2,
            EnableCalc = 3,
            EnableAIn = 4,
            EnableAmbiP = 5,
            EnableFlow = 6,
            EnableVFlow = 7,
        }

        enum Disp1Bits : int
        {
            Blink = 0
        }

        enum Ethernet1Bits : int
        {
            DHCPEnable = 0
        }

        enum Flow1Bits : int
        {
            FlowEnable = 0
        }

        enum Alarm1Bits : int
        {
            /// <summary>
            /// Seven alarm enables fill bits 0 to 6 of the byte at A_Bits1; bit 7 has no property
            /// here.
            /// </summary>
            DiffPressureEnable = 0,
            HumiEnable = 1,
            TempEnable = 2,
            CalcEnable = 3,
            AnalogInEnable = 4,
            FlowEnable = 5,
            VFlowEnable = 6,
        }

        enum Analog1Bits : int
        {
            /// <summary>
            /// Bit 0 of the byte at eAdrAnalogIn.A_Bits1.
            /// </summary>
            InputAutoUnit = 0,
        }

        #endregion

        #region PropertyNames

        /// <summary>
        /// Adressen der einzelnen Properties
        /// </summary>
        const int START = 1024;
        /// <summary>
        /// Buffer index 0 stands for device address START, so buffer offset 258 is device address
        /// 1282; the whole block covers device addresses 1024 to 2047, and every offset enum below
        /// must stay under LENGTH.
        /// </summary>
        const int LENGTH = 1024;
        /// <summary>
        /// Bytes per write line; with LENGTH 1024 this gives ceil(1024 / 32) = 32 lines.
        /// </summary>
        const int LINELENGTH = 32;

        #endregion

        #region ERD-PropertyAddress

        enum eAdrDevice : int
        {
            /// <summary>
            /// Offsets into the buffer; a multi-byte field keeps its full width before the next
            /// entry, for example D_Interval covers 2 and 3, so D_DiffPrFilter starts at 4.
            /// </summary>
            D_Bits1 = 0,
            D_Bits2 = 1,
            D_Interval = 2, //2byte
            D_DiffPrFilter = 4, //2byte
            D_FDA_Date = 6, //(ERD-Zeitstempel)
            D_FDA_ID = 10, //4-6Byte
            D_LockState = 14, //1Byte
            D_LockPw = 16, //8Byte
            D_Reserve1 = 24, //8Byte
        }

        enum eAdrDescriptions : int
        {
            /// <summary>
            /// Nine description slots, each 12 bytes wide, running from 32 to 139; the reserve then
            /// runs up to 207, just before the units at 208.
            /// </summary>
            D_Device = 32, //12Byte
            D_DiffPress = 44, //12Byte
            D_Rel = 56, //12Byte
            D_Probe = 68, //12Byte
            D_AIn = 80, //12Byte
            D_AirFlF = 92, //12Byte
            D_AirFlV = 104, //12Byte
            D_AmbiPressure = 116,//12Byte
            D_PT100 = 128,//12Byte
            D_Reserve1 = 140//68Byte
        }

        enum eAdrUnit : int
        {
            /// <summary>
            /// Each enum unit gets a 2-byte slot; U_Reserve1 takes 222 to 227, so the flow units
            /// start at 228.
            /// </summary>
            U_Humi = 208,
            U_Temp = 210,
            U_AmbiPress = 212,
            U_Enthalpy = 214,
            U_ConcVol = 216,
            U_ConcWeight = 218,
            U_DiffPress = 220,
            U_Reserve1 = 222,
            U_AirFlF = 228,
            U_AirFlV = 230,
            U_AirFlA = 232,
            U_HumiStr = 234, //6Byte
            U_AIn = 240, //4Byte
            U_Reserve2 = 244 //10Byte
        }

        enum eAdrFix : int
        {
            /// <summary>
            /// Two flag bytes followed by 4-byte float slots from 258 up to 290.
            /// </summary>
            F_EnableBits1 = 256,
            F_EnableBits2 = 257,
            F_DiffPress = 258,
            F_Humi = 262,
            F_Temp = 266,
            F_Calc = 270,
            F_AIn = 274,
            F_AmbiP = 278,
            F_Flow = 282,
            F_VFlow = 286,
            F_Reserve1 = 290
            //294    
        }

        enum eAdrOut : int //Zugriff nur per Ausgangsnr
        {
            /// <summary>
            /// Three 12-byte DAC blocks at 304, 316 and 328, each followed by a separate 2-byte
            /// load resistor slot; a field's offset is its block start plus an eAdrOut2 value.
            /// </summary>
            O_DAC1 = 304,
            O_DAC2 = 316,
            O_DAC3 = 328,
            O_DAC1_LoadRes = 340,
            O_DAC2_LoadRes = 342,
            O_DAC3_LoadRes = 344
        }
        enum eAdrOut2 : int //relative zum DAC
        {
            /// <summary>
            /// Offsets inside one DAC block: select 0–1, range 2–3, low scale 4–7, high scale 8–11.
            /// For example, DAC2's high scale is 316 + 8 = 324.
            /// </summary>
            O_Select = 0,
            O_Range = 2,
            O_ScaleLo = 4,
            O_ScaleHi = 8
        }

        enum eAdrDisp : int
        {
            /// <summary>
            /// Two flag bytes, then 2-byte slots for the four rows, the four colors and the
            /// dimming.
            /// </summary>
            D_Bits1 = 352,
            D_Bits2 = 353,
            D_Row1 = 354,
            D_Row2 = 356,
            D_Row3 = 358,
            D_Row4 = 360,
            D_PixCol = 362,
            D_PixColAlarm = 364,
            D_PixColPreAlarm = 366,
            D_BackColor = 368,
            D_Dimm = 370,
            D_Reserve1 = 372
            //374
        }

        enum eAdrCalculation : int
        {
            /// <summary>
            /// The calculation type occupies 400–401.
            /// </summary>
            C_CalcType = 400,
            C_Reserve1 = 402
            //404
        }


        enum eAdrAlarm : int
        {
            /*power on auf Alarm 'gelocked'*/
            A_Bits1 = 416,
            /* = 0 -> aus, = 1 -> low , = 2 -> hi, = 3 -> lo+hi*/
            A_Bits2 = 417,
            /// <summary>
            /// Each measured quantity has five 4-byte floats (low, high, hysteresis, pre-alarm low,
            /// pre-alarm high), 20 bytes in all, so diff pressure covers 418–437 and humidity
            /// starts at 438.
            /// </summary>
            A_DiffPressLow = 418,
            A_DiffPressHi = 422,
            A_DiffPressHy = 426,
            A_PreDiffPressLow = 430,
            A_PreDiffPressHi = 434,
            A_HumiLow = 438,
            A_HumiHi = 442,
            A_HumiHy = 446,
            A_PreHumiLow = 450,
            A_PreHumiHi = 454,
            A_TempLow = 458,
            A_TempHi = 462,
            A_TempHy = 466,
            A_PreTempLow = 470,
            A_PreTempHi = 474,
            A_CalcLow = 478,
            A_CalcHi = 482,
            A_CalcHy = 486,
            A_PreCalcLow = 490,
            A_PreCalcHi = 494,
            A_AInLow = 498,
            A_AInHi = 502,
            A_AInHy = 506,
            A_PreAInLow = 510,
            A_PreAInHi = 514,
            A_FlowLow = 518,
            A_FlowHi = 522,
            A_FlowHy = 526,
            A_PreFlowLow = 530,
            A_PreFlowHi = 534,
            A_VFlowLow = 538,
            A_VFlowHi = 542,
            A_VFlowHy = 546,
            A_PreVFlowLow = 550,
            A_PreVFlowHi = 554,
            A_Reserve1 = 558
            //562
        }

        enum eAdrRelais : int
        {
            /// <summary>
            /// One 2-byte alarm-mode slot per quantity, followed by the off flags, the timers and
            /// the mute settings.
            /// </summary>
            R_SrcDp = 576, //Was HiAlarm dann
            R_SrcHumi = 578,
            R_SrcTemp = 580,
            R_SrcCalc = 582,
            R_SrcAIn = 584,
            R_SrcFlow = 586,
            R_SrcVFlow = 588,
            R_OffFlags = 590, //Bit: 0=EndeAlarm, 1=MaxTime
            R_OnDelay = 592, //1/10 s
            R_AlarmTimeout = 594, //1/10 s
            R_Mute = 596, //Bit: Alarm Stumm schalten
            R_MuteDelay = 598, //1/10 s
            R_Reserve1 = 600
            //602
        }
        enum eAdrAnalogIn : int
        {
            /// <summary>
            /// The range and scale values are 4-byte floats starting at 612.
            /// </summary>
            A_Bits1 = 608, /*Auto unit bit0 (außerhalb dreht er die Skalierung)*/
            A_Bits2 = 609,
            A_AInSelect = 610, //U/I
            A_AInRangeLo = 612,
            A_AInRangeHigh = 616,
            A_AInScaleLo = 620,
            A_AInScaleHi = 624,
            A_Reserve1 = 628
        }

        enum eAdrSwitches : int
        {
            /// <summary>
            /// The switch block lies at 688, after the RS485 block at 672, so the order of
            /// declaration is not the order of addresses.
            /// </summary>
            S_Bits1 = 688,//Bits 0:1=Valves locked
            S_Bits2 = 689,
            S_Lock = 690,//Display-Locked 0=frei, 1=gelockt
            S_Code = 692,
            S_Reserve1 = 694
        }

        enum eAdrRS485 : int
        {
            /// <summary>
            /// The station address occupies 672–673, and the mode occupies 674–675.
            /// </summary>
            R_Addr = 672,
            R_ModBusMode = 674,
            R_Reserve1 = 676//678
        }

        enum eAdrEthernet : int
        {
            /// <summary>
            /// IP is 4 bytes at 642–645; the DHCP address starts at 646.
            /// </summary>
            D_Bits1 = 640,
            D_Bits2 = 641,
            D_IP = 642,
            D_DHCP_IP = 646,
            D_Reserve1 = 654,//662
        }

        enum eAdrValves : int
        {
            /// <summary>
            /// The zero-adjust repeat time is a 4-byte value at 706–709.
            /// </summary>
            V_Bits1 = 704,
            V_Bits2 = 705,
            V_ZAdjRep = 706,//uint Zeitspanne zum erneuten Kontrollieren der Null-Justage
            V_Reserve1 = 710//714
        }

        enum eAdrFlow : int
        {
            /// <summary>
            /// Area and the KL factor are 4-byte floats at 722 and 726.
            /// </summary>
            F_Bits1 = 720,//Bits: 0=FlowEnable, 1-3: Damper (erst ab A6-Prog)
            F_Bits2 = 721,//Reserve
            F_Area = 722,
            F_KLFact = 726,
            F_Reserve1 = 730
        }

        enum eAdrBluetooth : int
        {
            /// <summary>
            /// The 6-byte name occupies 754–759, and the number occupies 760–761.
            /// </summary>
            Bt_Bits1 = 752,
            Bt_Bits2 = 753,
            Bt_Name = 754, //6Byte ASCII
            Bt_Nr = 760, //2Byte
            Bt_Reserve1 = 770,
        }

        #endregion


        /// <summary>
        /// Raw image of the device block. SetData fills this same array and Data hands it to
        /// PutData, so it carries state from a read to the next write.
        /// </summary>
        private byte[] _Data;

        /// <summary>
        /// A new buffer is all zeros; colors and IP addresses get non-null starting values, while
        /// the string properties stay null until data is read.
        /// </summary>
        public PF5Properties()
        {
            _Data = new byte[LENGTH];
            BackgroundColor = Color.FromArgb(0, 0, 0);
            PixelColor = Color.FromArgb(0, 0, 0);
            PixelColorAlarm = Color.FromArgb(0, 0, 0);
            PixelColorPreAlarm = Color.FromArgb(0, 0, 0);
            IP = IPAddress.None;
            DhcpIp = IPAddress.None;
        }

        #region Device

        /// <summary>
        /// The attribute takes the byte offset and then the bit number inside that byte.
        /// </summary>
        [ERDBit((int)eAdrDevice.D_Bits1, (int)Device1Bits.TrendEnable)]
        public bool TrendEnable { get; set; }

        /// <summary>
        /// 2-byte value at offsets 2–3.
        /// </summary>
        [ERDUShort((int)eAdrDevice.D_Interval)]
        public ushort MeasureIntervall { get; set; }

        [ERDUShort((int)eAdrDevice.D_DiffPrFilter)]
        public ushort DPressureFilter { get; set; }

        /// <summary>
        /// Read from offset 10, right after the 4-byte timestamp slot at 6–9.
        /// </summary>
        [ERDInt((int)eAdrDevice.D_FDA_ID)]
        public int FDA_ID { get; set; }

        /// <summary>
        /// The timestamp occupies the 4 bytes between D_FDA_Date and D_FDA_ID.
        /// </summary>
        [ERDDateTimeUInt32_2000_5S((int)eAdrDevice.D_FDA_Date)]
        public DateTime FDADate { get; set; }

        /// <summary>
        /// Bit 0 of the lock byte at offset 14.
        /// </summary>
        [ERDBit((int)eAdrDevice.D_LockState, 0)]
        public bool Protection { get; set; }

        /// <summary>
        /// Up to 8 characters in bytes 16–23.
        /// </summary>
        [ERDString((int)eAdrDevice.D_LockPw, 8)]
        public string Password { get; set; }


        #endregion

        #region Descriptions

        /// <summary>
        /// Each description uses a 12-byte string slot.
        /// </summary>
        [ERDString((int)eAdrDescriptions.D_Device, 12)]
        public string Description { get; set; }

        [ERDString((int)eAdrDescriptions.D_DiffPress, 12)]
        public string DescriptionPressure { get; set; }

        [ERDString((int)eAdrDescriptions.D_Rel, 12)]
        public string DescriptionRelay { get; set; }

        /// <summary>
        /// Uses the probe slot at offset 68.
        /// </summary>
        [ERDString((int)eAdrDescriptions.D_Probe, 12)]
        public string DescriptionHC2 { get; set; }

        [ERDString((int)eAdrDescriptions.D_AIn, 12)]
        public string DescriptionAnalogIn { get; set; }

        [ERDString((int)eAdrDescriptions.D_AirFlF, 12)]
        public string DescriptionFlow { get; set; }

        [ERDString((int)eAdrDescriptions.D_AirFlV, 12)]
        public string DescriptionVFlow { get; set; }

        [ERDString((int)eAdrDescriptions.D_AmbiPressure, 12)]
        public string DescriptionAmbientPressure { get; set; }

        /// <summary>
        /// Last description slot, 128–139.
        /// </summary>
        [ERDString((int)eAdrDescriptions.D_PT100, 12)]
        public string DescriptionPT100 { get; set; }
        #endregion

        #region Units
        //immer enums
        [ERDEnum((int)eAdrUnit.U_Humi)]
        public eHumiUnit UnitHumi { get; set; }

        /// <summary>
        /// Enum properties are stored at the slot given by their eAdrUnit entry.
        /// </summary>
        [ERDEnum((int)eAdrUnit.U_Temp)]
        public eTempUnit UnitTemp { get; set; }

        [ERDEnum((int)eAdrUnit.U_AmbiPress)]
        public eAmbiPressUnit UnitAmbiPressure { get; set; }

        [ERDEnum((int)eAdrUnit.U_Enthalpy)]
        public eEnthalpyUnit UnitEnthalpy { get; set; }

        /// <summary>
        /// Concentration1 holds the volume unit at 216; Concentration2 holds the weight unit at
        /// 218.
        /// </summary>
        [ERDEnum((int)eAdrUnit.U_ConcVol)]
        public eConcVolUnit UnitConcentration1 { get; set; }

        [ERDEnum((int)eAdrUnit.U_ConcWeight)]
        public eConcWeightUnit UnitConcentration2 { get; set; }

        [ERDEnum((int)eAdrUnit.U_DiffPress)]
        public eDiffPressUnit UnitDiffPressure { get; set; }

        //Strings
        [ERDString((int)eAdrUnit.U_HumiStr, 6)]
        public string UnitHumiString { get; set; }

        /// <summary>
        /// Up to 4 characters at 240–243.
        /// </summary>
        [ERDString((int)eAdrUnit.U_AIn, 4)]
        public string UnitAnalogIn { get; set; }

        //Flow
        [ERDEnum((int)eAdrUnit.U_AirFlF)]
        public eFlowUnit UnitFlow { get; set; }

        /// <summary>
        /// Volume-flow unit at offset 230.
        /// </summary>
        [ERDEnum((int)eAdrUnit.U_AirFlV)]
        public eVFlowUnit UnitVFlow { get; set; }

        /// <summary>
        /// Area unit at offset 232, shared with display row 4's Area choice.
        /// </summary>
        [ERDEnum((int)eAdrUnit.U_AirFlA)]
        public eAreaUnit UnitArea { get; set; }

        #endregion

        #region Fixvalues

        /// <summary>
        /// Flag bits 0 to 7 of byte 256; each switches on the matching float fix value below.
        /// </summary>
        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableDP)]
        public bool FixValueDPEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableHumi)]
        public bool FixValueHumiEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableTemp)]
        public bool FixValueTempEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableCalc)]
        public bool FixValueCalcEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableAIn)]
        public bool FixValueAnalogInEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableAmbiP)]
        public bool FixValueAmbientPressureEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableFlow)]
        public bool FixValueFlowEnable { get; set; }

        [ERDBit(((int)eAdrFix.F_EnableBits1), (int)FixValue1Bits.EnableVFlow)]
        public bool FixValueVFlowEnable { get; set; }

        /// <summary>
        /// 4-byte float at 258–261; the next fix value starts at 262.
        /// </summary>
        [ERDFloat((int)eAdrFix.F_DiffPress)]
        public float FixValueDP { get; set; }

        [ERDFloat((int)eAdrFix.F_Humi)]
        public float FixValueHumi { get; set; }

        [ERDFloat((int)eAdrFix.F_Temp)]
        public float FixValueTemp { get; set; }

        [ERDFloat((int)eAdrFix.F_Calc)]
        public float FixValueCalc { get; set; }

        [ERDFloat((int)eAdrFix.F_AIn)]
        public float FixValueAnalogIn { get; set; }

        [ERDFloat((int)eAdrFix.F_AmbiP)]
        public float FixValueAmbientPressure { get; set; }

        [ERDFloat((int)eAdrFix.F_Flow)]
        public float FixValueFlow { get; set; }

        /// <summary>
        /// Last fix value, at 286–289.
        /// </summary>
        [ERDFloat((int)eAdrFix.F_VFlow)]
        public float FixValueVFlow { get; set; }

        #endregion

        #region OutputPorts

        /// <summary>
        /// Offset 304 + 0 = 304, the start of the DAC1 block.
        /// </summary>
        [ERDEnum((int)eAdrOut.O_DAC1 + (int)eAdrOut2.O_Select)]
        public eDataSelect Out1Select { get; set; }

        [ERDEnum((int)eAdrOut.O_DAC1 + (int)eAdrOut2.O_Range)]
        public eEndstufe Out1Range { get; set; }

        /// <summary>
        /// Offset 304 + 4 = 308.
        /// </summary>
        [ERDFloat((int)eAdrOut.O_DAC1 + (int)eAdrOut2.O_ScaleLo)]
        public float Out1Low { get; set; }

        [ERDFloat((int)eAdrOut.O_DAC1 + (int)eAdrOut2.O_ScaleHi)]
        public float Out1Hi { get; set; }

        /// <summary>
        /// Stored outside the DAC block, at 340.
        /// </summary>
        [ERDUShort((int)eAdrOut.O_DAC1_LoadRes)]
        public ushort Out1LoadResistor { get; set; }

        //---

        [ERDEnum((int)eAdrOut.O_DAC2 + (int)eAdrOut2.O_Select)]
        public eDataSelect Out2Select { get; set; }

        /// <summary>
        /// Offset 316 + 2 = 318.
        /// </summary>
        [ERDEnum((int)eAdrOut.O_DAC2 + (int)eAdrOut2.O_Range)]
        public eEndstufe Out2Range { get; set; }

        [ERDFloat((int)eAdrOut.O_DAC2 + (int)eAdrOut2.O_ScaleLo)]
        public float Out2Low { get; set; }

        [ERDFloat((int)eAdrOut.O_DAC2 + (int)eAdrOut2.O_ScaleHi)]
        public float Out2Hi { get; set; }

        [ERDUShort((int)eAdrOut.O_DAC2_LoadRes)]
        public ushort Out2LoadResistor { get; set; }

        //---

        [ERDEnum((int)eAdrOut.O_DAC3 + (int)eAdrOut2.O_Select)]
        public eDataSelect Out3Select { get; set; }

        [ERDEnum((int)eAdrOut.O_DAC3 + (int)eAdrOut2.O_Range)]
        public eEndstufe Out3Range { get; set; }

        /// <summary>
        /// Offset 328 + 4 = 332.
        /// </summary>
        [ERDFloat((int)eAdrOut.O_DAC3 + (int)eAdrOut2.O_ScaleLo)]
        public float Out3Low { get; set; }

        [ERDFloat((int)eAdrOut.O_DAC3 + (int)eAdrOut2.O_ScaleHi)]
        public float Out3Hi { get; set; }

        /// <summary>
        /// Stored outside the DAC block, at 344.
        /// </summary>
        [ERDUShort((int)eAdrOut.O_DAC3_LoadRes)]
        public ushort Out3LoadResistor { get; set; }
        #endregion

        #region Display

        /// <summary>
        /// Rows 1 to 3 use eDisplaySel123, so they cannot pick Area.
        /// </summary>
        [ERDEnum((int)eAdrDisp.D_Row1)]
        public eDisplaySel123 DisplayRow1 { get; set; }

        [ERDEnum((int)eAdrDisp.D_Row2)]
        public eDisplaySel123 DisplayRow2 { get; set; }

        [ERDEnum((int)eAdrDisp.D_Row3)]
        public eDisplaySel123 DisplayRow3 { get; set; }

        /// <summary>
        /// Row 4 uses eDisplaySel4, which adds Area.
        /// </summary>
        [ERDEnum((int)eAdrDisp.D_Row4)]
        public eDisplaySel4 DisplayRow4 { get; set; }

        /// <summary>
        /// The color is packed into the 2-byte slot at 362; XmlElement sets the element name used
        /// for XML.
        /// </summary>
        [ERDUShortColor((int)eAdrDisp.D_PixCol)]
        [XmlElement("PixelColorStr")]
        public Color PixelColor { get; set; }

        [ERDUShortColor((int)eAdrDisp.D_PixColAlarm)]
        [XmlElement("PixelColorAlarmStr")]
        public Color PixelColorAlarm { get; set; }

        [ERDUShortColor((int)eAdrDisp.D_PixColPreAlarm)]
        [XmlElement("PixelColorPreAlarmStr")]
        public Color PixelColorPreAlarm { get; set; }

        [ERDUShortColor((int)eAdrDisp.D_BackColor)]
        [XmlElement("BackgroundColorStr")]
        public Color BackgroundColor { get; set; }

        /// <summary>
        /// Stores the step position from eDisplayDim, not a percentage.
        /// </summary>
        [ERDEnum((int)eAdrDisp.D_Dimm)]
        public eDisplayDim BacklightBrightness { get; set; }

        #endregion

        #region Calculation

        /// <summary>
        /// DEWPOINT_DP = 0,
        /// FROSTPOINT_FP,
        /// WETBULB_Tw,
        /// ENTHALPY_H,
        /// VAPOR_CONC_Dv,
        /// SPEC_HUMI_Q,
        /// MIXING_RATIO_R,
        /// CONC_AT_SAT_Dvs,
        /// PARTIAL_PR_E,
        /// SATURATION_PR_Ew
        /// </summary>
        [ERDEnum((int)eAdrCalculation.C_CalcType)]
        public eCalculation Calculation { get; set; }

        #endregion

        #region Alarms

        #region Alarm enable
        /// <summary>
        /// Bits 0 to 6 of byte 416, one per quantity in the order of Alarm1Bits.
        /// </summary>
        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.DiffPressureEnable)]
        public bool AlarmDPEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.HumiEnable)]
        public bool AlarmHumiEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.TempEnable)]
        public bool AlarmTempEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.CalcEnable)]
        public bool AlarmCalcEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.AnalogInEnable)]
        public bool AlarmAnalogInEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.FlowEnable)]
        public bool AlarmFlowEnable { get; set; }

        [ERDBit((int)eAdrAlarm.A_Bits1, (int)Alarm1Bits.VFlowEnable)]
        public bool AlarmVFlowEnable { get; set; }
        #endregion

        #region Grenzwerte

        /// <summary>
        /// First of the five diff-pressure floats, at 418–421.
        /// </summary>
        [ERDFloat((int)eAdrAlarm.A_DiffPressLow)]
        public float AlarmDPLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_DiffPressHi)]
        public float AlarmDPHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_DiffPressHy)]
        public float AlarmDPHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreDiffPressLow)]
        public float PreAlarmDPLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreDiffPressHi)]
        public float PreAlarmDPHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_HumiLow)]
        public float AlarmHumiLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_HumiHi)]
        public float AlarmHumiHi { get; set; }

        /// <summary>
        /// Hysteresis for humidity, at 446–449.
        /// </summary>
        [ERDFloat((int)eAdrAlarm.A_HumiHy)]
        public float AlarmHumiHy { get; set; }
        [ERDFloat((int)eAdrAlarm.A_PreHumiLow)]
        public float PreAlarmHumiLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreHumiHi)]
        public float PreAlarmHumiHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_TempLow)]
        public float AlarmTempLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_TempHi)]
        public float AlarmTempHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_TempHy)]
        public float AlarmTempHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreTempLow)]
        public float PreAlarmTempLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreTempHi)]
        public float PreAlarmTempHi { get; set; }


        [ERDFloat((int)eAdrAlarm.A_CalcLow)]
        public float AlarmCalcLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_CalcHi)]
        public float AlarmCalcHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_CalcHy)]
        public float AlarmCalcHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreCalcLow)]
        public float PreAlarmCalcLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreCalcHi)]
        public float PreAlarmCalcHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_AInLow)]
        public float AlarmAnalogInLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_AInHi)]
        public float AlarmAnalogInHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_AInHy)]
        public float AlarmAnalogInHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreAInLow)]
        public float PreAlarmAnalogInLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreAInHi)]
        public float PreAlarmAnalogInHi { get; set; }
        /// <summary>
        /// The flow group starts at 518, 20 bytes after the analog-input group at 498.
        /// </summary>
        [ERDFloat((int)eAdrAlarm.A_FlowLow)]
        public float AlarmFlowLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_FlowHi)]
        public float AlarmFlowHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_FlowHy)]
        public float AlarmFlowHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreFlowLow)]
        public float PreAlarmFlowLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreFlowHi)]
        public float PreAlarmFlowHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_VFlowLow)]
        public float AlarmVFlowLow { get; set; }

        [ERDFloat((int)eAdrAlarm.A_VFlowHi)]
        public float AlarmVFlowHi { get; set; }

        [ERDFloat((int)eAdrAlarm.A_VFlowHy)]
        public float AlarmVFlowHy { get; set; }

        [ERDFloat((int)eAdrAlarm.A_PreVFlowLow)]
        public float PreAlarmVFlowLow { get; set; }

        /// <summary>
        /// Last alarm float, at 554–557.
        /// </summary>
        [ERDFloat((int)eAdrAlarm.A_PreVFlowHi)]
        public float PreAlarmVFlowHi { get; set; }

        #endregion

        #region Relais

        /// <summary>
        /// Each quantity's relay trigger uses the 0 to 3 values of eRelaisAlarmMode.
        /// </summary>
        [ERDEnum((int)eAdrRelais.R_SrcDp)]
        public eRelaisAlarmMode RelaisDiffPressureAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcHumi)]
        public eRelaisAlarmMode RelaisHumiAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcTemp)]
        public eRelaisAlarmMode RelaisTempAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcCalc)]
        public eRelaisAlarmMode RelaisCalcAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcAIn)]
        public eRelaisAlarmMode RelaisAnalogInAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcFlow)]
        public eRelaisAlarmMode RelaisFlowAlarm { get; set; }

        [ERDEnum((int)eAdrRelais.R_SrcVFlow)]
        public eRelaisAlarmMode RelaisVFlowAlarm { get; set; }

        /// <summary>
        /// Bits 0 and 1 of the same byte at 590 choose the switch-off conditions.
        /// </summary>
        [ERDBit((int)eAdrRelais.R_OffFlags, (int)RelaisOffBits.EndOfAlarm)]
        public bool RelaisOffEndOfAlarm { get; set; }

        [ERDBit((int)eAdrRelais.R_OffFlags, (int)RelaisOffBits.AfterMaxTime)]
        public bool RelaisOffAfterMaxTime { get; set; }

        /// <summary>
        /// Counts in tenths of a second, so 50 means 5 s.
        /// </summary>
        [ERDUShort((int)eAdrRelais.R_OnDelay)]
        public ushort RelaisAlarmOnDelay { get; set; }

        [ERDUShort((int)eAdrRelais.R_AlarmTimeout)]
        public ushort RelaisAlarmTimeout { get; set; }

        /// <summary>
        /// Bit 0 of the byte at 596.
        /// </summary>
        [ERDBit((int)eAdrRelais.R_Mute, 0)]
        public bool RelaisMute { get; set; }

        [ERDUShort((int)eAdrRelais.R_MuteDelay)]
        public ushort RelaisMuteDelay { get; set; }

        #endregion

        #region Analog-In

        /// <summary>
        /// Bit 0 of byte 608.
        /// </summary>
        [ERDBit((int)eAdrAnalogIn.A_Bits1, (int)Analog1Bits.InputAutoUnit)]
        public bool AnalogInAutoUnit { get; set; }

        /// <summary>
        /// Selects voltage (0) or current (1) input.
        /// </summary>
        [ERDEnum((int)eAdrAnalogIn.A_AInSelect)]
        public eAnalogIn AnalogInType { get; set; }

        /// <summary>
        /// The input range low and high values are floats at 612 and 616; the scale values follow
        /// at 620 and 624.
        /// </summary>
        [ERDFloat((int)eAdrAnalogIn.A_AInRangeLo)]
        public float AnalogInRangeLow { get; set; }

        [ERDFloat((int)eAdrAnalogIn.A_AInRangeHigh)]
        public float AnalogInRangeHigh { get; set; }

        [ERDFloat((int)eAdrAnalogIn.A_AInScaleLo)]
        public float AnalogInScaleLow { get; set; }

        [ERDFloat((int)eAdrAnalogIn.A_AInScaleHi)]
        public float AnalogInScaleHigh { get; set; }

        #endregion

        #region Ethernet
        /// <summary>
        /// Bit 0 of byte 640.
        /// </summary>
        [ERDBit((int)eAdrEthernet.D_Bits1, (int)Ethernet1Bits.DHCPEnable)]
        public bool DHCP { get; set; }

        /// <summary>
        /// 4-byte address at 642–645.
        /// </summary>
        [ERDIPAddress((int)eAdrEthernet.D_IP)]
        public IPAddress IP { get; set; }

        [ERDIPAddress((int)eAdrEthernet.D_DHCP_IP)]
        public IPAddress DhcpIp { get; set; }
        #endregion

        #region RS485

        /// <summary>
        /// 2-byte station address at 672.
        /// </summary>
        [ERDUShort((int)eAdrRS485.R_Addr)]
        public ushort RS485Address { get; set; }

        /// <summary>
        /// Byte order used by the Modbus protocol, stored at 674.
        /// </summary>
        [ERDEnum((int)eAdrRS485.R_ModBusMode)]
        public eModbusMode ModbusMode { get; set; }

        #endregion

        #region Switches

        /// <summary>
        /// Bit 0 of the lock byte at 690.
        /// </summary>
        [ERDBit((int)eAdrSwitches.S_Lock, 0)]
        public bool SwitchLockState { get; set; }

        /// <summary>
        /// 2-byte code at 692.
        /// </summary>
        [ERDUShort((int)eAdrSwitches.S_Code)]
        public ushort SwitchCode { get; set; }

        #endregion

        #region Valve

        /// <summary>
        /// Unsigned 4-byte value at 706–709.
        /// </summary>
        [ERDUInt((int)eAdrValves.V_ZAdjRep)]
        public uint ValvesZeroAdjustRepeatTime { get; set; }

        #endregion

        #region Flow

        /// <summary>
        /// Bit 0 of byte 720.
        /// </summary>
        [ERDBit((int)eAdrFlow.F_Bits1, (int)Flow1Bits.FlowEnable)]
        public bool FlowEnable { get; set; }

        [ERDFloat((int)eAdrFlow.F_Area)]
        public float FlowArea { get; set; }

        /// <summary>
        /// Float at 726–729.
        /// </summary>
        [ERDFloat((int)eAdrFlow.F_KLFact)]
        public float FlowKLFact { get; set; }
        #endregion

        #region Bluetooth

        /// <summary>
        /// Up to 6 characters at 754–759.
        /// </summary>
        [ERDString((int)eAdrBluetooth.Bt_Name, 6)]
        public string BluetoothName { get; set; }//6Byte ASCII

        /// <summary>
        /// 2-byte number at 760.
        /// </summary>
        [ERDUShort((int)eAdrBluetooth.Bt_Nr)]
        public ushort BluetoothNumber { get; set; }

        #endregion


        #endregion

        /// <summary>
        /// Command that asks the device for the whole block in one read.
        /// </summary>
        public string ReadCommand
        {
            // With START 1024 and LENGTH 1024, this gives "ERD 0;01024;1024;".
            get { return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        public void SetData(string data)
        {
            // RemoveEmptyEntries drops the empty piece after a trailing ';' and any empty piece
            // between doubled ones, so "12;0;255;" yields three bytes.
            string[] achar = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < achar.Length; i++)
            {
                // At most LENGTH values are taken, and any further ones are ignored; a shorter
                // list leaves the rest of the buffer as it was.
                if (_Data.Length <= i)
                    break;
                // byte.Parse throws on text that is not a number or on a value outside 0 to 255,
                // and then TakeData is not reached.
                _Data[i] = byte.Parse(achar[i]);
            }
            // Properties are refreshed only after the whole list has been copied into the buffer.
            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                // Must match the line count built in Data; 1024 / 32 gives 32 "EWR" entries.
                int linenumber = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                string[] ret = new string[linenumber];
                for (int i = 0; i < linenumber; i++)
                    ret[i] = "EWR";
                List<string> commands = ret.ToList();
                // A closing "TST" comes after the write commands, making 33 entries.
                commands.Add("TST");
                ret = commands.ToArray();
                return ret;
            }
        }

        public string[] Data
        {
            get
            {
                // Properties are written into the buffer first, so the lines show the current
                // property values.
                ERDSerializer.PutData(this, _Data);
                string[] ret = new string[(int)Math.Ceiling((double)LENGTH / LINELENGTH)];
                for (int i = 0; i < ret.Length; i++)
                {
                    string line = String.Format("0;{0:00000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = i * LINELENGTH + j;
                        // Guards a final partial line: if LENGTH were 1000, there would still be
                        // 32 lines, and the last would hold 8 bytes.
                        if (index >= _Data.Length)
                            break;
                        // Each byte is written as three digits and a ';', so 5 becomes "005;".
                        line = String.Format("{0}{1:000};", line, _Data[index]);
                    }
                    ret[i] = line;
                }
                List<string> commands = ret.ToList();
                // A closing entry is added so that Data, like Commands, has 33 entries.
                commands.Add("1;0;0");
                ret = commands.ToArray();
                return ret;
            }
        }
    }
}
