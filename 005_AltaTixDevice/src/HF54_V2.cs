/*
 * HF53_V2 with its own static name and IxlaVia id, inheriting the version 2 statics and hidden
 * list.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF54_V2 : HF53_V2
    {
        public new static string DeviceName => "HF54";
        public new static string IxlaViaId => "H54";
    }
}
