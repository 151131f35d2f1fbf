/*
 * HF52_V2 variant with its own static name, IxlaVia id and firmware id (1013). Everything else
 * comes from HF52_V2.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF52Ex_V2 : HF52_V2
    {
        public new static string DeviceName => "HF52-EX";
        public new static string IxlaViaId => "H59";
        public new static int FirmwareId => 1013;
    }
}
