/*
 * Version 2 "TF52" device on HC2Base. The constructor installs the two-wire characteristic, which
 * has no Rs485Address, and IxlaViaTiming2L. The statics give firmware id 1003, IxlaVia id "F106"
 * and minimum IxlaVia version 0x0300 (768).
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class TF52_V2 : HC2Base
    {
        public new static string DeviceName
        {
            get { return "TF52"; }
        }
        public new static int Version
        {
            get { return 2; }
        }
        public new static int FirmwareId
        {
            get { return 1003; }
        }
        public new static string PortTypes
        {
            get { return "USB"; }
        }
        public new static string IxlaViaId
        {
            get { return "F106"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0x0300; }
        }
        public override IDeviceCharacteristic Characteristic { get; }
        /// <summary>
        /// Hides DisplayMode in addition to Relais and UserProtocol; every name ends in a comma.
        /// </summary>
        public override string HiddenProperties { get; } = "Relais,UserProtocol,DisplayMode,";

        /// <summary>
        /// Both assignments run after the base constructor, so they replace whatever HC2Base set.
        /// </summary>
        public TF52_V2()
        {
            Characteristic = new HFx_2Wire_Characteristic();
            Timing = new IxlaViaTiming2L();
        }
    }
}
