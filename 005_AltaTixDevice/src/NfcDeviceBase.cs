/*
 * Drives a device over NFC: reads identity and measurements, runs a four-stage firmware update,
 * and toggles password write protection around writes. Serial, firmware id and protection flag
 * come from the NfcProtocol state after a read, so Protocol must be an NfcProtocol. The firmware
 * update holds the port lock for its whole run, sets PortDriver.ReceiveTimeout1 separately for
 * each stage, and always closes the driver and releases the lock afterwards. Password writes
 * disable protection, write, then re-enable it with the remembered password.
 */
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class NfcDeviceBase : DeviceBase
    {
        public static string DeviceName => "NfcDeviceBase";
        public static int Version => 0;
        public static int FirmwareId => 0;
        public static string PortTypes => "NFC";
        public override string ProtocolName => "NfcProtocol";

        /// <summary>
        /// Consecutive failed attempts on one firmware packet before the write stage gives up.
        /// </summary>
        private const int MaxRetryCount = 5;

        private HF5AMeasurementData? _MeasureData;
        public override IMeasureData? MeasureData => _MeasureData;

        public override IDeviceIdentify? Identify { get; set; }

        public override IDeviceCharacteristic? Characteristic => throw new NotImplementedException();

        /// <summary>
        /// Set only after protection was disabled successfully, and used by ReactivateProtection;
        /// empty means there is nothing to re-enable.
        /// </summary>
        private string _ProtectionPassword = "";

        public NfcDeviceBase()
        {
            Timing = new NfcTiming();
            PortType = Interfaces.Enums.InterfaceTyp.NFC;
            PortSettings = "115200,n,8,1";
        }

        public override void InitAdjust()
        {
            // Replaces any earlier adjust list with a humidity and a temperature adjuster, both
            // bound to this driver.
            Adjust = new();
            Adjust.Add(new Hc2HumiAdjustNfc() { Driver = this });
            Adjust.Add(new Hc2TempAdjustNfc() { Driver = this });
        }

        public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
        {
            NfcIdentify identify = new();
            // Identify is only set when both the identify read and the following measurement read
            // succeed; once the identify read is "OK" the returned status is the measurement's.
            string result = await ReadAsync(identify, timing);
            if (result == "OK")
            {
                await ReadMeasureDataAsync(timing);
                if(_MeasureData!.Status == "OK")
                {
                    ApplyIdentify(identify);
                }
                result = _MeasureData.Status;
            }
            return result;
        }

        public override async Task<string> ReadIdentifyWithoutMeasurementAsync()
        {
            return await ReadIdentifyWithoutMeasurementInternalAsync(Timing);
        }

        private async Task<string> ReadIdentifyWithoutMeasurementInternalAsync(IDeviceTiming timing)
        {
            string result;
            NfcIdentify identify = new();
            result = await ReadAsync(identify, timing);
            if (result == "OK")
            {
                ApplyIdentify(identify);
            }
            return result;
        }

        protected void ApplyIdentify(NfcIdentify identify)
        {
            // The casts throw if Protocol is not an NfcProtocol; serial and firmware id come from
            // the protocol state, version numbers from the identify reply.
            NfcProtocol protocol = (NfcProtocol)Protocol;
            Type type = GetType();
            Identify = new DeviceIdentify()
            {
                Name = type.GetStaticProperty<string>("DeviceName"),
                Serial = protocol.Serial,
                Version = identify.Version,
                FirmwareId = (int)protocol.FirmwareId,
                Address = GetAddress(),
                FirmwareVersion = identify.FirmwareVersion,
                Status = "OK"
            };
        }

        public override IMeasureData ReadMeasureData()
        {
            // The measurement object is created on first use and reused afterwards.
            _MeasureData ??= new HF5AMeasurementData();
            _MeasureData.Status = Read(_MeasureData);
            if (_MeasureData.Status == "OK")
            {
                _MeasureData.Serial = ((NfcProtocol)Protocol).Serial;
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
        {
            _MeasureData ??= new HF5AMeasurementData();
            _MeasureData.Status = await ReadAsync(_MeasureData, timing);
            // The async read retries once on failure; the synchronous ReadMeasureData does not.
            if (_MeasureData.Status != "OK")
            {
                _MeasureData.Status = await ReadAsync(_MeasureData, timing);
            }
            if (_MeasureData.Status == "OK")
            {
                // The serial is copied from the protocol only after a good read, so a failed read
                // keeps the previous value.
                _MeasureData.Serial = ((NfcProtocol)Protocol).Serial;
                _MeasureData.LastRead = DateTime.UtcNow;
            }
            return _MeasureData;
        }

        public override void ApplyMeasureData(IMeasureData measureData)
        {
            _MeasureData = (HF5AMeasurementData)measureData;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            string resource = GetPortName();
            // Waits up to ResourceTimeout for the port; if the lock is not granted the device is
            // not touched and an error with the ResourceLocked code is returned.
            if (await Lock.RequestResourceAsync(resource, Timing.ResourceTimeout))
            {
                try
                {
                    // The stages run in order and the first failing one ends the update with its
                    // own message, so later stages never run after a failure.
                    if (!await InitFirmwareUpdateAsync())
                        return "Error on Initialisation";

                    if (!await WriteFirmwareDataAsync(data))
                        return "Error on write Firmware";

                    if (!await ExecuteFirmwareUpdateAsync(data))
                        return "Error on Execute Firmware update";

                    if (!await CheckRebootAsync())
                        return "Error on Flash write and reboot";

                    return "OK";
                }
                catch (Exception ex)
                {
                    return $"FirmwareUpdate Error: {ex.Message}";
                }
                finally
                {
                    // Runs on success, failure and early return alike: Timing.ReceiveTimeout1 goes
                    // to 20000, the same value as NfcTiming.LongReceiveTimeout, the driver is
                    // closed and the port lock is released.
                    Timing.ReceiveTimeout1 = 20000;
                    CloseDriver();
                    Lock.ReleaseResource(resource);
                }
            }
            return $"Error {(int)ErrorCode.ResourceLocked}: Resource {PortDriver.Address} not available";
        }

        private async Task<bool> InitFirmwareUpdateAsync()
        {
            // The device gets 8000 ms to answer the start-of-update request.
            PortDriver.ReceiveTimeout1 = 8000;
            HF5AInitFirmwareUpdate startFwUpdate = new();
            string ret = await FwReadAsync(startFwUpdate);
            return ret == "OK";
        }

        private async Task<bool> WriteFirmwareDataAsync(byte[] data)
        {
            // Packet numbers start at 1, and a packet counts as written only when the device
            // echoes its number. Each success resets the failure count. After 1 to 4 failures the
            // code waits 10, 20, 30 or 40 ms and retries; the fifth failure in a row stops the
            // loop. A 300-byte image gives 3 packets and succeeds when writePacketNumber reaches
            // 4.
            int failureCounter = 0;
            int writePacketNumber = 1;
            // MonitoringTimeout is ShortReceiveTimeout, 2000 for NfcTiming and 3200 for
            // NfcTiming2L.
            PortDriver.ReceiveTimeout1 = Timing.MonitoringTimeout;
            byte[][] fwParts = GetFirmwareParts(data);
            OnUpdateProgress(0, fwParts.Length);
            do
            {
                HF5AFirmwareUpdate updateData = new() { PackageNumber = (ushort)writePacketNumber, TotalNumberOfPackages = (ushort)fwParts.Length, FwData = fwParts[writePacketNumber - 1] };
                if (await FwReadAsync(updateData) == "OK" && updateData.ReceivedPacketNumber == updateData.PackageNumber)
                {
                    failureCounter = 0;
                    OnUpdateProgress(++writePacketNumber, fwParts.Length);
                    continue;
                }
                if (++failureCounter == MaxRetryCount)
                    break;
                await Task.Delay(10 * failureCounter);
            }
            while (writePacketNumber <= fwParts.Length);
            return writePacketNumber == fwParts.Length + 1;
        }

        private async Task<bool> ExecuteFirmwareUpdateAsync(byte[] data)
        {
            // Flashing can take long, so the reply timeout is 60000 ms. The CRC covers the whole
            // image, and the execute command is sent at most twice, 1 s apart.
            PortDriver.ReceiveTimeout1 = 60000;
            uint crc = CalculateCrc(data);
            HF5AExecuteFirmwareUpdate execFirmware = new() { CRC = crc };
            for (int i = 0; i < 2; ++i)
            {
                if (await FwWriteAsync(execFirmware) == "OK")
                    return true;

                await Task.Delay(1000);
            }
            return false;
        }

        /// <summary>
        /// Polls up to 15 times with a 4 s wait before each try, about 60 s in all, closing the
        /// driver each time so the identify read reopens it. It needs Identify to be set by an
        /// earlier identify read, because the new firmware version is stored there.
        /// </summary>
        public async Task<bool> CheckRebootAsync()
        {
            PortDriver.ReceiveTimeout1 = Timing.MonitoringTimeout;
            int retry = 0;
            while (retry < 15)
            {
                await Task.Delay(4000);

                NfcIdentify identify = new();
                CloseDriver();
                if (await FwReadAsync(identify) == "OK")
                {
                    Identify!.FirmwareVersion = identify.FirmwareVersion;
                    return true;
                }
                retry++;
            }
            return false;
        }

        /// <summary>
        /// Selects part 0 and turns any exception into a status string, so the stage methods only
        /// compare against "OK".
        /// </summary>
        private async Task<string> FwReadAsync(IReadable deviceData)
        {
            string result = "OK";
            try
            {
                deviceData.SetReadPart(0);
                await TransceiveAsync(deviceData, 0);
            }
            catch (Exception ex)
            {
                result = "FwReadAsync Error: " + ex.Message;
            }
            return result;
        }
        private async Task<string> FwWriteAsync(IWriteable deviceData)
        {
            string result = "OK";
            try
            {
                deviceData.SetWritePart(0);
                await TransceiveAsync(deviceData);
            }
            catch (Exception ex)
            {
                result = "FwWriteAsync Error: " + ex.Message;
            }
            return result;
        }

        /// <summary>
        /// Splits the image into 128-byte packets and zero-pads the last one: 300 bytes give
        /// Ceiling(2.34) = 3 packets, the third holding 44 data bytes and 84 zeros.
        /// </summary>
        private byte[][] GetFirmwareParts(byte[] fwByteArray)
        {
            int maxPacks = (int)Math.Ceiling(fwByteArray.Length / (float)128);
            byte[][] result = new byte[maxPacks][];
            for (int i = 0; i < maxPacks; i++)
            {
                result[i] = new byte[128];
                Array.Copy(fwByteArray, i * 128, result[i], 0, Math.Min(128, fwByteArray.Length - i * 128));
            }
            return result;
        }

        private uint CalculateCrc(byte[] data)
        {
            // Each byte is widened to a uint before CRC32_MPEG_2 runs over data.Length values.
            Crc32 crc32 = new Crc32();
            uint[] dataUint = Array.ConvertAll(data, c => (uint)c);
            return crc32.CRC32_MPEG_2(dataUint, data.Length);
        }

        public override async Task<string> WriteAsync(IWriteable deviceData, string password)
        {
            // ReactivateProtection runs whether the disable or the write failed; it only writes
            // when DisableProtection remembered a password. Its own result is discarded, so the
            // caller sees the disable or write status.
            string result = await DisableProtection(password);
            if(result == "OK")
            {
                result = await WriteAsync(deviceData);
            }
            await ReactivateProtection();
            return result;
        }

        private async Task<string> DisableProtection(string password)
        {
            string result = "OK";
            _ProtectionPassword = "";
            // Disabling only happens when the device supports protection and the protocol
            // currently reports it as protected; otherwise the write goes ahead with "OK".
            if (Characteristic!.WriteProtection && GetProtectionFlag())
            {
                result = await SetDeviceProtectionAsync(false, password);
                if(result == "OK")
                {
                    _ProtectionPassword = password;
                }
            }
            return result;
        }

        private async Task<string> ReactivateProtection()
        {
            if(!string.IsNullOrEmpty(_ProtectionPassword))
            {
                return await SetDeviceProtectionAsync(true, _ProtectionPassword);
            }
            return "OK";
        }

        public override async Task<bool?> GetDeviceProtectionAsync()
        {
            if (!Characteristic!.WriteProtection)
                return false;

            NfcProtocol protocol = (NfcProtocol)Protocol;
            // Reads the protection flag from the protocol state without contacting the device;
            // null when the protocol's FirmwareId is 0.
            return protocol.FirmwareId != 0 ? protocol.WriteProtected : null;
        }

        public override async Task<string> SetDeviceProtectionAsync(bool status, string password)
        {
            bool? current = await GetDeviceProtectionAsync();
            string result = "NoChange";
            // A null current state matches neither branch, so the result stays "NoChange".
            if (current == false && status != false)
            {
                HF5APasswordSet settings = new()
                {
                    Password = password
                };
                result = await WriteAsync(settings);
            }
            else if(current == true && status == false)
            {
                HF5APasswordReset settings = new()
                {
                    Password = password
                };
                result = await WriteAsync(settings);
                // If the protocol still reports protection after the reset write, the password was
                // not accepted and "PasswordError" replaces the write status.
                if (GetProtectionFlag())
                {
                    result = "PasswordError";
                }
            }
            return result;
        }

        private bool GetProtectionFlag()
        {
            return ((NfcProtocol)Protocol).WriteProtected;
        }
    }
}
