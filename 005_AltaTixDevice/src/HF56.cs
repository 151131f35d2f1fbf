/*
 * HF53 variant with its own name, IxlaVia id and firmware id (1014). Its other statics and
 * behaviour are HF53's.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF56 : HF53
    {
        public new static string DeviceName => "HF56";
        public new static string IxlaViaId => "H56";

        public new static int FirmwareId => 1014;
    }
}
