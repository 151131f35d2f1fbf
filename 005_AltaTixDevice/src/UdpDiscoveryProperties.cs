using AltaTix.Enums;
using System.IO;
using System.Net;

namespace AltaTix.Device
{
	public class UdpDiscoveryProperties : PropertyBase
	{
		/// <summary>
		/// Not part of the payload, since neither method reads or writes it.
		/// </summary>
		public IPAddress LocalInterfaceAddres { get; set; } = new IPAddress(0);
		public DeviceType DeviceID { get; set; }
		public uint Serial { get; set; }
		public bool DHCP { get; set; }
		public IPAddress IP { get; set; } = new IPAddress(0);
		public IPAddress SubnetMask { get; set; } = new IPAddress(0);
		public IPAddress Gateway { get; set; } = new IPAddress(0);
		public IPAddress PrimaryDNS { get; set; } = new IPAddress(0);
		public IPAddress SecondaryDNS { get; set; } = new IPAddress(0);

		public override byte[] ReadCommand
		{
			get
			{
				return new byte[] { 0x65 };
			}
		}

		public override byte[] WriteCommand
		{
			get
			{
				return new byte[] { 0x67 };
			}
		}
		public override void DeSerialize(MemoryStream ms)
		{
			DeviceID = (DeviceType)ms.ReadBYTE();
			Serial = ms.ReadUInt();
			DHCP = ms.ReadBool();
			IP = ms.ReadIP();
			SubnetMask = ms.ReadIP();
			Gateway = ms.ReadIP();
			PrimaryDNS = ms.ReadIP();
			SecondaryDNS = ms.ReadIP();
		}
		public override void Serialize(MemoryStream ms)
		{
			// DeviceID is sent as a single byte, so only enum values from 0 to 255 survive the
			// round trip; the order here must stay identical to DeSerialize.
			ms.Write((byte)DeviceID);
			ms.Write(Serial);
			ms.Write(DHCP);
			ms.Write(IP);
			ms.Write(SubnetMask);
			ms.Write(Gateway);
			ms.Write(PrimaryDNS);
			ms.Write(SecondaryDNS);
		}
	}
}
