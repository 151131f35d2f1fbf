/*
 * Second HCD version with the same name and FirmwareId 4, built on RmsDeviceBase and reading
 * PropertiesData_Probe_2. It reuses HcdCharacteristic and RmsProbeTiming.
 */
using System;
using wDevicePortable.Driver.Measurement;
using wDevicePortable.Driver.Properties;
using AltaTix.Enums;
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
	public class HCD_V2 : RmsDeviceBase
	{
		public static string DeviceName { get { return "HCD"; } }
		public static int Version { get { return 2; } }
		public static int FirmwareId { get { return 4; } }

		public override IDeviceIdentify Identify { get; set; }

		public override IDeviceCharacteristic Characteristic { get; }

		//Data
		public RmsDeviceMeasureAdapter<MeasurementData_Probe> MeasureData { get; set; }
		public RmsDevicePropertyAdapter<PropertiesData_Probe_2> Properties { get; set; }

		public HCD_V2()
		{
			Characteristic = new HcdCharacteristic();
			Timing = new RmsProbeTiming();
		}

		public override IMeasureData ReadMeasureData()
		{
			// The measurement adapter is created on the first read and then reused, so each read
			// overwrites the same object and anyone holding it sees the latest values. The read
			// result string is stored as its Status.
			if (MeasureData == null)
			{
				MeasureData = new RmsDeviceMeasureAdapter<MeasurementData_Probe>(new MeasurementData_Probe(), DeviceName);
			}
			MeasureData.Status = Read(MeasureData);
			return MeasureData;
		}

		public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
		{
			if (MeasureData == null)
			{
				MeasureData = new RmsDeviceMeasureAdapter<MeasurementData_Probe>(new MeasurementData_Probe(), DeviceName);
			}
			// Works like ReadMeasureData but passes the given timing through to the read.
			MeasureData.Status = await ReadAsync(MeasureData, timing);
			return MeasureData;
		}

	}
}
