/*
 * Describes the HC2-LDP device to the driver framework: static name, version, firmware id, port
 * list and IxlaVia id. The constructor sets the characteristic, an RS232 interface type and the
 * LDP timing, and InitAdjust builds three adjust entries, each bound to this driver.
 */
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class LowDp : IxlaViaBase
    {
        public static string DeviceName { get { return "HC2-LDP"; } }
        public static int Version { get { return 1; } }
        public static int FirmwareId { get { return 1005; } }
        public static string PortTypes { get { return "USB"; } }
        public static string IxlaViaId { get { return "f1"; } }
        public override IDeviceIdentify Identify { get; set; }
        public override IDeviceCharacteristic Characteristic { get; }
        public IxlaViaPropertyAdapter<IxlaVia.LowDp.DeviceProperties> Properties { get; set; }
        /// <summary>
        /// A comma-separated list of property names to hide, with a comma after the last name as
        /// well.
        /// </summary>
        public override string HiddenProperties { get; } = "FixValue,ZeroCompEnable,TrendEnable,ZeroCompSetPoint,EnableHumiLimit,Alarm1Enable,Alarm1Low,Alarm1Hi,Alarm1Hy,HumiUnit,";
        public override string SensorName { get; set; } = "LDP";

        public LowDp()
        {
            Characteristic = new LowDpCharacteristic();
            PortType = InterfaceTyp.RS232;
            Timing = new LdpDeviceTiming();
        }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new LdpDpAdjust() { Driver = this });
            Adjust.Add(new LdpFpAdjust() { Driver = this });
            Adjust.Add(new LdpTempAdjust() { Driver = this });
        }
    }
}
