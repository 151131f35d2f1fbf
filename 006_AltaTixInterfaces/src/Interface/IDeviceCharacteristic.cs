namespace AltaTix.Interfaces.Interface
{
    /// <summary>
    /// contains information available for each device type (static hardware specifics)
    /// </summary>
    public interface IDeviceCharacteristic
    {
        /// <summary>
        /// calculation depends on device configuration read from device
        /// </summary>
        bool MeasureValues { get; }

        /// <summary>
        /// main Device properties include: device, firmware infos, clipaig settings,...
        /// hiddenCategories can be used the remove not configurable properties or reduce compexitiy for advanced users
        /// </summary>
        bool Properties { get; }

        bool WriteProtection { get; }
        bool Rs485Address { get; }

        int Relais { get; }
        bool SwitchLock { get; }
        bool SwitchLockNumeric { get; }
        bool MaintenanceMode { get; }

        bool Logging { get; }

        bool FirmwareUpdate { get; }

        /// <summary>
        /// Device support audit trails, used for adjust service type view
        /// </summary>
        bool AuditTrail { get; }

        bool Adjust { get; }

        /// <summary>
        /// no adjust, but calibrate to nomal value. This is for devices with reference values set at every device, instead sensor adjustment.
        /// </summary>
        bool Calibrate { get; }
        /// <summary>
        /// supports a fixed number (= number of measured channels) of reference values, which must be the same, if devices are used together.
        /// </summary>
        bool HasLimitedReferenceValues { get; }
        /// <summary>
        /// sensor is useable on other devices. e.g. allow use of a temperature probe and use temperature of another device
        /// </summary>
        bool ChangeableProbes { get; }
        /// <summary>
        /// is an oem device, have not secp192r1 password but AES password, which is stored at driver
        /// from DatExel5 this flag is set, though no factory data data are available
        /// but they are needed for match asym/sym password mechanism
        /// </summary>
        public bool HasFactoryData { get; }

    }
}
