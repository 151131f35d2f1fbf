/*
 * HCD version 1 probe driver on RmsDeviceBaseProbe rather than the IxlaVia base. It reads
 * PropertiesData_Probe through an RMS property adapter, uses RmsProbeTiming and installs the HCD
 * humidity and temperature adjusters. HcdCharacteristic, which HCD_V2 also uses, turns write
 * protection and audit trail off and firmware update, adjustment and calibration on.
 */
using System;
using System.Collections.Generic;
using wDevicePortable.Driver.Measurement;
using wDevicePortable.Driver.Properties;
using AltaTix.Enums;
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
	public class HCD : RmsDeviceBaseProbe
	{
		public static string DeviceName { get { return "HCD"; } }
		public static int Version { get { return 1; } }
		public static int FirmwareId { get { return 4; } }

		public override IDeviceIdentify Identify { get; set; }

		public override IDeviceCharacteristic Characteristic { get; }

		//Data
		public RmsDevicePropertyAdapter<PropertiesData_Probe> Properties { get; set; }

		public HCD()
		{
			Characteristic = new HcdCharacteristic();
			// Replaces the base timing with the probe values, which include a ReceiveTimeout2 of
			// 0.
			Timing = new RmsProbeTiming();
		}

		public override void InitAdjust()
		{
			Adjust = new List<IAdjust>(){  new HcdHumiAdjust() { Driver = this},
												 new HcdTempAdjust() { Driver = this}
												 };
		}
	}

	public class HcdCharacteristic : CharacteristicBase
	{
		public override bool MeasureValues { get { return true; } }
		public override bool Properties { get { return true; } }
		public override bool WriteProtection { get { return false; } }
		public override bool Logging { get { return false; } }
		public override bool FirmwareUpdate { get { return true; } }
		public override bool AuditTrail { get { return false; } }
		public override bool Adjust { get { return true; } }
		public override bool Calibrate { get { return true; } }
	}
}
