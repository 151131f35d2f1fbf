using AltaTix.Device.RMS;
using AltaTix.Devices.Commands;
using AltaTix.Devices.Commands.Eeprom;
using AltaTix.Devices.Commands.Info;
using AltaTix.Devices.Commands.Manipulation;
using AltaTix.Devices.Commands.Measurements;
using AltaTix.Devices.Commands.WriteMeasureData;
using AltaTix.Interfaces.Enums;
using AltaTix.Tool.Commands.Shared;
using wDevicePortable.Driver.PlugAndPlay;
using wDevicePortable.Driver.Properties;

namespace AltaTix.Device
{
    public class HF3A_USB : HF3ABase_USB
    {
        public static string DeviceName => "HF3A";

        public static int Version => 1;

        public static int FirmwareId => 0x24;

        public RmsDevicePropertyAdapter<PropertiesData_HF3A> Properties { get; set; }
    }
}
