/*
 * Base for the HF5-family devices on IxlaViaBase. The constructor sets an HF5Characteristic and
 * the RS232 port type, and InitAdjust installs humidity and temperature HCC adjusters.
 * UpdateFirmware turns a raw firmware byte array into a write-only transfer run through
 * WriteAsync, reporting progress from zero. Derived classes replace the static identity values and
 * may override the characteristic, the adjustment list and the hidden properties.
 */
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using static IxlaVia.DeviceBase;
using IxlaVia.HF5;

namespace AltaTix.Device
{
    public class HF5Base : IxlaViaBase
    {
        public new static string DeviceName => "HF5-Base";
        public new static int Version => 1;
        public new static int FirmwareId => 0;
        public new static string PortTypes => "USB";
        /// <summary>
        /// Empty here; the concrete device classes declare their own IxlaVia id.
        /// </summary>
        public new static string IxlaViaId => "";

        public new static int IxlaViaMinVersion => 0;

        public IxlaViaPropertyFactoryAdapter<DeviceProperties, DeviceMFG> Properties { get; set; }

        public IxlaViaFactoryAdapter<DeviceMFG> FactoryData { get; set; }

        /// <summary>
        /// Get-only, so it is assigned only in the constructor. Derived classes that override it
        /// keep their own value, and this one is then unreachable through the virtual property.
        /// </summary>
        public override IDeviceCharacteristic Characteristic { get; }

        public HF5Base()
        {
            Characteristic = new HF5Characteristic();
            PortType = InterfaceTyp.RS232;
        }

        /// <summary>
        /// Replaces Adjust with a new list holding a humidity adjuster followed by a temperature
        /// adjuster, both referencing this device through Driver. HF52 and HF52_V2 override this
        /// with an empty list.
        /// </summary>
        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new Hc2HumiAdjustHcc
            {
                Driver = this
            });
            Adjust.Add(new Hc2TempAdjustHcc
            {
                Driver = this
            });
        }

        /// <summary>
        /// Loads the image into a FirmwareUpdateHF5 and wraps it in a write-only adapter. It then
        /// reports 0 of WritePartsCount parts and awaits WriteAsync, returning its string result.
        /// </summary>
        public override async Task<string> UpdateFirmware(byte[] data)
        {
            var container = IxlaVia.FirmwareContainer.LoadFromStream(data);
            var device = new FirmwareUpdateHF5();
            var adapter =
                new IxlaViaWriteOnlyAdapter<FirmwareUpdateHF5>(device)
                {
                    ReceiveTimeout = Timing.FirmwareUpdateTimeoutOffset
                };
            // Runs before WritePartsCount is read for the initial progress report.
            device.LoadFirmware(container);

            OnUpdateProgress(0, adapter.WritePartsCount);
            return await WriteAsync(adapter);
        }
    }

    /// <summary>
    /// Capability flags for HF5 devices. Every flag shown is true except Logging, and
    /// HF52Characteristic further switches off Rs485Address and Adjust.
    /// </summary>
    public class HF5Characteristic : CharacteristicBase
    {
        public override bool MeasureValues => true;

        public override bool Properties => true;

        public override bool WriteProtection => true;

        public override bool Rs485Address => true;

        public override bool Logging => false;

        public override bool FirmwareUpdate => true;

        public override bool Adjust => true;

        public override bool Calibrate => true;

        public override bool HasFactoryData => true;
    }
}
