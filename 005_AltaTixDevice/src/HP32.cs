/*
 * Describes the HP32 device type. Static members give its name, version, firmware, port type text
 * and identifiers. Each instance gets a fixed capability set and a raw HID port type in its
 * constructor. Its logging and property objects are left for callers to assign.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;

namespace AltaTix.Device
{
    public class HP32 : IxlaViaBase
    {
        #region Public Properties

        public static string DeviceName { get => "HP32"; }
        public static int Version { get => 1; }
        public static int FirmwareId { get => 1016; }
        public static string PortTypes { get => "USB"; }
        public static string IxlaViaId { get => "J56"; }
        public static int IxlaViaMinVersion { get => 0; }
        public HP32Logging Logging { get; set; }
        public HP32MultiProperties Properties { get; set; }

        #endregion Public Properties

        #region Public Constructors
        public HP32() : base()
        {
            Characteristic = new Hp32Characteristic();
            // The instance port type is raw HID, a value separate from the static PortTypes text
            // "USB".
            PortType = InterfaceTyp.RAW_HID;
        }

        #endregion Public Constructors

        #region Device Implementation

        /// <summary>
        /// Get-only, so the constructor is the only place it can be set.
        /// </summary>
        public override IDeviceCharacteristic Characteristic { get; }

        #endregion IDevice Implementation
    }
}
