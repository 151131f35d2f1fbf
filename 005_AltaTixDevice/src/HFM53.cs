/*
 * "HFM53" on HF5Base with version 1, firmware id 1027 and IxlaVia id "H101". It inherits HF5Base's
 * characteristic, constructor and adjusters and adds only a hidden list.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HFM53 : HF5Base
    {
        public new static string DeviceName => "HFM53";

        public new static int Version => 1;

        public new static int FirmwareId => 1027;

        public new static string PortTypes => "USB";

        public new static string IxlaViaId => "H101";

        public new static int IxlaViaMinVersion => 0;

        /// <summary>
        /// Same names as HF53's list plus Display; each concatenated piece ends in a comma.
        /// </summary>
        public override string HiddenProperties { get; } = "Write-Settings,FDA,Version,Status," +
                                                           "TempUnitString,CalcUnitString,PressureUnitString," +
                                                           "AutoPowerOff,ShowSerialInStatusLine,Hf52Intervall,Display,";
    }
}
