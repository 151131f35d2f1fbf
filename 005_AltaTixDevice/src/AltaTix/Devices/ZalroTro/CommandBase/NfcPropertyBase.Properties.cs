using System.ComponentModel;
using AltaTix.Device;
using wDevicePortable.Attributes;
using AltaTix.Devices.Attributes;

namespace AltaTix.Devices.ZalroTro.CommandBase
{
    [ClassNiceName("Properties")]
    public abstract partial class NfcPropertyBase : PropertyBase
    {
        [Category("Serial Number")]
        public uint SerialNumber { get; set; }

        /// <summary>
        /// User defined device description
        /// </summary>
        public virtual string DeviceDescription { get; set; } = string.Empty;

        /// <summary>
        /// Flag indicating if display is available on device
        /// </summary>
        [ReadOnly(true)]
        [Category("Response")]
        public virtual bool DisplayAvailable { get; set; }

        /// <summary>
        /// Flag indicating if RS485 interface is availiable on device
        /// </summary>
        [Category("Response")]
        [ReadOnly(true)]
        public virtual bool RS485Available { get; set; }

        /// <summary>
        /// Firmware version number as hexadecimal C3B3 0000. (e.g. 'C3' means Chip-id, 'B3' means Firmware-id)
        /// </summary>
        [ClassNiceName("Firmware version")]
        [BigEndian]
        [HexDisplay]
        [Category("Firmware update")]
        public virtual uint FirmwareVersion { get; set; }

        /// <summary>
        /// Firmware build nr.
        /// </summary>
        [ClassNiceName("Build number")]
        [Category("Firmware update")]
        public virtual string FirmwareBuildNr { get; set; } = string.Empty;

        /// <summary>
        /// Owner name defined at manufacturing
        /// </summary>
        [Browsable(false)]
        public virtual string UserOwner { get; set; } = string.Empty;

        /// <summary>
        /// defines the first line on the display, forced to upper case
        /// </summary>
        [Browsable(false)]
        [DisplayName("Display line 1")]
        public virtual string DisplayTextLine1 { get; set; } = string.Empty;

        /// <summary>
        /// defines the second line on the display, forced to upper case
        /// </summary>
        [Browsable(false)]
        [DisplayName("Display line 2")]
        public virtual string DisplayTextLine2 { get; set; } = string.Empty;
    }
}
