/*
 * Shared driver for PF5-type devices. It offers a firmware update, relay switching and a switching
 * lock that uses a numeric password. The lock methods take the properties adapter and read the
 * device once if it was never read. They then change the lock state and code and write the whole
 * properties object back.
 */
using System.Runtime.CompilerServices;

using IxlaVia.PF5;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class PF45Base : IxlaViaBase
    {
        public static string DeviceName { get { return "PF45-Base"; } }
        public static int Version { get { return 1; } }
        public static int FirmwareId { get { return 0; } }
        public static string PortTypes { get { return "USB, LAN"; } }
        public static string IxlaViaId { get { return "C00"; } }
        public static int IxlaViaMinVersion { get { return 0; } }

        public override IDeviceCharacteristic Characteristic { get; }

        public PF45Base()
        {
            Characteristic = new PF5Characteristic();
            PortType = InterfaceTyp.USB;
        }

        public override async Task<string> UpdateFirmware(byte[] data)
        {
            IxlaVia.FirmwareContainer firmwareContainer = IxlaVia.FirmwareContainer.LoadFromStream(data);            
            IxlaVia.PF5.PF5FirmwareUpdate firmwareUpdate = new IxlaVia.PF5.PF5FirmwareUpdate();
            // Firmware blocks are written with a 500 receive timeout. The adapter's part count
            // gives the maximum for progress.
            var adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.PF5.PF5FirmwareUpdate>(firmwareUpdate) { ReceiveTimeout = 500 };
            firmwareUpdate.LoadFirmware(firmwareContainer);            
            // Reports zero progress before the write starts.
            OnUpdateProgress(0, adapter.WritePartsCount);
            return await WriteAsync(adapter);
        }

        public override async Task<string> SwitchRelaisAsync(int index, bool state)
        {
            
            // The relay state is sent as the test parameter "1;" for on and "0;" for off, through
            // the read path. The device's reply string is returned.
            var testAdapter = new IxlaViaReadOnlyAdapter<DeviceTest>(
                new DeviceTest()
                {
                    Test = DeviceTest.eTest.SetRelays,
                    Parameter = (state == false ? "0;" : "1;")
                }
                );
            return await ReadAsync(testAdapter);
            
        }
        public override async Task<bool?> GetSwitchLockAsync()
        {
            bool? code = null;
            if (Characteristic.SwitchLock == false)     //otherwise we will get a PasswordError
            {
                return false;
            }            
            var readAdapter = GetProperty<IReadable>("Properties");
            // A default LastRead means the properties were never read. Otherwise the cached object
            // from the last read is used without a new read.
            if (readAdapter.LastRead == default)
            {
                await ReadAsync(readAdapter);
            }
            // If nothing was read, the result stays null.
            if (readAdapter.ReadObject != null)
            {
                var properties = (IxlaVia.PF5.DeviceProperties)readAdapter.ReadObject;
                code = properties.SwitchLockState;
            }
            return code;
        }
        /// <summary>
        /// Set Switching Lock
        /// </summary>
        public override async Task<string> SetSwitchLockAsync(bool status, string password)
        {
            // Returned unchanged when the requested state equals the current one, for example when
            // enabling an already locked switch.
            string result = "NoChange";
            var readAdapter = GetProperty<IReadable>("Properties");
            if (readAdapter.LastRead == default)
            {
                await ReadAsync(readAdapter);
            }
            IxlaVia.PF5.DeviceProperties properties = (IxlaVia.PF5.DeviceProperties)readAdapter.ReadObject!;

            if (properties.SwitchLockState == false && status == true)
            {
                //Enable Lock
                int code = ParsePassword(password);
                // Only codes 0 to 9999 enable the lock. An invalid input has parsed to -1 and is
                // rejected without writing.
                if (code >= 0)
                {
                    properties.SwitchLockState = true;
                    properties.SwitchCode = (ushort)code;
                    IxlaViaWriteOnlyAdapter<IxlaVia.PF5.DeviceProperties> pfAdapter = new IxlaViaWriteOnlyAdapter<IxlaVia.PF5.DeviceProperties>(properties);
                    result = await WriteAsync(pfAdapter);
                }
                else
                {
                    result = "PasswordInvalid";
                }
            }
            else
            if (properties.SwitchLockState == true && status == false)
            {
                //disable Lock
                if (ParsePassword(password) != properties.SwitchCode)
                {
                    // A wrong or unparsable password returns before any write. An unparsable
                    // password gives -1, which can never equal the unsigned stored code.
                    return "PasswordError";
                }
                properties.SwitchLockState = false;
                // Unlocking also clears the stored code to zero.
                properties.SwitchCode = 0000;

                IxlaViaWriteOnlyAdapter<IxlaVia.PF5.DeviceProperties> pfAdapter = new IxlaViaWriteOnlyAdapter<IxlaVia.PF5.DeviceProperties>(properties);
                result = await WriteAsync(pfAdapter);
            }
            return result;
        }
        /// <summary>
        /// Parse the Password for Switchlock
        /// </summary>
        private int ParsePassword(string password)
        {
            // Parse the password for the Switching Lock
            if (!int.TryParse(password, out int code))
            {
                code = -1;
            }
            // TryParse already gives -1 for text that is not a number, and this range check sends
            // other out-of-range values there too: "12345" and "-5" give -1, and "0042" gives 42.
            if (code < -1 || code > 9999)
            {
                code = -1;
            }

            return code;
        }
    }
}
