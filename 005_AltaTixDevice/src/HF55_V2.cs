/*
 * HF53_V2 with its own name and IxlaVia id; the version, firmware id and hidden list are
 * inherited.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF55_V2 : HF53_V2
    {
        public new static string DeviceName => "HF55";
        public new static string IxlaViaId => "H55";
    }
}
