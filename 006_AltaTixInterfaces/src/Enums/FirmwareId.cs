namespace AltaTix.Interfaces.Enums
{
    /// <summary>
    /// driver firmwareids and sometimes versions used for driver reference
    /// </summary>
    public enum FirmwareId : ushort
    {
        // DO NOT just use +1 or -100 or give it another id. These values are some of the first serial numbers.
        // If one of these values is wrong, the device will refuse to work properly. Perhaps HC2 devices and similar  devices don't need a firmwareId.

        Unkown = 0,
        LanLogger = 1,
        RfMiniLogger = 2,
        LanGateway = 3,
        HCD = 4,
        Converter = 5,
        RfLogger = 6,
        RfMiniLoggerDi = 7,
        RfMiniLoggerLight = 8,
        RfMiniLoggerAdc = 9,
        LanLoggerDi = 10,
        LanDisplay = 11,
        RfDisplay = 12,
        LanLoggerNTC = 13,
        AndroidMonitor = 14,
        LanDo = 15,
        RfMiniLoggerIxdalinHT = 16,
        RfLoggerAdc = 17,
        HCD_IC = 18,
        HCD_LDP = 19,
        StandAloneGateway = 20,
        Clip_DiffPress = 21,
        Clip_CO2 = 22,
        LanLoggerPT100 = 23,
        RfLoggerPT100 = 24,
        RfMiniLoggerIxdalinBT = 25,
        LanAdc = 26,
        LanLoggerD = 27,
        WifiLogger = 28,
        TCD = 29,
        HC2A = 30,
        HF5A = 31,
        HF5A2 = 32,
        HF5AD = 33,
        HF3A = 36,
        HF32A = 37,
        HL2P = 38,

        // The following devices are models that uses the universal drivers
        UNIVERSAL_FW_UPDATE = 254,


        // HUMItransmitter RS 4-20mA 3-points
        HC2 = 1002, // HumiTransmitter RS4-20mA 3-Points
        HC2neu = 1003,
        HF73A = 1004,
        HC2ICKA = 1005, // ICK Conversion Transmitter 4-20mA RS485 (Cat: HC2ICKA)
        HL1D = 1006,

        // Datexel
        DatExel8017IV = 2001,
        DatExel8017V = 2002,
        DatExel8014 = 2003,
    }
}
