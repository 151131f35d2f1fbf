/*
 * HF73A variant with its own static name and IxlaVia id; version 1 and firmware id 1004 come from
 * HF73A.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class XB32A : HF73A
    {
        public new static string DeviceName
        {
            get { return "XB32A"; }
        }
        public new static string IxlaViaId
        {
            get { return "F203"; }
        }
    }
}
