/*
 * Enums for the device command set: adjustment selectors, calculated outputs, analog output (DAC)
 * settings, display options, firmware identifiers, Modbus serial parameters and test-mode
 * subcommands. Several enums give explicit byte-sized values that match the hex codes in their doc
 * comments. Most others rely on C#'s implicit numbering from 0, so the declaration order is also
 * the numeric value, and inserting or reordering a member changes the value of every member after
 * it.
 */
using System;

namespace AltaTix.Device.HF5AEnums
{
    ///<summary>
    /// SetCmdVal[3], AdjustData enum
    /// 0x55 local factory calibration offset
    /// 0xAA local customer adjustment offset
    /// </summary>
    public enum AdjustData : int
    {
        /// <summary>
        /// 85 and 170 are the bytes 0x55 and 0xAA named in the summary above.
        /// </summary>
        FACTORY_DATA = 85,
        USER_DATA = 170,
    }
    /// <summary>
    /// Uses the same 0x55 and 0xAA bytes as AdjustData, plus 0x77 (119) for clearing everything.
    /// </summary>
    public enum AdjustOrClear : int
    {
        CLEAR_ADJUSTMENT = 85,
        /// <summary>
        ///  (0x77) clear all adjustments 
        /// </summary>
        CLEAR_ALL = 119,
        DO_ADJUSTMENT = 170,
    }
    /// <summary>
    /// NoCalc is 0, and the rest count up implicitly, so VolumeMixingRatio is 12.
    /// </summary>
    public enum Calculation : int
    {
        NoCalc = 0,
        DewPoint,
        Frostpoint,
        Wetbulb,
        Enthalpy,
        PsychrDifference,
        VaporConcentrationDv,
        SpecificHumidityQ,
        MixingRatioR,
        PartialPressureE,
        SaturationPressureEw,
        SaturationConcentrationDvs,
        VolumeMixingRatio
    }
    public enum DacNumber : int
    {
        DAC_1,
        DAC_2,
    }
    /// <summary>
    /// LOW_Value is 0 and HIGH_Value is 1.
    /// </summary>
    public enum DacLevel : int
    {
        LOW_Value,
        HIGH_Value,
    }
    /// <summary>
    /// Implicitly 0, 1 and 2 in the order listed.
    /// </summary>
    public enum DacRange : int
    {
        DAC_0_TO_5V,

        /// <summary>
        /// 0 to 10V
        /// </summary>
        DAC_0_TO_10V,

        /// <summary>
        /// 0 to 20mA
        /// </summary>
        DAC_0_TO_20mA,
    }

    /// <summary>
    /// Eleven steps, 0 to 10. The number in each name is ten times its value, so BR70 is 7.
    /// </summary>
    public enum DisplayBrightness : int
    {
        BR0,
        BR10,
        BR20,
        BR30,
        BR40,
        BR50,
        BR60,
        BR70,
        BR80,
        BR90,
        BR100
    }

    /// <summary>
    /// Contrast_0 is value 5. The number in a name is (value − 5) × 10, so Contrast_minus30 is 2
    /// and Contrast_plus50 is 10.
    /// </summary>
    public enum DisplayContrast : int
    {
        Contrast_minus50,
        Contrast_minus40,
        Contrast_minus30,
        Contrast_minus20,
        Contrast_minus10,
        Contrast_0,
        Contrast_plus10,
        Contrast_plus20,
        Contrast_plus30,
        Contrast_plus40,
        Contrast_plus50,
    }

    public enum DisplayOnOff : int
    {
        OFF,
        ON
    }

    /// <summary>
    /// DEC_1 is 0 and DEC_2 is 1, so the value is one less than the number in the name.
    /// </summary>
    public enum DispDecimal : int
    {
        DEC_1 = 0x00,
        DEC_2 = 0x01,
    }
    public enum ErrorValue : int
    {
        FIX_VALUE,
        MIN_VALUE,
        MAX_VALUE
    }


