/*
 * Defines the "HF52" device on HF5Base together with HF52Characteristic, which turns off the
 * Rs485Address and Adjust capabilities of HF5Characteristic. The constructor installs
 * IxlaViaTiming2L and that characteristic. InitAdjust leaves the adjustment list empty, in line
 * with Adjust being false.
 */
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF52 : HF5Base
    {
        public new static string DeviceName => "HF52";

        public new static int Version => 1;

        public new static int FirmwareId => 1012;

        public new static string PortTypes => "USB";

        public new static string IxlaViaId => "H52";

        public new static int IxlaViaMinVersion => 0;

        /// <summary>
        /// Set in the constructor. HF5Base's constructor has already assigned its own
        /// HF5Characteristic, and this override hides that value from virtual callers.
        /// </summary>
        public override IDeviceCharacteristic Characteristic { get; }

        /// <summary>
        /// Built from three concatenated literals. Each piece ends in a comma, so the last name of
        /// one piece and the first of the next stay separated.
        /// </summary>
        public override string HiddenProperties { get; } = "Write-Settings,FDA,Version,Status," +
                                                           "TempUnitString,CalcUnitString,PressureUnitString," +
                                                           "AutoPowerOff,ShowSerialInStatusLine,MeasureIntervall,Hf52Intervall,BacklightTimeout,Backlight,UseHygroclipAlarm,";

        public HF52()
        {
            Timing = new IxlaViaTiming2L();
            Characteristic = new HF52Characteristic();
        }

        /// <summary>
        /// Replaces HF5Base's version, which would add the Hc2HumiAdjustHcc and Hc2TempAdjustHcc
        /// adjusters, with an empty list.
        /// </summary>
        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
        }
    }

    /// <summary>
    /// Only the two flags below differ from HF5Characteristic; every other capability is inherited.
    /// </summary>
    public class HF52Characteristic : HF5Characteristic
    {
        public override bool Rs485Address => false;

        public override bool Adjust => false;
    }
}
