/*
 * Static identity of the "XD3A" HC2Base device: version 1, firmware id 30, USB, IxlaVia id "F24"
 * and minimum IxlaVia version 0. No instance behaviour is changed.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class XD3A : HC2Base
    {
        /// <summary>
        /// Static with new, so it hides the base value only for lookups through XD3A.
        /// </summary>
        public new static string DeviceName
        {
            get { return "XD3A"; }
        }
        public new static int Version
        {
            get { return 1; }
        }
        public new static int FirmwareId
        {
            get { return 30; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F24"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }
    }
}
