/*
 * Version 1 driver description for the PF5-HC2, sharing firmware id and ports with the other PF5
 * drivers but with its own IxlaVia id. Its adjustments cover HC2 humidity and temperature plus
 * differential pressure.
 */
using System;

using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia.PF5;


namespace AltaTix.Device
{
    public class PF5HC2 : PF45Base
    {
        public static string DeviceName => "PF5-HC2";
        public static new int Version => 1;
        public static int FirmwareId => 1015;
        public static string PortTypes => "USB, LAN";
        public static string IxlaViaId => "C36";
        public static int IxlaViaMinVersion => 0;
        public IxlaViaPropertyFactoryAdapter<DeviceProperties, DeviceMFG> Properties { get; set; }

        /// <summary>
        /// Rebuilds the list on each call, in the order humidity, temperature, pressure; both HC2
        /// entries use Index 1.
        /// </summary>
        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Hc2HumiAdjustHcc() { Driver = this, Index = 1 });
            Adjust.Add(new Hc2TempAdjustHcc { Driver = this, Index = 1 });
            Adjust.Add(new Pf5DiffPressureAdjust() { Driver = this });
        }
        public override string HiddenProperties { get; } = "";
    }
}
