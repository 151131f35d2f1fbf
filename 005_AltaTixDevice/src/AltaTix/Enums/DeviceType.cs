namespace AltaTix.Enums
{
    /// <summary>
    /// Devicetypes
    /// </summary>
    public enum DeviceType : byte
    {
        Unknown = 0x00,      //!Unbekannt

        HCD = 0x01,          //!Hygro-Clip   (Clip 2.0)
        ClipDiffPress = 0x02,//!Diffpress-Clip (Clip 2.0)
        ClipCO2 = 0x03,      //!CO2-Clip     (Clip 2.0)
        TCD = 0x04,	         //!Temp-Clip    (Clip 2.0)
        HC2A = 0x05,         //!Hygro-Clip   (Clip 3.0) - [HTP3xx] 

        LanLoggerOneProbeInput = 0x42,//66, //!1 Unified Probe (“B“)
        LanLoggerDisplay = 0x47,      //71  //!Anzeige (“G“)
        LanLoggerTwoPT100 = 0x4A,     //74  //!2 Temperature(“J“)
        LanLoggerTwoADC = 0x52,       //82  //!2 Externe Spannungsmessung(“R“)
        LanLoggerTwoLogicInput = 0x5A,//90  //!2 Optokoppler(“Z“)

        LanDisplay = 0x63,           //99  //!WlanDisplay (“c“)

        LanTwoLogicOutput = 0x72,//114 //!2 Optocoupler (“r“)

        // the following types ca be used in file-headers 
        Converter = 0x78,     //120
        NetIo = 0x79,         //121 //"y" //(Android) LanLogger over Network 
        Json = 0x7A,          //122 //"z" //(Android)
        AndroidDisplay = 0x7B,//123 //(Android)

        // originally this was LoRa, but we don't use this any more
        RfLoggerOneValue = 0x81,      //129 //!1 Value (should be RF1TC001, “A81“ 0x81)
        RfLoggerOneProbeInput = 0x82, //130 //!1 Unified Probe  (“D82“ 0x82)
        RfLoggerTwoPT100 = 0x8A,      //138 //!2 Temperature(“J“, 0X8A)
        RfLoggerOneAdc = 0x91,        //145 //!1 Externe Spannungsmessung (0x91)
        RfLoggerTwoAdc = 0x92,        //146 //!2 Externe Spannungsmessung, Probe (0x92)
        RfLoggerOneLogicInput = 0x99, //153 //!1 Optocoupler (0x99)

        RfDisplay = 0xA3,  // 163 
        
        // gateways
        LanGateway = 0xC0, // 192
        ConverterWithGateway = 0xF8, // 248
        StandAloneGateway = 0xF9, // 249
    }
}
