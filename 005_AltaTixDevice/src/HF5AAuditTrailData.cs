/*
 * Reads the device audit trail and turns the raw reply into a list of typed event entries.
 * SerializeReadParameter sends ReadAuditFileNr along with read command 24,1. DeSerialize then
 * hands the whole reply buffer to ParseEvents, which walks fixed-format records after a 15-byte
 * header and stores the result in Events, replacing any earlier list.
 */
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Devices.Protocol;
using System.ComponentModel;

namespace AltaTix.Device;

public class HF5AAuditTrailData : NfcAuditTrailDataBase
{
    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 24, 1 };

    /// <summary>
    /// Each record holds a uint timestamp, a ushort type id, a length byte and that many data
    /// bytes. Parsing stops at a timestamp of 0xFFFFFFFF or once fewer than 14 bytes remain. For
    /// example, a 28-byte buffer leaves 13 bytes after the header, so Events becomes an empty list,
    /// not null.
    /// </summary>
    private void ParseEvents(byte[] events)
    {
        List<EventDataEntry> eventDataEntries = new List<EventDataEntry>();
        using (MemoryStream ms = new MemoryStream(events))
        {
            // Offset 15 counts from the start of the buffer, because DeSerialize passes
            // ms.ToArray(), which copies the whole stream regardless of its position.
            ms.Position = 15;
            while (ms.Length - ms.Position >= 14)
            {
                var rawTimestamp = ms.ReadUInt();
                // An all-ones timestamp ends the list, so later records are ignored even if bytes
                // remain.
                if (rawTimestamp == 0xFFffFFff)
                {
                    break;
                }
                // BitConverter.GetBytes uses the machine's byte order, so FromUIntBytes receives
                // the four bytes in that order.
                DateTime ts = DateTimeExtensions.FromUIntBytes(BitConverter.GetBytes(rawTimestamp));
                UInt16 typeId = ms.ReadUShort();
                byte dataLength = ms.ReadBYTE();
                // A length of 0 gives an empty array, and the entry stores it as Data either way.
                byte[] data = new byte[dataLength];
                if (dataLength > 0)
                    for (var i = 0; i < dataLength; i++)
                    {
                        data[i] = ms.ReadBYTE();
                    }

                // An unknown id still casts to EventDataType and falls to the default case, which
                // produces a plain EventDataEntry that keeps the raw id in Type.
                EventDataType type = (EventDataType)typeId;
                EventDataEntry eventDataEntry = null;
                switch (type)
                {
                    case EventDataType.Error_Reset:
                        eventDataEntry = new ErrorResetEventDataEntry();
                        break;
                    case EventDataType.Error_WatchdogTimeout:
                        eventDataEntry = new ErrorWatchdogTimeoutDataEntry();
                        break;
                    case EventDataType.Error_NoProbe:
                        eventDataEntry = new ErrorNoProbeEventDataEntry();
                        break;
                    case EventDataType.Error_DHCPConflict:
                        eventDataEntry = new ErrorDHCPConflictEventDataEntry();
                        break;
                    case EventDataType.Error_DefaultPropertiesLoaded:
                        eventDataEntry = new ErrorDefaultPropertiesLoadedEventDataEntry();
                        // Param1 takes the first data byte for this type, for
                        // ChangePasswordProtection and for ExtSupply. Every other type keeps only
                        // Data.
                        eventDataEntry.Param1 = data[0];
                        break;
                    // Shares its entry class with Error_Reset, so the two differ only in the Type
                    // set below.
                    case EventDataType.Error_HW_Reset_STM:
                        eventDataEntry = new ErrorResetEventDataEntry();
                        break;
                    case EventDataType.Warning_ChangedProbe:
                        eventDataEntry = new WarningProbeChangedEventDataEntry();
                        break;
                    case EventDataType.Warning_FactoryProperties:
                        eventDataEntry = new WarningFactoryDataSavedEventDataEntry();
                        break;
                    case EventDataType.Warning_FirmwareUpdate:
                        eventDataEntry = new WarningFirmwareUpdateEventDataEntry();
                        break;
                    case EventDataType.Warning_ChangePasswordProtection:
                        eventDataEntry = new WarningChangePasswordEventDataEntry();
                        eventDataEntry.Param1 = data[0];
                        break;
                    case EventDataType.Info_Sync:
                        eventDataEntry = new InfoSyncEventDataEntry();
                        break;
                    case EventDataType.Info_Interval:
                        eventDataEntry = new InfoIntervalEventDataEntry();
                        break;
                    case EventDataType.Info_Readout:
                        eventDataEntry = new InfoLogDataReadEventDataEntry();
                        break;
                    case EventDataType.Info_ExtSupply:
                        eventDataEntry = new InfoExtSupplyEventDataEntry();
                        eventDataEntry.Param1 = data[0];
                        break;
                    case EventDataType.Info_CalibrationMode:
                        eventDataEntry = new InfoCalibrationModeEventDataEntry();
                        break;
                    default:
                        eventDataEntry = new EventDataEntry();
                        break;
                }
                // These common fields are set after the switch so that every branch, the default
                // included, gets the timestamp, type and raw data.
                eventDataEntry.Timestamp = ts;
                eventDataEntry.Type = type;
                eventDataEntry.Data = data;
                eventDataEntries.Add(eventDataEntry);
            }
        }
        Events = eventDataEntries;
    }

    /// <summary>
    /// Sent as the only read parameter, through the UInt16 overload of Write.
    /// </summary>
    [Category("Audit Trail")]
    public UInt16 ReadAuditFileNr { get; set; }

    public override void SerializeReadParameter(MemoryStream ms)
    {
        ms.Write(ReadAuditFileNr);
    }

    public override void DeSerialize(MemoryStream ms)
    {
        ParseEvents(ms.ToArray());
    }

    /// <summary>
    /// Null until the first DeSerialize, then a new list on each call.
    /// </summary>
    public List<EventDataEntry> Events { get; set; }
}