    /// <summary>
    /// Each Description attribute holds the display text for its member. Members up to Log_D_L are
    /// numbered implicitly from 0, which makes Converter 5 and Log_D_L 27. The explicit values then
    /// start at 29, so no member has the value 28. Inserting a member before HC_TCD shifts every
    /// implicit value after it but not the explicit ones.
    /// </summary>
    public enum FirmwareID : int
    {
        [System.ComponentModel.Description("HC2x / Unknown")]
        HC2x,

        [System.ComponentModel.Description("LOG-L")]
        LogL,

        [System.ComponentModel.Description("MLOG-T")]
        MLogT,

        [System.ComponentModel.Description("Gateway")]
        Gateway,

        [System.ComponentModel.Description("HC-D")]
        HCD,

        /// <summary>
        /// 5 Converter ID For RJ45 Converter
        /// </summary>
        [System.ComponentModel.Description("RMS-Converter")]
        Converter,

        [System.ComponentModel.Description("LOG-868")]
        Log868,


        [System.ComponentModel.Description("MLOG-MDI")]
        MLogMDI,

        [System.ComponentModel.Description("MLOG-LGT")]
        MLogLGT,

        [System.ComponentModel.Description("MLOG-ADC")]
        MLogADC,

        [System.ComponentModel.Description("LAN Logger DI")]
        LAN_Logger_DI,

        [System.ComponentModel.Description("LAN Display")]
        LAN_Display,

        [System.ComponentModel.Description("RF Display")]
        RF_Display,

        [System.ComponentModel.Description("LAN Logger NTC")]
        LAN_Logger_NTC,

        [System.ComponentModel.Description("Android Display")]
        Android_Display,

        [System.ComponentModel.Description("LAN DO")]
        LAN_DO,

        [System.ComponentModel.Description("MLOG-HT")]
        MLogHT,

        [System.ComponentModel.Description("Wireless Logger ADC")]
        Wifi_LogADC,


        [System.ComponentModel.Description("HC-D IC")]
        HCD_IC,

        [System.ComponentModel.Description("HC-D LDP")]
        HCD_LDP,

        [System.ComponentModel.Description("Standalone Gateway")]
        SA_Gateway,

        [System.ComponentModel.Description("Probe differential pressure")] //MRBU
        Probe_DiffP,

        [System.ComponentModel.Description("Probe CO2")]   //TR_CO2
        Probe_CO2,

        [System.ComponentModel.Description("LOG-T30-L")]
        LogT30L,

        [System.ComponentModel.Description("LOG-T30-868")]
        LogT30_868,

        [System.ComponentModel.Description("MLOG-BT")]
        MLog_BT,

        [System.ComponentModel.Description("LOG-ADC-L")]
        Log_ADC_L,

        [System.ComponentModel.Description("Display Logger")]
        Log_D_L,

        /// <summary>
        /// Explicit from here on, so these values do not depend on how many members come before
        /// them.
        /// </summary>
        [System.ComponentModel.Description("HC-TCD")]
        HC_TCD = 29,

        [System.ComponentModel.Description("HC2A Update")]
        HC2A_Update = 30,

        [System.ComponentModel.Description("HF5A-3")]
        HF5A = 31,

        [System.ComponentModel.Description("HF5A-2")]
        HF52A = 32,

        [System.ComponentModel.Description("HF5A-D")]
        HF5AD = 33,
    }

    /// <summary>
    /// The value is an index from 0 to 5, not the baud rate itself. The rate is carried only in the
    /// name.
    /// </summary>
    public enum ModbusBaudrate: int
    {
        BAUDRATE_9600 = 0,
        BAUDRATE_19200,
        BAUDRATE_38400,
        BAUDRATE_57600,
        BAUDRATE_76800,
        BAUDRATE_115200,
    }
    /// <summary>
    /// NO_SWAP is 0, and the other orders follow as 1 to 3.
    /// </summary>
    public enum ModbusByteOrder : int
    {
        NO_SWAP = 0,
        BYTE_WORD_SWAP,
        BYTE_SWAP,
        WORD_SWAP,
    }
    /// <summary>
    /// NONE_PARITY is 0, EVEN_PARITY 1 and ODD_PARITY 2.
    /// </summary>
    public enum ModbusParityBit : int
    {
        NONE_PARITY = 0, //BITACK 0
        EVEN_PARITY,
        ODD_PARITY, //BITACK 2
    }
    public enum ModbusStopBit : int
    {
        STOP_BIT_1 = 0,
        STOP_BIT_2,
    }
    
