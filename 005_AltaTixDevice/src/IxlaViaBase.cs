/*
 * Drives a device over an ASCII protocol, reading measurements through an adapter and writing
 * configuration, firmware, RS485 address and write protection. Measurement reads reuse one adapter
 * held in _MeasureData, and ReadIdentifyAsync builds Identify from that read plus static
 * properties of the runtime type. Password-gated writes first consult the "Properties" readable,
 * which is read from the device only if it has never been read. Outcomes are reported as status
 * strings such as "OK", "PasswordError", "NoChange" or "InvalidAddress", not as exceptions.
 */
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;
using IxlaVia;
using static IxlaVia.DeviceBase;

namespace AltaTix.Device
{
    public class IxlaViaBase : DeviceBase
    {
        /// <summary>
        /// These static values are read by reflection in ReadIdentifyAsync through GetType, so a
        /// subclass declaring its own DeviceName, Version or FirmwareId changes the reported
        /// identity.
        /// </summary>
        public static string DeviceName => "IxlaViaBase";
        public static int Version => 0;
        public static int FirmwareId => 0;
        public static string PortTypes => "USB,RS232,LAN";
        public static string IxlaViaId => "";
        public static int IxlaViaMinVersion => 0;
        public IxlaViaWriteOnlyAdapter<DeviceAddress>? DeviceAddress { get; set; }

        public override string ProtocolName => "AsciiProtocol";

        protected IxlaViaMeasureAdapter<DeviceMeasurement>? _MeasureData;
        public override IMeasureData? MeasureData => _MeasureData;

        public override IDeviceIdentify? Identify { get; set; }

        public override IDeviceCharacteristic? Characteristic => throw new NotImplementedException();

        public string IxlaViaIdentify { get; set; } = "";

        public virtual string SensorName { get; set; } = "HC2";

        public IxlaViaBase()
        {
            // Defaults to 19200 baud over USB with IxlaViaBaseTiming; subclasses or callers may
            // replace any of these after construction.
            PortSettings = "19200,n,8,1";
            PortType = Interfaces.Enums.InterfaceTyp.USB;
            Timing = new IxlaViaBaseTiming();
        }

        public override IMeasureData ReadMeasureData()
        {
            // The adapter is rebuilt when none exists or SensorName has changed, e.g. switching
            // from "HC2" to another sensor starts from a fresh DeviceMeasurement instead of
            // reusing the old one.
            if(_MeasureData == null || _MeasureData.SensorName != SensorName)
            {
                _MeasureData = new IxlaViaMeasureAdapter<DeviceMeasurement>(new DeviceMeasurement(), SensorName);
            }
            _MeasureData.Status = Read(_MeasureData);
            // LastRead only advances on an "OK" read, so after a failure it still shows the time
            // of the last good measurement.
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            // Same adapter reuse as ReadMeasureData, but the read uses the caller's timing.
            if (_MeasureData == null || _MeasureData.SensorName != SensorName)
            {
                _MeasureData = new IxlaViaMeasureAdapter<DeviceMeasurement>(new DeviceMeasurement(), SensorName);
            }
            _MeasureData.Status = await ReadAsync(_MeasureData, timing);
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            try
            {
                // The measurement read comes first because the serial number and firmware version
                // for Identify are taken from the measurement adapter; any exception is returned
                // as its message instead of a status.
                await ReadMeasureDataAsync(timing);
                if (_MeasureData!.Status == "OK")
                {
                    IxlaViaIdentify = GetDeviceId();
                    // GetType returns the runtime subclass, so its static DeviceName, FirmwareId
                    // and Version are the ones read here.
                    Type type = GetType();
                    Identify = new DeviceIdentify()
                    {
                        Name = type.GetStaticProperty<string>("DeviceName"),
                        FirmwareId = type.GetStaticProperty<int>("FirmwareId"),
                        Description = type.GetStaticProperty<string>("DeviceName"),
                        Version = type.GetStaticProperty<int>("Version"),
                        Address = GetAddress(),
                        Serial = _MeasureData.Serial,
                        FirmwareVersion = _MeasureData.FwVersion,
                        Status = "OK"
                    };
                }
                return _MeasureData.Status;
            }
            catch (Exception ex)
            {
                return ex.Message;
            }
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            // The cast throws if the data did not come from an IxlaVia measurement adapter.
            _MeasureData = (IxlaViaMeasureAdapter<DeviceMeasurement>)measureData;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            // The write adapter's ReceiveTimeout is the timing's FirmwareUpdateTimeoutOffset, 7000
            // for both IxlaVia timings and 0 for plain DeviceTimingBase. Progress is reported at
            // zero parts before the multi-part write starts.
            FirmwareContainer fwContainer = FirmwareContainer.LoadFromStream(data);
            FirmwareUpdate fwUpdate = new FirmwareUpdate();
            IxlaViaWriteOnlyAdapter<FirmwareUpdate> writeFwUpdate = new IxlaViaWriteOnlyAdapter<FirmwareUpdate>(fwUpdate)
            {
                ReceiveTimeout = Timing.FirmwareUpdateTimeoutOffset
            };
            fwUpdate.LoadFirmware(fwContainer);
            OnUpdateProgress(0, writeFwUpdate.WritePartsCount);
            return await WriteAsync(writeFwUpdate);
        }

