namespace AltaTix.Interfaces.Enums
{
    public enum MeasurePointType : ushort
    {
        /// <summary>
        /// Analog/Digital Wert
        /// </summary>
        Adc = 0x0000,          // Analog/Digital converter in consts ist ???                               
        /// <summary>
        /// relative Feuchte
        /// </summary>
        Humi = 0x0001,          // relative humidty in % 
        /// <summary>
        /// Temperatur
        /// </summary>
        Temp = 0x0002,          // temperature in °C
        /// <summary>
        /// Wasseraktivität
        /// </summary>
        Aw       = 0x0003,      // water activity

        /// <summary>
        /// Partikeldetektor
        /// </summary>
        Particle = 0x0004,
        /// <summary>
        /// Taupunkt
        /// </summary>
        DewPoint = 0x0010,      // pressure dew point temperature in °C or °F
        /// <summary>
        /// Frosttaupunkt
        /// </summary>
        FrostPoint = 0x0011,    // pressure frost point temperature in °C °F
        /// <summary>
        /// Kohlendioxid
        /// </summary>
        CO2 = 0x0020,           // Kohlendioxid in ppm
        /// <summary>
        /// Helligkeit
        /// </summary>
        Light = 0x0021,         // Light intensity in Lux
        /// <summary>
        /// Luftdruck
        /// </summary>
        Pressure = 0x0030,      // Near static absolute pressure of Air in hPa or other unit
        /// <summary>
        /// Differenzdruck
        /// </summary>
        DiffPressure = 0x0031,  // Near static pressure different to atmosphere in Pa or other unit
        /// <summary>
        /// Strömungsgeschwindigkeit
        /// </summary>
        FlowVelocity = 0x0032,  // Flow velocity in m/s or other unit
        /// <summary>
        /// Volumenstrom
        /// </summary>
        FlowVolume = 0x0033,    // Flow Volume in m3/h or other unit
        Conductivity = 0x0034,  // electrical conductivity
        LeafWetness = 0x0035,   // leaf wetness
        /// <summary>
        /// Logikeingang
        /// </summary>
        LogicInput = 0x003E,        // Logic input channel in boolean - type MeasureBoolean
        /// <summary>
        /// Logikausgang
        /// </summary>
        LogicOutput = 0x003F,       // Logic output channel in boolean - type MeasureBoolean

        /// <summary>
        /// calculated dew point temperature
        /// </summary>
        CalcedDewPoint = 0x0064,    // Taupunkttemperatur in °C
        /// <summary>
        /// calculated frost point temperature
        /// </summary>
        CalcedFrostpoint = 0x0065,  // Frostpunkttemperatur in °C
        /// <summary>
        /// Feuchtkugeltemperatur
        /// </summary>
        Wetbulb = 0x0066,       // Feuchtkugeltemperatur in °C, Boschlogger
        /// <summary>
        /// Enthalpie
        /// </summary>
        Enthalpy = 0x0067,      // Enthalpie in kJouls/kg
        /// <summary>
        /// Psychrometrische Differenz
        /// </summary>
        PsychrDifference = 0x0068,
        /// <summary>
        /// Dampfkonzentration
        /// </summary>
        VaporConcentrationDv = 0x0069,
        /// <summary>
        /// Spezifische Feuchte
        /// </summary>
        SpecificHumidityQ = 0x006a,
        /// <summary>
        /// Mischungsverhältnis
        /// </summary>
        MixingRatioR = 0x006b,      // Mischungsverhältnis (mixing ratio) r 
        /// <summary>
        /// Wasserdampf-Partialdruck
        /// </summary>
        PartialPressureE = 0x006c,  // Wasserdampf-Partialdruck (partial pressure of water vapour) e
        /// <summary>
        /// Absoluter Sättigungsdruck
        /// </summary>
        SaturationPressureEw = 0x006d,  // Absoluter Sättigungsdruck (saturation pressure) E(w)w
        /// <summary>
        /// Gesättigte Feuchte
        /// </summary>
        SaturationConcentrationDvs = 0x006e,  // Gesättigte Feuchte (saturation concentration) Dvs 
        /// <summary>
        /// Volumenmischungsverhältnis
        /// </summary>
        VolumeMixingRatio = 0x006f,

        Humidex = 112, // Comfort
        HumiCorr = 0x0071,      // corrected relative humidity of a logger
        TempCorr = 0x0072,      // corrected temperature of a logger

        /// <summary>
        /// Differenz
        /// </summary>
        Difference = 0x00c8,      // difference of two measure values
        /// <summary>
        /// Verhältnis
        /// </summary>
        Ratio      = 0x00c9,      // ratio of two measure values

        /// <summary>
        /// Unbenutzt
        /// </summary>
        Unused = 0x00ff,      // Text for unused channels caused by PC software 

        // --------- meta measurements for datalogger -------------

        LogicCounter = 0x012c,          // counter of logic measure status changes
        AlarmCounter = 0x012d,          // counter of alarm event of device
        MeasurepointAlarmCounter = 0x012e,  // counter of alarm event in measure values
        ActionCounter = 0x012f,         // counter of reached action event of device
        DeviceUpdateCounter = 0x0130,           // counter of firmware updates

        VirtualKey = 0x0190,        // virtual Key event counter
    };
}
