/*
 * Version 1 driver description for the plain PF5: static identity data (name, firmware id, ports,
 * IxlaVia id and minimum version), its property adapter, and a single differential-pressure
 * adjustment.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using IxlaVia.PF5;

namespace AltaTix.Device
{
    public class PF5: PF45Base
    {
        public static string DeviceName => "PF5";
        public static new int Version => 1;
        public static int FirmwareId => 1015;
        public static string PortTypes => "USB, LAN";
        public static string IxlaViaId => "C30";
        public static int IxlaViaMinVersion => 0;
        /// <summary>
        /// Typed over DeviceProperties and DeviceMFG; the version 2 driver uses DevicePropertiesV2
        /// instead.
        /// </summary>
        public IxlaViaPropertyFactoryAdapter<DeviceProperties, DeviceMFG> Properties { get ; set ; }

        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Pf5DiffPressureAdjust() { Driver = this });
        }
        /// <summary>
        /// Empty, so no property names are listed as hidden.
        /// </summary>
        public override string HiddenProperties { get; } = "";
    }
}
