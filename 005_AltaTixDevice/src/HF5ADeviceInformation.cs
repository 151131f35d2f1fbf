/*
 * Reads a fixed-layout device information block. The request carries no payload, because Serialize
 * writes nothing, and DeSerialize fills the properties in the order the response bytes arrive.
 */
using System.ComponentModel;
using System;
using System.IO;
using AltaTix.Device;
using HF5AEnums = AltaTix.Device.HF5AEnums;

namespace AltaTix.Device
{
    [DisplayName("Device information")]
    public class HF5ADeviceInformation : NfcDeviceInformationBase
    {
        //Response
        [Category("Device")]
        public ushort FirmwareVersion { get; set; }
        [Category("Device")]
        public byte DriverVersion { get; set; }
        [Category("Device")]
        public ushort CurrAuditTrailFile { get; set; }
        [Category("Device")]
        public ushort TotalAuditTrailFiles { get; set; }
        [Category("Device")]
        public byte TotalNrOfProbes { get; set; }
        [Category("Device")]
        public AltaTix.Device.HF5AEnums.FirmwareID ProbeXFirmwareID { get; set; }
        [Category("Device")]
        public DateTime ProbeNextAdjustDate { get; set; }

        public override byte[] ReadCommand => new byte[] { 0x07, 0x01 };

        public override byte[] WriteCommand => new byte[] { 0x07, 0x01 };

        public override void Serialize(MemoryStream ms)
        {
        }

        public override void DeSerialize(MemoryStream ms)
        {
            // Fields are read strictly in sequence, with no lengths or tags, so inserting,
            // removing or reordering a line shifts every later field.
            FirmwareVersion = ms.ReadUShort();
            DriverVersion = ms.ReadBYTE();
            CurrAuditTrailFile = ms.ReadUShort();
            TotalAuditTrailFiles = ms.ReadUShort();
            TotalNrOfProbes = ms.ReadBYTE();
            // The firmware ID arrives as an unsigned 16-bit value cast to the enum; a number with
            // no matching member is kept as its raw value.
            ProbeXFirmwareID = (AltaTix.Device.HF5AEnums.FirmwareID)ms.ReadUShort();
            ProbeNextAdjustDate = ms.ReadDateTime();
        }
    }
}
