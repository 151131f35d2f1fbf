/*
 * Parses an identification reply requested with the two-byte command 7, 1. DeSerialize reads the
 * fields in wire order and sets Status to OK after the last one; FirmwareId, Serial, Name and
 * Address are not filled by it.
 */
using AltaTix.Device.RMS;
using AltaTix.Enums;
using System;
using System.IO;

namespace AltaTix.Device
{
	public class NfcIdentify : ReadOnlyPropertyBase
	{
		public int FirmwareId { get; set; }
		public uint Serial { get; set; }
		public int FirmwareVersion { get; set; }
		public int Version { get; set; }
		public ushort FileIndex { get; set; }
		public ushort FileCount { get; set; }
		public byte ProbeCount { get; set; }
		public ushort ProbeFirmwareId { get; set; }
		public DateTime ProbeNextAdjustDate { get; set; }

		public string FirmwareVersionString
		{
			get
			{
				// The high byte is the major number and the low byte the minor number, so 0x0203
				// gives "V2.3".
				return String.Format("V{0}.{1}",FirmwareVersion>>8, FirmwareVersion&0xff);
			}
		}

		public override byte[] ReadCommand
		{
			get
			{
				return new byte[] { 7, 1 };
			}
		}
		public override void DeSerialize(MemoryStream ms)
		{
			// Field order and widths must match the reply exactly, because reordering any field
			// shifts every field after it.
			FirmwareVersion = ms.ReadUShort();
			Version = ms.ReadBYTE();
			FileIndex = ms.ReadUShort();
			FileCount = ms.ReadUShort();
			ProbeCount = ms.ReadBYTE();
			ProbeFirmwareId = ms.ReadUShort();
			ProbeNextAdjustDate = ms.ReadDateTime();
			Status = "OK";
		}

		public string Status { get; set; } = "";
		public string Name { get; set; } = "";
		public string Address { get; set; } = "";

		public NfcIdentify()
		{
		}
	}
}
