/*
 * Holds a device's event log as a list of typed entries and turns each entry's raw parameters into
 * readable text. Each subclass of EventDataEntry overrides FormatParameter to interpret Param1,
 * Param2 or the Data bytes for its event kind. The XmlInclude list lets XmlSerializer write and
 * read those subclasses through the base-typed Events list.
 */
namespace AltaTix.Devices.Protocol
{
    using AltaTix.Device;
    using System;
    using System.Xml.Serialization;
    using System.Collections.Generic;
    using wDevicePortable.Attributes;
    using System.Collections;

    [ClassNiceName("Event data")]
    public abstract class EventData
    {
        public List<EventDataEntry> Events { get; set; }

        public EventData()
        {
            // Starts empty so callers can add entries without a null check.
            this.Events = new List<EventDataEntry>();
        }
    }

    /// <summary>
    /// Every subclass that may sit in Events must be listed here; XmlSerializer rejects an unlisted
    /// derived type with an InvalidOperationException.
    /// </summary>
    [XmlInclude(typeof(ErrorResetEventDataEntry))]
    [XmlInclude(typeof(ErrorNoProbeEventDataEntry))]
    [XmlInclude(typeof(ErrorDHCPConflictEventDataEntry))]
    [XmlInclude(typeof(WarningProbeChangedEventDataEntry))]
    [XmlInclude(typeof(InfoSyncEventDataEntry))]
    [XmlInclude(typeof(InfoIntervalEventDataEntry))]
    [XmlInclude(typeof(InfoLogDataReadEventDataEntry))]
    [XmlInclude(typeof(InfoExtSupplyEventDataEntry))]
    [XmlInclude(typeof(InfoCalibrationModeEventDataEntry))]
    [XmlInclude(typeof(ErrorWatchdogTimeoutDataEntry))]
    [XmlInclude(typeof(ErrorDefaultPropertiesLoadedEventDataEntry))]
    [XmlInclude(typeof(WarningFactoryDataSavedEventDataEntry))]
    [XmlInclude(typeof(WarningFirmwareUpdateEventDataEntry))]
    [XmlInclude(typeof(WarningChangePasswordEventDataEntry))]
    public class EventDataEntry
    {
        public DateTime Timestamp { get; set; }

        public EventDataType Type { get; set; }

        public uint Param1 { get; set; }

        public uint Param2 { get; set; }

        /// <summary>
        /// Raw payload for event kinds that need more than the two parameters; formatters that read
        /// it throw if it is null or too short.
        /// </summary>
        public Byte[]? Data { get; set; }

        /// <summary>
        /// Event kinds without a specific formatter show an empty parameter text.
        /// </summary>
        public virtual string FormatParameter => "";
    }

    public class ErrorResetEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            // BitArray indexes bits from the lowest bit of Data[0] upward, and the text layout
            // comes from StringHelper.BitArrayToString; a null Data throws ArgumentNullException.
            get { return StringHelper.BitArrayToString(new BitArray(this.Data)); }
        }
    }

    public class ErrorWatchdogTimeoutDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get { return "Watchdog TimeOut"; }
        }
    }

    public class ErrorNoProbeEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            {
                // Reads the first four bytes in the host's byte order; Data shorter than four
                // bytes makes BitConverter throw.
                UInt32 sn = BitConverter.ToUInt32(Data, 0);
                return $"Serial number of the attached probe: {sn}"; 
            }
        }
    }

    public class ErrorDHCPConflictEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get { return StringHelper.BitArrayToString(new BitArray(this.Data)); }
        }
    }

    public class ErrorDefaultPropertiesLoadedEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get { return StringHelper.BitArrayToString(new BitArray(this.Data)); }
        }
    }

    public class WarningProbeChangedEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            {
                // Needs at least eight bytes: bytes 0-3 hold the old serial and bytes 4-7 the new
                // one.
                UInt32 sn1 = BitConverter.ToUInt32(Data, 0);
                UInt32 sn2 = BitConverter.ToUInt32(Data, 4);
                return $"Old serial {sn1} -> New serial {sn2}"; 
            }
        }
    }

    public class WarningFactoryDataSavedEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get { return "Factory data saved"; }
        }
    }

    public class WarningFirmwareUpdateEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            {
                // Each version is two bytes, major then minor; for Data {1, 2, 1, 3} the text is
                // "FW Old v1.2 -> FW New v1.3".
                string fw1 = $"v{Data[0]}.{Data[1]}";
                string fw2 = $"v{Data[2]}.{Data[3]}";
                return "FW Old " + fw1 + " -> FW New " + fw2; 
            }
        }
    }

    public class WarningChangePasswordEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            {
                // Any non-zero Param1 counts as true.
                bool mode = (Param1 != 0);
                return $"Change PW mode: {mode}"; 
            }
        }
    }

    public class InfoSyncEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            { 
                // Both parameters are split back into four bytes in host order and decoded by
                // DateTimeExtensions.FromUIntBytes, giving the old and the new timestamp.
                DateTime oldDate = DateTimeExtensions.FromUIntBytes(BitConverter.GetBytes(Param1));
                DateTime newDate = DateTimeExtensions.FromUIntBytes(BitConverter.GetBytes(Param2));
                return $"{oldDate} -> {newDate}";
            }
        }
    }

    public class InfoIntervalEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            // Param1 is a count of seconds; 90 gives "00:01:30".
            get { return TimeSpan.FromSeconds(Param1).ToString(); }
        }
    }

    public class InfoLogDataReadEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get 
            { 
                // Shows the two timestamps as "d1 .. d2", decoded the same way as in
                // InfoSyncEventDataEntry.
                DateTime d1 = DateTimeExtensions.FromUIntBytes(BitConverter.GetBytes(Param1));
                DateTime d2 = DateTimeExtensions.FromUIntBytes(BitConverter.GetBytes(Param2));
                return $"{d1} .. {d2}";
            }
        }
    }

    public class InfoExtSupplyEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            // Gives "True" for any non-zero Param1 and "False" for zero.
            get { return (Param1 != 0).ToString(); }
        }
    }

    public class InfoCalibrationModeEventDataEntry : EventDataEntry
    {
        public override string FormatParameter
        {
            get { return (Param1 != 0).ToString(); }
        }
    }

}
