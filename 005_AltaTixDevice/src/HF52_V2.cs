/*
 * Version 2 of "HF52" on HF5Base, with the same constructor setup and empty adjustment list as
 * HF52. It uses version 2, minimum IxlaVia version 0x0300 (768) and a slightly different hidden
 * list, while the firmware id stays 1012.
 */
using System;
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF52_V2 : HF5Base
    {
        public new static string DeviceName => "HF52";

        public new static int Version => 2;

        public new static int FirmwareId => 1012;

        public new static string PortTypes => "USB";

        public new static string IxlaViaId => "H52";

        public new static int IxlaViaMinVersion => 0x0300;

        public override IDeviceCharacteristic Characteristic { get; }

        /// <summary>
        /// Compared with HF52, Hf52Intervall is no longer hidden and Endstufe is. Each concatenated
        /// piece ends in a comma so names stay separated.
        /// </summary>
        public override string HiddenProperties { get; } = "Write-Settings,FDA,Version,Status," +
                                                           "TempUnitString,CalcUnitString,PressureUnitString," +
                                                           "AutoPowerOff,ShowSerialInStatusLine,MeasureIntervall,BacklightTimeout,Backlight,UseHygroclipAlarm,Endstufe,";

        public HF52_V2()
        {
            Timing = new IxlaViaTiming2L();
            // Reuses HF52Characteristic, so Rs485Address and Adjust report false on this version
            // too.
            Characteristic = new HF52Characteristic();
        }

        /// <summary>
        /// Empty list, consistent with the characteristic reporting Adjust as false.
        /// </summary>
        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
        }
    }
}
