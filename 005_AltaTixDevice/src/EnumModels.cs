/*
 * Shared enums for event severity, event codes and audit-trail verbosity, plus a plain struct that
 * holds auto start and stop options and times.
 */
using System;
using System.Xml.Serialization;

namespace AltaTix.Device
{
    public enum EventLevel: Int32
    {
        Information = 0,

        Warning=1,

        Error=2
    }

    /// <summary>
    /// Codes are grouped in thousands by level: 0xxx errors, 1xxx warnings, 2xxx info, 3xxx debug,
    /// 4xxx trace. Leading zeros are still decimal in C#, so Error_HW_Reset_STM is eleven, not an
    /// octal value.
    /// </summary>
    public enum EventDataType: UInt16
    {
        Error_Error = 0000,
        Error_Reset = 0001,
        Error_WatchdogTimeout = 0002,
        Error_BatteryVoltage = 0003,
        Error_NoProbe = 0004,
        Error_DHCPConflict = 0005,
        Error_DefaultPropertiesLoaded = 0006,
        /// <summary>
        /// Written as 0011 but equal to decimal 11, so it follows Error_DefaultPropertiesLoaded (6)
        /// with a gap of unused values.
        /// </summary>
        Error_HW_Reset_STM = 0011,

        Warning_Warning= 1000,
        Warning_BatteryVoltage = 1001,
        Warning_ChangedProbe = 1002,
        Warning_FactoryProperties = 1003,
        Warning_LogDataDeleted = 1004,
        Warning_SoftwareReset = 1005,
        Warning_EventLogDeleted = 1006,
        Warning_FirmwareUpdate = 1007,
        Warning_TimeSync = 1008,
        Warning_CommError = 1009,
        Warning_ChangePasswordProtection = 1010,

        Info_Info = 2000,
        Info_Sync = 2001,
        Info_Interval = 2002,
        Info_Readout = 2003,
        Info_Properties = 2004,
        Info_ExtSupply = 2005,
        Info_Pair = 2006,
        Info_Unpair = 2007,
        Info_CalibrationMode = 2008,
        Info_FactoryAdjustment = 2015,
        Info_UserAdjustment = 2016,
        
        Debug_Debug = 3000,
        Debug_UnableToConnect = 3001,
        Debug_CannotResolveUrl = 3002,
        Debug_NetConfigUpdated = 3002,
        
        Trace_Trace = 4000
    }


    /// <summary>
    /// Uses a similar banding: single digits for faults and alarms, 1001 to 1009 for warnings, and
    /// 2001 upward for notices and state changes.
    /// </summary>
    public enum EventType: UInt16
    {
        UnknownEvent = 0,
        HardwareReset = 1 ,
        Watchdog = 2,
        LowBatt = 3,
        SensorNotConnected = 4,
        DhcpError = 5,
        FactoryReset = 6,
        WebServiceUnconnected = 7,
        DnsError = 8,

        SensorAlarm = 9,

        BatteryReset = 1001,
        SensorReplaced = 1002,
        SaveFactoryData = 1003,
        DeleteLogfile = 1004,
        SoftwareReset = 1005,
        DeleteEvents = 1006,
        FirmwareUpdate = 1007,
        UpdateTime = 1008,
        RfCommunicationError = 1009,

        ChangeIntervall = 2001,
        DownloadData = 2002,
        SaveProperties = 2003,
        SupplyChanged = 2004,
        PairDevice = 2005,
        UnpairDevice = 2006,
        CalibrationMode = 2007,
        WebServiceConnected = 2008,
        DnsOk = 2009,
        DhcpChanged = 2010,
        IpChanged = 2011,
        RfChanged = 2012,
        EnvironmentTemp = 2013,
        Adjust = 2014
    }

    /// <summary>
    /// A mutable value type with public fields, so assigning it copies every field and changing a
    /// copy leaves the original untouched.
    /// </summary>
    public struct AutoStartSettings {
        /// <summary>
        /// Auto Start Option enabled
        /// </summary>
        public bool AutoStartEnable;

        /// <summary>
        /// Auto stop Option enabled
        /// </summary>
        public bool AutoStopEnable;

        /// <summary>
        /// start sample at
        /// </summary>
        public DateTime AutoStartTime;

        /// <summary>
        /// stop sample at
        /// </summary>
        public DateTime AutoStopTime;
    }

    /// <summary>
    /// Stored as one byte. Values rise with verbosity from Off (0) to Trace (5), so comparing the
    /// numbers orders the levels.
    /// </summary>
    public enum AuditTrailLevel : byte 
    {
        Off = 0,
        Error = 1,
        Warning = 2,
        Note = 3,
        Debug = 4,
        Trace = 5
    };
}
