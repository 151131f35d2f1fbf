/*
 * Version 2 driver description for the PF5-PT100, matching version 1 apart from the minimum
 * IxlaVia version and the V2 PT100 property type. The PF4-PT100 version 2 driver derives from it.
 */
using System;

using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia.PF5;


namespace AltaTix.Device
{
    public class PF5PT100_V2: PF45Base
    {
        public static string DeviceName => "PF5-PT100";
        public static new int Version => 2;
        public static int FirmwareId => 1015;
        public static string PortTypes => "USB, LAN";
        public static string IxlaViaId => "C33";
        /// <summary>
        /// Version 1 uses 0 here.
        /// </summary>
        public static int IxlaViaMinVersion => 257;
        public IxlaViaPropertyFactoryAdapter<DevicePropertiesPt100V2, DeviceMFG> Properties { get; set; }

        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Pf5DiffPressureAdjust() { Driver = this });
            Adjust.Add(new PF5TempAdjust() { Driver = this });
        }
        /// <summary>
        /// Same hidden list as version 1, with the trailing comma.
        /// </summary>
        public override string HiddenProperties { get; } = "HC2Humi,HC2Temp,HC2Calc,UnitHumi,UnitEnthalpy,UnitConcentration1,UnitConcentration2,UnitHumiString,Out1Select,Out2Select,Out3Select,";
    }
}
