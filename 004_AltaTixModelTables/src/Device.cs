/*
 * Stores a device's identity, firmware, address, property and port-type text and factory data, and
 * copies fresh identity values into itself from an IDeviceIdentify.
 */
using System;
using System.ComponentModel.DataAnnotations.Schema;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Model.Tables
{
    public class Device : IDeviceModel, IDbIdentity
    {
        public int ID { get; set; }
        public int Serial { get; set; }
        public string Name { get; set; } = "";
        public string Address { get; set; } = "";

        public int FirmwareId { get; set; }
        public int FirmwareVersion { get; set; }

        public int Version { get; set; }

        public string  Properties { get; set; } = "";

        /// <summary>
        /// Unlike the other strings it has no default, so it stays null until set or loaded.
        /// </summary>
        public string PortTypes { get; set; }

        public DateTime LastUpdate { get; set; }

        public string FactoryData { get; set; } = "";

        /// <summary>
        /// Overwrites the identity fields, port types and factory data; ID, Properties and
        /// LastUpdate are left unchanged, so the row keeps its key and its stored properties.
        /// </summary>
        public void ApplyData(IDeviceIdentify deviceIdentify, string portTypes, string factoryData)
        {
            FirmwareId = deviceIdentify.FirmwareId;
            FirmwareVersion = deviceIdentify.FirmwareVersion;
            Serial = deviceIdentify.Serial;
            Name = deviceIdentify.Name;
            Version = deviceIdentify.Version;
            Address = deviceIdentify.Address;
            PortTypes = portTypes;
            FactoryData = factoryData;
        }
    }
}
