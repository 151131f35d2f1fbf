/*
 * Static identity of an HC2Base device named "HC2-IC-T" reached over USB: version 1, firmware id
 * 1002, IxlaVia id "F3" and minimum IxlaVia version 0. No behaviour is added to the base.
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HC2ICT : HC2Base
    {
        /// <summary>
        /// Declared new and static, so it hides HC2Base.DeviceName only for lookups made through
        /// HC2ICT.
        /// </summary>
        public new static string DeviceName
        {
            get { return "HC2-IC-T"; }
        }
        public new static int Version
        {
            get { return 1; }
        }
        public new static int FirmwareId
        {
            get { return 1002; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F3"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }
    }
}
