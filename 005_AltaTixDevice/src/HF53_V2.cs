/*
 * Version 2 of HF53 with the same firmware id and IxlaVia id. It has a minimum IxlaVia version of
 * 0x0203 and a shorter hidden list.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF53_V2 : HF5Base
    {
        public new static string DeviceName => "HF53";

        public new static int Version => 2;

        public new static int FirmwareId => 1011;

        public new static string PortTypes => "USB";

        public new static string IxlaViaId => "H53";

        /// <summary>
        /// 0x0203 is 515 decimal, unlike the 0x0300 used by the other version 2 types.
        /// </summary>
        public new static int IxlaViaMinVersion => 0x0203;

        /// <summary>
        /// Drops AutoPowerOff and ShowSerialInStatusLine from HF53's list, so those properties are
        /// not hidden here.
        /// </summary>
        public override string HiddenProperties { get; } = "Write-Settings,FDA,Version,Status," +
                                                           "TempUnitString,CalcUnitString,PressureUnitString," +
                                                           "Hf52Intervall,";
    }
}
