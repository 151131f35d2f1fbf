using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Interface
{
    /// <summary>
    /// DeviceDriver operations
    /// </summary>
    public interface IDevice
    {
        public static string DeviceName { get; } = "";
        public static int Version { get; }
        public static int FirmwareId { get; }
        /// <summary>
        /// unterstützter versionsbereich (hex encoded unit8)
        /// 0x0100 -> Version 1.0
        /// 0x0001 bzw. 0x0000 Version 0.0 (ab V2: Testversionen ohne Datenbankversionierung)
        /// 0x02FF -> Version 2.255
        /// (keine Unterstützung von rc ) 
        /// 
        /// </summary>
        public static string PortTypes { get; } = "";
        public static string IxlaViaId { get; } = "";
        public static int IxlaViaMinVersion { get; }
        /// <summary>
        /// Primary key, DatabaseID
        /// </summary>
        int ID { get; set; }
        /// <summary>
        /// factory general serial number
        /// </summary>
        int Serial { get; set; }

        /// <summary>
        /// Name of communication driver. e.g. 'CLIPART':
        /// old type drivers support also 'SHT31' or 'SHT30'
        /// Key for finding driver
        /// </summary>
        string ProtocolName { get; }
        /// <summary>
        /// Port, RMS, LoRa, WiFi, zk. single usage
        /// </summary>
        InterfaceTyp PortType { get; set; }
        /// <summary>
        /// port configuration, depends om PortType format like: "N8612(0000000008612): COM3"
        /// for PortType LAN this would be IP-Address "192.168.168.1"
        /// for PortType WIFI same as for LAN
        /// for PortType RF an accesspoint descriptor "7B383048: COM5"
        /// for PortType Rms user and device-id
        /// </summary>
        string PortSettings { get; set; }
        /// <summary>
        /// a serialized comma separated list of hidden properties (e.g. "Device.Serial,ClipAig.Logger.LopID")
        /// </summary>
        string HiddenProperties { get; }
        /// <summary>
        /// Lan, WiFi .. default communication port for TCP/UDP
        /// </summary>
        int DefaultTcpPort { get; set; }
        IResourceLocker Lock { get; set; }
        /// <summary>
        /// Port driver used by the communication protocoll
        /// </summary>
        IPortDriver PortDriver { get; set; }
        /// <summary>
        /// Communication protocol using service provided by PortDriver
        /// </summary>
        IProtocol Protocol { get; set; }
        IDeviceTiming Timing { get; set; }
        IDeviceIdentify Identify { get; set; }
        IDeviceCharacteristic Characteristic { get; }
        IMeasureData MeasureData { get; }
        List<IAdjust> Adjust { get; set; }
        /// <summary>
        /// optional for device supporting IDeviceCharacteristic.HasLimitedReferenceValues
        /// a fixed number of reference values = measure channels
        /// </summary>
        List<MeasureReferenceValue> LimitedReferenceValues { get; }
        event EventHandler<ProgressEventArgs> ProgressEvent;
        /// <summary>
        /// allows clone after first comunication
        /// </summary>
        /// <returns></returns>
        IDevice Clone();

        /// <summary>
        /// deep clones properies or creates new based on serialize
        /// </summary>
        /// <returns></returns>
        IDevice DeepClone();

        Type GetPropertyType(string name);

        /// <summary>
        /// get a property given by path name
        /// </summary>
        /// <param name="name">point separated property path name</param>
        /// <returns></returns>
        T GetProperty<T>(string name);
        /// <summary>
        /// Reads  only the identification data from device
        /// </summary>
        Task<string> ReadIdentifyAsync();
        Task<string> ReadIdentifyAsync(IDeviceTiming timing);
        Task<string> ReadIdentifyWithoutMeasurementAsync();
        /// <summary>
        /// Reads SHT31 data from device with retry functionality
        /// </summary>
        /// <param name="deviceData">container with data from device</param>
        /// <returns>reponse from device or error information</returns>
        string Read(IReadable deviceData);
        /// <summary>
        /// Read the SHT data block with measured values, high and low limits as well as the serial number.
        /// </summary>
        /// <param name="deviceData">container with data from device</param>
        /// <returns>reponse from device or error information</returns>
        Task<string> ReadAsync(IReadable deviceData);

        Task<string> ReadAsync(IReadable deviceData, IDeviceTiming timing);

        /// <summary>
        /// Write, copy, (upload), send, export
        /// </summary>
        /// <param name="deviceData"></param>
        /// <returns></returns>
        string Write(IWriteable deviceData);

        Task<string> WriteAsync(IWriteable deviceData);

        /// <summary>
        /// Reads only measurement data and status.
        /// </summary>
        /// <returns></returns>
        IMeasureData ReadMeasureData();

        Task<IMeasureData> ReadMeasureDataAsync();

        Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing);

        void    AbortTransceive();

        /// <summary>
        /// firmware update download for the given driver
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        Task<string> UpdateFirmware(byte[] data);

        void ApplyMeasureData(IMeasureData measureData);

        /// <summary>
        /// Supports: relativ humidity ajust (one or two point)
        /// optional: temperature ajust
        /// </summary>
        void InitAdjust();

        Task<string> WriteAsync(IWriteable deviceData, string password);

        Task<string> SetDeviceProtectionAsync(bool status, string password);

        Task<Boolean?> GetDeviceProtectionAsync();

        int GetRs485Address();

        Task<string> SetRs485AddressAsync(int address);

        Task<string> SwitchRelaisAsync(int index, bool state);

        Task<Boolean?> GetSwitchLockAsync();

        Task<string> SetSwitchLockAsync(bool status, string password);

        Task<Boolean?> GetMaintenanceModeAsync();

        Task<string> SetMaintenanceModeAsync(bool status);

        T GetNestedProperty<T>(string name);
        bool IsEnumValueSupported(Type enumType, string enumValueName);
    }
}
