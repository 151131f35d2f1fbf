/*
 * HF53 with its own static name and IxlaVia id; all other values come from HF53.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF55 : HF53
    {
        public new static string DeviceName => "HF55";
        public new static string IxlaViaId => "H55";
    }
}
