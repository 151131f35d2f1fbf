/*
 * Static identity of the "HF73A" HC2Base device: version 1, firmware id 1004, USB, IxlaVia id
 * "F173" and minimum IxlaVia version 0. XB32A derives from this class.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF73A : HC2Base
    {
        public new static string DeviceName
        {
            get { return "HF73A"; }
        }
        public new static int Version
        {
            get { return 1; }
        }
        public new static int FirmwareId
        {
            // XB32A does not redeclare this, so XB32A.FirmwareId also resolves to 1004.
            get { return 1004; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F173"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }
    }
}
