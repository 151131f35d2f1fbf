using wDevicePortable.Driver.Usb;
using wDevicePortable.UsbDevices;
using wDevicePortable.Driver.PlugAndPlay;
using wDevicePortable;
using AltaTix.Interfaces.Enums;
using AltaTix.Devices.Enums;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Attributes;
using AltaTix.Devices.ZalroTro.CommandBase;
using AltaTix.Devices.Commands.Manipulation;
using AltaTix.Devices.Commands.ExtendedCommands;
using wDevicePortable.Driver.Modbus;
using IxlaVia.Enums;
using AltaTix.Tool.Commands.Shared;
using wDeviceAltaTix.Driver.Portable.Adapters;
using AltaTix.DeviceWinUi;
using AltaTix.Devices.Hs5;
using wDevicePortable.RecordObjects;
using AltaTix.Devices.ZalroTro.IPowerlessDevice;
using AltaTix.Tool.Device;
using AltaTix.Common;
using AltaTix.Interfaces;
using AltaTix.Device.Port;
using AltaTix.Engines;
using System.Timers;
using Microsoft.Extensions.Logging;
using AzDevice;
using Device_AltaTix_TD_V5.Extensions;
using IxlaVia.Signal;
using AltaTix.DeviceWinUi.Controls;
using wDevicePortable.Attributes;
using AltaTix.Generic.Models;
using AltaTix.Generic;
using wDevicePortable.Driver.RadioWi2;
using AltaTix.RoCollector.Services.DataExtraction.Dto;
using AltaTix.DllDevice;

namespace AltaTix.Device
{
    public class HF52A : NfcDeviceBase
    {
        public static string DeviceName => "HF5A-2L";

        public static int Version => V5HandheldControllerProperties.DEVICE_VERSION;

        public static int FirmwareId => 0x20;

        public override IDeviceCharacteristic Characteristic { get; }

        public HF5AFactory Factory { get; set; }

        public HF5AMeasurementData MeasureValues { get; set; }

        public HF52AProperties Properties { get; set; }

        public HF52A()
        {
            Characteristic = new HF5ACharacteristic();
            Timing = new NfcTiming2L();
        }
    }
}
