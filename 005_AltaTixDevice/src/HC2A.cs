/*
 * HC2A driver on HC2Base with FirmwareId 30 and IxlaVia id F20, declaring no IxlaViaMinVersion of
 * its own. It hides the same properties as HC2, which are the HC2Base list plus EnableHumiLimit
 * and Endstufe.
 */
using AltaTix.Device.RMS;
using System;
using AltaTix.Device;
using AltaTix.Enums;
using Microsoft.Extensions.Logging;

namespace AltaTix.Device
{
	public class HC2A : HC2Base
	{
		public static new string DeviceName { get { return "HC2A"; } }
		public static new int Version { get { return 1; } }
		public static new int FirmwareId { get { return 30; } }
		public static new string PortTypes { get { return "USB"; } }
		public static new string IxlaViaId { get { return "F20"; } }
		public override string HiddenProperties { get; } = "Display,Relais,EnableHumiLimit,UserProtocol,Endstufe,";
	}
}
