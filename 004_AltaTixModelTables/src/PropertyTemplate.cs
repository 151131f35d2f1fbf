/*
 * Stores property templates keyed by firmware ID, version and name, optionally narrowed by device
 * type and port types, with lookups for one firmware.
 */
using System;
using System.Linq;

namespace AltaTix.Model.Tables
{
    public class PropertyTemplate : IDbIdentity
    {
        public int ID { get; set; }

        public int FirmwareId { get; set; }
        public int Version { get; set; }

        public string Name { get; set; } = "";

        public string Properties { get; set; } = "";

        public string PortTypes { get; set; }

        public string DeviceType { get; set; } = "";

        public string HiddenCategoriesProperties { get; set; } = "";

    }


    public static class PropertyTemplateExtensions
    {
        public static IQueryable<PropertyTemplate> GetByName(this IQueryable<PropertyTemplate> query, string name
                                                               , int firmwareId, int version, string? deviceType = null, string? portTypes = null)
        {
            // A null or empty portTypes or deviceType disables that filter, and a template with no
            // PortTypes matches any requested port types; otherwise the request must be a
            // substring of the template's, e.g. "AB" matches "XABY".
            return query.Where(x => (string.IsNullOrEmpty(portTypes) || string.IsNullOrEmpty(x.PortTypes) ||  x.PortTypes.Contains(portTypes)) && (string.IsNullOrEmpty(deviceType) || x.DeviceType == deviceType) && x.FirmwareId == firmwareId && x.Version == version && x.Name == name);
        }

        public static IQueryable<PropertyTemplate> GetAll(this IQueryable<PropertyTemplate> query, int firmwareId, int version, string? deviceType = null, string? portTypes = null)
        {

            // Same filters as GetByName without the name match, so every template of that firmware
            // ID and version that passes them is returned.
            return query.Where(x => (string.IsNullOrEmpty(portTypes) || string.IsNullOrEmpty(x.PortTypes) || x.PortTypes.Contains(portTypes)) && (string.IsNullOrEmpty(deviceType) || x.DeviceType == deviceType) && x.FirmwareId == firmwareId && x.Version == version);
        }

    }
}
