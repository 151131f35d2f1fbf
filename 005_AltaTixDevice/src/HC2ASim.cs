/*
 * Simulated HC2A reached over TCP. It is built directly on IxlaViaBase rather than HC2Base, so it
 * declares its own adapters, including a Logging adapter that HC2Base does not have, and a
 * characteristic with logging switched on. It uses the same humidity and temperature adjusters as
 * HC2Base.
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
	public class HC2ASim : IxlaViaBase
	{
		public static string DeviceName { get { return "HC2ASim"; } }
		public static int Version { get { return 1; } }
		public static int FirmwareId { get { return -1; } }
		public static string PortTypes { get { return "LAN"; } }
		public static string IxlaViaId { get { return "F19"; } }


		//Data
		public override IDeviceIdentify Identify { get; set; }
		public override IDeviceCharacteristic Characteristic { get; }
		public IxlaViaPropertyFactoryAdapter<DeviceProperties, DeviceMFG> Properties { get; set; }
		public IxlaViaTestAdapter<DeviceTest> DeviceTest { get; set; }
		public IxlaViaWriteOnlyAdapter<FirmwareUpdate> FirmwareUpdate { get; set; }
		public SimLogging Logging { get; set; }

		public HC2ASim()
		{
			Characteristic = new HC2SimCharacteristic();
			PortType = InterfaceTyp.TCP;
		}

		public override void InitAdjust()
		{
			Adjust = new List<IAdjust>();
			Adjust.Add(new Hc2HumiAdjust() { Driver = this });
			Adjust.Add(new Hc2TempAdjust() { Driver = this });
		}

		public class HC2SimCharacteristic : CharacteristicBase
		{
			public override bool MeasureValues { get { return true; } }
			public override bool Properties { get { return true; } }
			public override bool WriteProtection { get { return true; } }
			public override bool Rs485Address { get { return true; } }
			/// <summary>
			/// Logging is enabled here, unlike in HC2Characteristic, and HasFactoryData is left at
			/// the base default.
			/// </summary>
			public override bool Logging { get { return true; } }
			public override bool FirmwareUpdate { get { return true; } }
			public override bool Adjust { get { return true; } }
			public override bool Calibrate { get { return true; } }
		}

		public class HC2ATiming : DeviceTimingBase
		{
			/// <summary>
			/// These are the same values as RmsProbeTiming except ReceiveTimeout2, which is 100
			/// here instead of 0.
			/// </summary>
			public HC2ATiming()
			{
				ReceiveTimeout1 = 500;
				ReceiveTimeout2 = 100;
				Retries = 0;
				RetryDelay = 20;
				MultipartDelay = 5;
				CloseDelay = 1000;
			}
		}
	}
}
