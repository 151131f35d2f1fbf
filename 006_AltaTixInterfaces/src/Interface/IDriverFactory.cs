using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Interface
{
    /// <summary>
    /// Driverfactory is used to search for drivers of devices and loads them from database(future from service)
    /// </summary>
    public interface IDriverFactory
    {
        IDevice InitDeviceDriver(string name, int version, string portName, string address);
        IDevice InitDeviceDriver(int firmwareId, int version, string address);
        IDevice InitDeviceDriver(string name, int version, string address);
        IDevice InitDeviceDriver(DeviceDriverIdentify deviceDriverIdentify);
        IDevice InitDeviceDriver(int firmwareId, int version, string portType, string address);

        /// <summary>
        /// Search driver by InterfaceTyp RF868, USB or NFC ...
        /// use this for device with unsecure information about interface, version, FirmwareId, e.g. CCT
        /// opens and closes port
        /// </summary>
        /// <param name="name">Driver name</param>
        /// <param name="version">Driver version</param>
        /// <returns></returns>
        IDevice? SearchDeviceDriver(string name, int version, string? portTypes = null);
        IDevice? SearchDeviceDriver(int firmwareId, int version, string? portTypes = null);

        SearchDriverResult SearchDeviceDriver(DeviceDriverIdentify deviceDriverIdentify);

        IDevice? CreateDeviceDriver(Type driverTyp);

        // only for CCT
        Type GetDeviceDriver(int firmwareId, int version, string? portType = null);
        Type? GetIxlaViaDriver(string ixlaViaId, int fwVersion);

        void InitDeviceDriver(IDevice driver, string address);

        IProtocol? SearchProtocolDriver(string name);

        IPortDriver? SearchPortDriver(string name);

        List<string> GetDevices(string portName);
        List<string> GetUsbPorts();
        List<string> GetComPorts();
        List<string> GetNfcReader(IResourceLocker Lock, List<string> ignorePorts);

        List<string> GetKnownNfcReader();
    }
}
