/*
 * Holds the identifying data of one device (ID, serial, hardware and firmware versions) together
 * with display fields such as name, address and status, and converts it to and from JSON. An
 * instance is filled either from an IDeviceModel through ApplyData or from a JSON string through
 * Deserialize, which never returns null.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text.Json;
using System.Text.Json.Serialization;
using System.Diagnostics;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class DeviceIdentify : IDeviceIdentify
    {
        public int ID { get; set; }
        public int Serial { get; set; }
        public int Version { get; set; }
        public int FirmwareId { get; set; }
        public string PortTypes { get; set; }
        public int FirmwareVersion { get; set; }

        // extensions:
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public string Address { get; set; } = "";
        public string Status { get; set; } = "";
        public bool Selected { get; set; }
        public bool RmsOnline { get; set; }
        public bool WriteProtected { get; set; }

        [JsonIgnore]
        public string FirmwareVersionString => $"V{FirmwareVersion >> 8}.{FirmwareVersion & 0xFF}";

        public DeviceIdentify() { }
        public DeviceIdentify(IDeviceModel deviceModel)
        {
            ApplyData(deviceModel);
        }

        public static DeviceIdentify Deserialize(string json)
        {
            DeviceIdentify identiy = null;
            try
            {
                // Case-insensitive matching lets keys such as "serial" bind to Serial, so the
                // PascalCase output of Serialize reads back as well.
                identiy = JsonSerializer.Deserialize<DeviceIdentify>(json,
                          new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
            }
            catch (Exception ex)
            {
                // Parse errors are swallowed; the message is only written when a debugger is
                // attached.
                if (Debugger.IsAttached)
                    Console.WriteLine("DeviceIdentify Json Deserialize exception: " + ex.Message);
            }

            // Covers both a failed parse and the JSON literal null, so callers get a placeholder
            // named "unknown" instead of null.
            if (identiy == null)
                identiy = new() { Name = "unknown", Address = "" };

            return identiy;
        }

        /// <summary>
        /// Copies only the identity fields; PortTypes, Description, Status and the three flags keep
        /// their current values.
        /// </summary>
        public void ApplyData(IDeviceModel deviceModel)
        {
            ID = deviceModel.ID;
            FirmwareId = deviceModel.FirmwareId;
            FirmwareVersion = deviceModel.FirmwareVersion;
            Serial = deviceModel.Serial;
            Name = deviceModel.Name;
            Version = deviceModel.Version;
            Address = deviceModel.Address;
        }
        public string Serialize()
        {
            return JsonSerializer.Serialize(this);
        }
        public override string ToString()
        {
            return Name + " " + Serial.ToString();
        }
    }
}
