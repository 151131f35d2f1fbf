/*
 * Same driver as HC2A_AW except for IxlaVia id F8, allowed ports USB and RS232, and RS232 as the
 * default port.
 */
using AltaTix.Device.RMS;
using System;
using System.Collections.Generic;
using AltaTix.Device;
using AltaTix.Enums;
using Microsoft.Extensions.Logging;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
	public class HC2A_AW_USB : HC2Base
	{
		public static new string DeviceName { get { return "HC2A-AW-USB"; } }
		public static new int Version { get { return 1; } }
		public static new int FirmwareId { get { return 1003; } }
		public static new string PortTypes { get { return "USB,RS232"; } }
		public static new string IxlaViaId { get { return "F8"; } }
		public static new int IxlaViaMinVersion { get { return 0; } }

		public override IDeviceCharacteristic Characteristic { get; }
		public override string HiddenProperties { get; } = "Display,Relais,UserProtocol,HumiUnit,Output,";

		public HC2A_AW_USB()
		{
			Characteristic = new HC2A_AW_Characteristic();
			// Runs after the HC2Base constructor has set USB, so RS232 is the port in use unless
			// it is changed later.
			PortType = InterfaceTyp.RS232;
		}

		public override void InitAdjust()
		{
			// Hc2AwAdjust takes the place of the humidity adjuster that HC2Base installs.
			Adjust = new List<IAdjust>{  new Hc2AwAdjust() { Driver = this},
										 new Hc2TempAdjust() { Driver = this}
										 };

		}
	}
}
