/*
 * Shared base for the HC2 probe drivers. It sets a USB port and HC2Characteristic, exposes
 * properties, factory data, test and firmware update adapters, installs humidity and temperature
 * adjusters, and filters calculation choices. Derived drivers mostly shadow only the static
 * identification values, and some also replace the hidden property list, the characteristic or the
 * adjusters.
 */
using AltaTix.Device.RMS;
using AltaTix.Enums;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using Microsoft.Extensions.Logging;
using static IxlaVia.DeviceBase;
using static IxlaVia.HygroClip;
using System;
using System.Collections.Generic;

namespace AltaTix.Device
{
	public class HC2Base : IxlaViaBase
	{
		public static string DeviceName { get { return "HC2Base"; } }
		public static int Version { get { return 1; } }
		public static int FirmwareId { get { return 0; } }
		public static string PortTypes { get { return "USB"; } }
		public static string IxlaViaId { get { return ""; } }


		//Data
		public override IDeviceIdentify Identify { get; set; }
		public override IDeviceCharacteristic Characteristic { get; }
		public IxlaViaPropertyFactoryAdapter<DeviceProperties, DeviceMFG> Properties { get; set; }
		public IxlaViaFactoryAdapter<DeviceMFG> FactoryData { get; set; }
		public IxlaViaTestAdapter<DeviceTest> DeviceTest { get; set; }
		public IxlaViaWriteOnlyAdapter<FirmwareUpdate> FirmwareUpdate { get; set; }
		/// <summary>
		/// Calculation names these devices do not offer; the set compares names case-sensitively.
		/// </summary>
		private static readonly HashSet<string> _UnsupportedCalculations = new HashSet<string>
		{
			"CALC_WETBULB_Tw",
			"CALC_ENTHALPY_H",
			"CALC_VAPOR_CONC_Dv",
			"CALC_SPEC_HUMI_Q",
			"CALC_MIXING_RATIO_R",
			"CALC_CONC_AT_SAT_Dvs",
			"CALC_PARTIAL_PR_E",
			"CALC_SATURATION_PR_Ew"
		};

		/// <summary>
		/// Comma-separated names with a trailing comma; derived drivers replace the whole string.
		/// </summary>
		public override string HiddenProperties { get; } = "Display,Relais,UserProtocol,";

		public HC2Base()
		{
			Characteristic = new HC2Characteristic();
			PortType = InterfaceTyp.USB;
		}

		public override bool IsEnumValueSupported(Type enumType, string enumValueName)
		{
			// Matches on the simple type name, so any enum called eCalculation is filtered
			// whatever its namespace. For example, CALC_ENTHALPY_H gives false, while a name not
			// in the set gives true.
			if (enumType.Name == "eCalculation")
			{
				return !_UnsupportedCalculations.Contains(enumValueName);
			}
			return base.IsEnumValueSupported(enumType, enumValueName);
		}
	
		public override void InitAdjust()
		{
			Adjust = new List<IAdjust>();
			Adjust.Add(new Hc2HumiAdjust() { Driver = this });
			Adjust.Add(new Hc2TempAdjust() { Driver = this });
		}
	}

	/// <summary>
	/// Capabilities shared by the HC2 family, with logging off and factory data on.
	/// </summary>
	public class HC2Characteristic : CharacteristicBase
	{
		public override bool MeasureValues { get { return true; } }
		public override bool Properties { get { return true; } }
		public override bool WriteProtection { get { return true; } }
		public override bool Rs485Address { get { return true; } }
		public override bool Logging { get { return false; } }
		public override bool FirmwareUpdate { get { return true; } }
		public override bool Adjust { get { return true; } }
		public override bool Calibrate { get { return true; } }
		public override bool HasFactoryData { get { return true; } }
	}
}
