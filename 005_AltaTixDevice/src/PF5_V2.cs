/*
 * Version 2 driver description for the plain PF5, equal to version 1 except for the minimum
 * IxlaVia version and the DevicePropertiesV2 property type. Only the differential-pressure
 * adjustment is registered.
 */
using System;

using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia.PF5;


namespace AltaTix.Device
{
    public class PF5_V2: PF45Base
    {
        public static string DeviceName => "PF5";
        public static new int Version => 2;
        public static int FirmwareId => 1015;
        public static string PortTypes => "USB, LAN";
        public static string IxlaViaId => "C30";
        /// <summary>
        /// Version 1 of the PF5 uses 0 here.
        /// </summary>
        public static int IxlaViaMinVersion => 257;
        public IxlaViaPropertyFactoryAdapter<DevicePropertiesV2, DeviceMFG> Properties { get; set; }

        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Pf5DiffPressureAdjust() { Driver = this });
        }
        public override string HiddenProperties { get; } = "";
    }
}
