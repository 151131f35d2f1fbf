/*
 * Declares the MP102H device on top of HF5Base, giving it its own static identity values and its
 * own list of hidden properties.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class MP102H : HF5Base
    {
        /// <summary>
        /// Static members cannot be overridden, so these values apply only when read through
        /// MP102H, not through HF5Base.
        /// </summary>
        public new static string DeviceName => "MP102H";

        public new static int Version => 1;

        public new static int FirmwareId => 1026;

        public new static string PortTypes => "USB";

        public new static string IxlaViaId => "H153";

        public new static int IxlaViaMinVersion => 0;

        /// <summary>
        /// Comma-separated property names, ending with a trailing comma.
        /// </summary>
        public override string HiddenProperties { get; } = "Write-Settings,FDA,Version,Status," +
                                                           "TempUnitString,CalcUnitString,PressureUnitString," +
                                                           "AutoPowerOff,ShowSerialInStatusLine,Hf52Intervall,Display,";
    }
}
