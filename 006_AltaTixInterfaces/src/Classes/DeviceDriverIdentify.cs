/*
 * Carries a version, firmware id, name, port types and address. FirmwareId defaults to
 * int.MinValue rather than zero, and the strings default to empty.
 */
namespace AltaTix.Interfaces.Classes
{
    public class DeviceDriverIdentify
    {
        public int Version { get; set; }
        public int FirmwareId { get; set; } = int.MinValue;
        public string Name { get; set; } = string.Empty;
        public string PortTypes { get; set; } = string.Empty;
        public string Address { get; set; } = string.Empty;
    }
}
