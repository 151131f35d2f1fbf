using AzDevice;
using AltaTix.Device.Port;
using AltaTix.DeviceWinUi;
using AltaTix.Engines;
using AltaTix.Devices.Commands;
using AltaTix.Devices.ExtendedCommand;
using AltaTix.Devices.Hs5;
using AltaTix.Devices.ZalroTro.IPowerlessDevice;
using AltaTix.Generic;
using AltaTix.Interfaces.Attributes;
using AltaTix.Interfaces.Commands;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using AltaTix.Tool.Commands.Shared;
using AltaTix.Tool.Device;
using AltaTix.Tool.Ui;
using Microsoft.Extensions.Logging;
using IxlaVia.Signal;
using wDevicePortable;
using wDevicePortable.Attributes;
using wDevicePortable.Driver.Modbus;
using wDevicePortable.Driver.Usb;
using wDevicePortable.RecordObjects;
using wDevicePortable.UsbDevices;

namespace AltaTix.Device
{
    public class HF52APowerless : NfcPowerlessDeviceBase
    {
        public static string DeviceName => "HF5A-2L";

        public static int Version => V5HandheldControllerProperties.DEVICE_VERSION + 100;

        public static int FirmwareId => 0x20;

        public override IDeviceCharacteristic Characteristic { get; }

        public HF5APowerlessFactory Factory { get; set; }

        public HF52APowerlessProperties Properties { get; set; }

        public HF52APowerless()
        {
            Characteristic = new HF5ACharacteristic();
        }
    }
}
