/*
 * USB driver for the TF5A. Its static name, version and firmware id are also passed on by
 * TF5A_NFC. InitAdjust replaces Adjust with a list holding a single temperature adjustment bound
 * to this driver.
 */
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;
using AltaTix.Device.RMS;
using wDevicePortable.Driver.Properties;

namespace AltaTix.Device.TF5A
{
    public class TF5A_USB :
        HF3ABase_USB
    {
        public static string DeviceName => "TF5A";
        public static int Version => 16;                        // 05.11.10
        public static int FirmwareId => 36;
        public RmsDevicePropertyAdapter<PropertiesData_TF5A> Properties { get; set; }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>()
            {   new HcdTempAdjust() { Driver = this}
            };
        }

    }
}
