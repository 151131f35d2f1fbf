/*
 * "HF32" device on HC2Base. Its constructor installs a characteristic with Rs485Address switched
 * off and the IxlaViaTiming2L timing. The static members give version 1, firmware id 1002 and
 * IxlaVia id "F32".
 */
using System;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF32 : HC2Base
    {
        public new static string DeviceName
        {
            get { return "HF32"; }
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
            get { return "F32"; }
        }
        public new static int IxlaViaMinVersion
        {
            get { return 0; }
        }
        /// <summary>
        /// Get-only override, so it can be assigned only in the constructor. Callers going through
        /// the virtual property see the value set there rather than anything HC2Base exposes.
        /// </summary>
        public override IDeviceCharacteristic Characteristic { get; }

        public HF32()
        {
            // HFx_2Wire_Characteristic is HC2Characteristic with only Rs485Address changed to
            // false.
            Characteristic = new HFx_2Wire_Characteristic();
            Timing = new IxlaViaTiming2L();
        }
    }
}