        private string GetDeviceId()
        {
            string result = "";
            // Only an AsciiProtocol contributes its receive id; with any other protocol the id is
            // just the device type text.
            if (Protocol is AsciiProtocol protocol)
            {
                result = protocol.ReceiveId.ToString();
            }
            return result + _MeasureData!.DeviceType.ToString();
        }

        public override async Task<string> WriteAsync(IWriteable deviceData, string password)
        {
            // Only an explicit true lets the write through; false gives "PasswordError" without
            // touching the device.
            bool? protection = await CheckDeviceProtection(password);
            if (protection == true)
            {
                return await WriteAsync(deviceData);
            }
            return "PasswordError";
        }

        private async Task<bool?> CheckDeviceProtection(string password)
        {
            // Devices without write protection accept any password.
            if (!Characteristic!.WriteProtection)
                return true;

            IWriteProtection? wpSettings = await GetProtectionInfo();
            if (wpSettings != null)
            {
                // Passes when protection is switched off or the password matches; a missing
                // Properties object counts as a failure.
                return !wpSettings.Protection || password == wpSettings.Password;
            }
            return false;
        }

        public override async Task<bool?> GetDeviceProtectionAsync()
        {
            // Returns false for devices that cannot be protected, null when the Properties object
            // could not be obtained, otherwise the device's protection flag.
            if (!Characteristic!.WriteProtection)
                return false;

            IWriteProtection? wpSettings = await GetProtectionInfo();
            return wpSettings != null ? wpSettings.Protection : null;
        }

        protected async Task<IWriteProtection?> GetProtectionInfo()
        {
            IWriteProtection? result = null;
            // A LastRead still at its default value means the Properties object was never read, so
            // it is read once here; later calls reuse the cached values.
            IReadable? gsInfo = GetProperty<IReadable>("Properties");
            if(gsInfo!.LastRead == default)
            {
                await ReadAsync(gsInfo);
            }
            if(gsInfo.ReadObject != null)
            {
                result = (IWriteProtection)gsInfo.ReadObject;
            }
            return result;
        }

        public override async Task<string> SetDeviceProtectionAsync(bool status, string password)
        {
            IReadable properties = GetProperty<IReadable>("Properties");
            // Uses the cached Properties object as it stands, without the read-if-unread step of
            // GetProtectionInfo.
            return await SetDeviceProtection(status, password, (IWriteProtection)properties.ReadObject!);
        }

        protected async Task<string> SetDeviceProtection(bool status, string password, IWriteProtection settings)
        {
            string result = "NoChange";
            // Protection is only turned on when it is off and true is requested, and only turned
            // off when it is on, false is requested and the password matches; every other
            // combination returns "NoChange" without writing.
            if (!settings.Protection && status != false)
            {
                settings.Protection = true;
                settings.Password = password;
                IxlaViaWriteOnlyAdapter<IWriteProtection> writeAdapter = new IxlaViaWriteOnlyAdapter<IWriteProtection>(settings);
                result = await WriteAsync(writeAdapter);
            }
            else if (settings.Protection && status == false)
            {
                if (password != settings.Password)
                {
                    return "PasswordError";
                }
                settings.Protection = false;
                settings.Password = "";
                IxlaViaWriteOnlyAdapter<IWriteProtection> writeAdapter = new IxlaViaWriteOnlyAdapter<IWriteProtection>(settings);
                result = await WriteAsync(writeAdapter);
            }
            return result;
        }

        public override int GetRs485Address()
        {
            int rs485Address = 0;
            if(Protocol is AsciiProtocol protocol)
            {
                // 0 is returned when the protocol is not an AsciiProtocol.
                rs485Address = protocol.ReveiveAddress;
            }
            return rs485Address;
        }

        public override async Task<string> SetRs485AddressAsync(int address)
        {
            // Accepts addresses 0 to 63; 64 or -1 returns "InvalidAddress" without writing.
            if(address >= 0 && address < 64)
            {
                IxlaViaWriteOnlyAdapter<DeviceAddress> writeAdapter = new(new DeviceAddress() { Address = address, Serial = Serial });
                return await WriteAsync(writeAdapter);
            }
            return "InvalidAddress";
        }
    }
}
