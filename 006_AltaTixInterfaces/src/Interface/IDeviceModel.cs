/*
 * Device record with an id, serial, firmware id and version, hardware version, name and address.
 * ApplyData takes an identify object along with port type and factory data strings.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IDeviceModel
    {
        int ID { get; set; }
        int Serial { get; set; }
        int FirmwareId { get; set; }
        int FirmwareVersion { get; set; }
        int Version { get; set; }
        string Name { get; set; }
        string Address { get; set; }

        void ApplyData(IDeviceIdentify deviceIdentify, string portTypes, string factoryData);

    }
}
