/*
 * XB3x version 2 driver on HC2Base with the same name and IxlaVia id F103 as H2903L, but with
 * FirmwareId 1003 and a minimum IxlaVia version of 3<<8, which is 768.
 */
using AltaTix.Device.RMS;
using System;
using AltaTix.Device;
using AltaTix.Enums;
using Microsoft.Extensions.Logging;

namespace AltaTix.Device
{
	public class H2903L_V2 : HC2Base
	{
		public static new string DeviceName { get { return "XB3x"; } }
		public static new int Version { get { return 2; } }
		public static new int FirmwareId { get { return 1003; } }
		public static new string PortTypes { get { return "USB"; } }
		public static new string IxlaViaId { get { return "F103"; } }
		public static new int IxlaViaMinVersion { get { return (3 << 8); } }
	}
}