    /// <summary>
    /// Endstufe0_5V through Endstufe4_20mA are implicitly 0 to 3.
    /// </summary>
    public enum OutputRange : int
    {
      Endstufe0_5V,
      Endstufe0_10V,
      Endstufe0_20mA,
      Endstufe4_20mA,
    };
    
    /// <summary>
    /// The first four members have the same values as in OutputRange. Endstufe0_1V adds 4.
    /// </summary>
    public enum OutputRangeExtended : int
    {
        Endstufe0_5V,
        Endstufe0_10V,
        Endstufe0_20mA,
        Endstufe4_20mA,
        Endstufe0_1V,
    };

    public enum OutputSource : int
    {
        None=0,
        Input1,
        Input2,
        Calc,
    };
    
    /// <summary>
    /// Temp is 2 here, the same value as OutputSourceTemp.Temp.
    /// </summary>
    public enum OutputSourceTypePredefined : int
    {
        None=0,
        Humi,
        Temp,
        Calc,
    };
    
    /// <summary>
    /// Temp is set to 2 so it matches the Temp value in OutputSourceTypePredefined.
    /// </summary>
    public enum OutputSourceTemp : int
    {
        None=0,
        Temp=2,
    };
    
    public enum OutputUnit : int {
        Metric  = 0,
        English,
    };

    ///<summary>
    /// 0x00 TestMode Reset
    /// 0x01 TestMode Delete flash Page
    /// 0x02 TestMode Delete flash
    /// 0x03 TestMode Read Flash Page
    /// 0x04 TestMode Write Flash Page
    /// 0x05 TestMode Read Errors
    /// 0x06 TestMode Activate Simulaion Values
    /// 0x07 TestMode Read Revisions
    /// 0x08 TestMode LED Control
    /// 0x09 TestMode Display Control
    /// 0x0A Testmode Display Backlight
    /// 0x0B Testmode Restore Default Values
    /// 0xFF Testmode NFC activation
    /// </summary>
    public enum TestCommand:int
    {
      /// <summary>
      /// Members up to RestoreDefaultValues are numbered implicitly 0 to 11 (0x0B), matching the
      /// list above. DisableProbeForward is set to 12 (0x0C) and TestNFC to 255 (0xFF).
      /// </summary>
      Reset = 0x00,
      DeleteFlashPage,
      DeleteFlash,
      ReadFlashPage,
      WriteFlashPage,
      ReadErrors,
      ActivateSimulationValues,
      ReadRevision,
      SetLED,
      SetDisplay,
      SetDisplayBacklight,
      RestoreDefaultValues,
      DisableProbeForward= 0x0C,
      TestNFC =255,
    }

    /// <summary>
    /// ClearDisplay to SetGPVPixels2 are 0 to 3. ExitTest is set to 255.
    /// </summary>
    public enum TestDisplay:int
    {
        ClearDisplay,
        SetAllPixels,
        SetGPVPixels1, 
        SetGPVPixels2,
        ExitTest = 255,
    }
    /// <summary>
    /// ExitTest here is implicitly 3, not 255 as in TestDisplay and TestLED.
    /// </summary>
    public enum TestDisplayBacklight:int
    {
        LcdBacklightOff = 0,
        LcdBacklight50,
        LcdBacklight100,
        ExitTest,
    }
    /// <summary>
    /// The LEDs are 0 to 2, and ExitTest is set to 255.
    /// </summary>
    public enum TestLED:int
    {
        GreenLED,
        RedLED,
        OrangeLED,
        ExitTest = 255,
    }
    /////<summary>
    ///// 0x00 Page LevelAdjust Page 4 (Low)
    ///// 0x01 Page LevelAdjust Page 5 (High)
    ///// </summary>
    public enum TestPageLevel:int
    {
        /// <summary>
        /// LowPage is 0 and HighPage is 1.
        /// </summary>
        LowPage = 0x00,
        HighPage,
    }
}
