/*
 * HF53 with its own static name and IxlaVia id; the version and firmware id come from HF53.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF54 : HF53
    {
        public new static string DeviceName => "HF54";
        public new static string IxlaViaId => "H54";
    }
}
