/*
 * HF53_V2 variant with its own name, IxlaVia id and firmware id (1014). Everything else is
 * inherited.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF56_V2 : HF53_V2
    {
        public new static string DeviceName => "HF56";
        public new static string IxlaViaId => "H56";

        public new static int FirmwareId => 1014;
    }
}
