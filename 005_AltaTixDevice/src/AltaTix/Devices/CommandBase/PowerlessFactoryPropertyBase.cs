/*
 * Holds the device's firmware version fields and its factory record, all filled from one read
 * reply. The request is the fixed two-byte ReadCommand below. DeSerialize consumes the reply
 * stream from its current position, assigning each property in turn, so the order of its
 * statements is the expected layout of the reply. The Category attributes group the values in a
 * property grid, and the command is hidden there.
 */
using AltaTix.Device;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.CommandBase
{
    /// <summary>
    /// Reads factory data from the powerless device.
    /// </summary>
    public class PowerlessFactoryPropertyBase : AltaTix.Device.ReadOnlyPropertyBase
    {
        #region DeviceInformation
        /// <summary>
        /// The Category text is the group heading a property grid shows; the two groups here split
        /// version fields from factory data.
        /// </summary>
        [Category("Device Information")]
        public UInt16 FirmwareVersion { get; set; }
        [Category("Device Information")]
        public byte MinorVersion { get; set; }
        [Category("Device Information")]
        public byte MayorVersion { get; set; }
        [Category("Device Information")]
        public byte DriverVersion { get; set; }
        #endregion

        #region Factory Data
        [Category("Factory Data")]
        public byte EEPROM_Fact_Version { get; set; }
        [Category("Factory Data")]
        public byte DeviceId { get; set; }
        [Category("Factory Data")]
        public UInt16 PCBNumber { get; set; }
        [Category("Factory Data")]
        public UInt16 PCBVersion { get; set; }
        [Category("Factory Data")]
        public UInt32 Serial { get; set; }
        [Category("Factory Data")]
        public byte RPCId { get; set; }
        [Category("Factory Data")]
        public DateTime RPCDate { get; set; }
        [Category("Factory Data")]
        public byte ProdId { get; set; }
        [Category("Factory Data")]
        public DateTime ProdDate { get; set; }
        [Category("Factory Data")]
        public byte AdjustId { get; set; }
        [Category("Factory Data")]
        public DateTime AdjustDate { get; set; }
        [Category("Factory Data")]
        public UInt64 ManufacturerNumber { get; set; }
        [Category("Factory Data")]
        public bool DisplayAvailable { get; set; }
        [Category("Factory Data")]
        public bool RS485Available { get; set; }
        #endregion

        /// <summary>
        /// Browsable(false) keeps the raw command bytes out of the property grid.
        /// </summary>
        [Browsable(false)]
        public override byte[] ReadCommand => new byte[] { 0x00, 0x0F };

        /// <summary>
        /// Every read advances the same stream, so inserting, removing or reordering a line shifts
        /// all the fields after it. The reply must hold at least as many bytes as these reads
        /// consume.
        /// </summary>
        public override void DeSerialize(MemoryStream ms)
        {
            FirmwareVersion = ms.ReadUShort();
            MinorVersion = ms.ReadBYTE();
            MayorVersion = ms.ReadBYTE();
            DriverVersion = ms.ReadBYTE();
            EEPROM_Fact_Version = ms.ReadBYTE();
            DeviceId = ms.ReadBYTE();
            PCBNumber = ms.ReadUShort();
            PCBVersion = ms.ReadUShort();
            Serial = ms.ReadUInt();
            RPCId = ms.ReadBYTE();
            RPCDate = ms.ReadDateTime();
            ProdId = ms.ReadBYTE();
            ProdDate = ms.ReadDateTime();
            AdjustId = ms.ReadBYTE();
            AdjustDate = ms.ReadDateTime();
            // Called in static form rather than as an extension, but it reads from the same stream
            // position as the calls around it.
            ManufacturerNumber = AltaTix.Device.StreamExtensions.ReadULong(ms);
            DisplayAvailable = ms.ReadBool();
            RS485Available = ms.ReadBool();
        }
    }
}
