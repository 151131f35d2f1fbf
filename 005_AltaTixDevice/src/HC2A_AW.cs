/*
 * HC2A-AW driver on HC2Base with IxlaVia id F7. It swaps in a characteristic without factory data,
 * hides HumiUnit and Output instead of EnableHumiLimit, and adjusts with the AW and temperature
 * adjusters instead of the humidity and temperature ones.
 */
using System;
using System.Collections.Generic;
using AltaTix.Interfaces.Interface;
using AltaTix.Device.RMS;
using AltaTix.Enums;

namespace AltaTix.Device
{
	public class HC2A_AW : HC2Base
	{
		public static new string DeviceName { get { return "HC2A-AW"; } }
		public static new int Version { get { return 1; } }
		public static new int FirmwareId { get { return 1003; } }
		public static new string PortTypes { get { return "USB"; } }
		public static new string IxlaViaId { get { return "F7"; } }
		public static new int IxlaViaMinVersion { get { return 0; } }

		public override IDeviceCharacteristic Characteristic { get; }
		public override string HiddenProperties { get; } = "Display,Relais,UserProtocol,HumiUnit,Output,";
		public HC2A_AW()
		{
			// The base constructor has already stored HC2Characteristic in its own backing field;
			// callers read this overriding property instead.
			Characteristic = new HC2A_AW_Characteristic();
		}

		public override void InitAdjust()
		{
			Adjust = new List<IAdjust>{  new Hc2AwAdjust() { Driver = this},
										 new Hc2TempAdjust() { Driver = this}
										 };

		}
	}
}
