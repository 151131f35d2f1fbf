/*
 * Drives a DralaRix unit over RS232 at 19200 baud, no parity, 8 data bits and 1 stop bit, using
 * its own named protocol and a fresh IxlaViaBaseTiming. Identification reads the DralaRixInfo
 * properties and a measurement, then fills Identify from the class's static values and the two
 * readings. Setpoints are written in Celsius, and firmware update is refused.
 */
using System;
using System.Threading.Tasks;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Device.RMS;
using AltaTix.Device.Protocol;
using Microsoft.Extensions.Logging;
using IxlaVia.DralaRix;

namespace AltaTix.Device
{
	public class DralaRix : IxlaViaBase
	{
		public static string DeviceName { get { return "DralaRix"; } }
		public static int Version { get { return 1; } }
		public static int FirmwareId { get { return 1024; } }
		public static string PortTypes { get { return "RS232"; } }
		public static string IxlaViaId { get { return "F110"; } }
		public static int IxlaViaMinVersion { get { return 0; } }
		public override string ProtocolName { get { return "DralaRixProtocol"; } }

		//Data
		public override IDeviceCharacteristic Characteristic { get; }
		public IxlaViaPropertyAdapter<DralaRixInfo> Properties { get; set; }

		public DralaRix()
		{
			PortSettings = "19200,n,8,1";
			PortType = InterfaceTyp.RS232;
			Characteristic = new DralaRixCharacteristic();
			Timing = new IxlaViaBaseTiming();
		}

		public override async Task<string> ReadIdentifyAsync()
		{
			try
			{
				IReadable p = GetProperty<IReadable>(nameof(Properties));
				string propStatus = await ReadAsync(p);
				IMeasureData m = await ReadMeasureDataAsync();
				// Identify is built only when both reads report OK. The property status is
				// returned if it is not OK, otherwise the measurement status, so a failed property
				// read is reported even when the measurement succeeded; an exception becomes its
				// message.
				if (propStatus == "OK" && m.Status == "OK")
				{
					DralaRixInfo pd = (DralaRixInfo)Properties.ReadObject;
					IxlaViaIdentify = GetDeviceId();
					Type t = GetType();
					Identify = new DeviceIdentify();
					Identify.Name = t.GetStaticProperty<string>(nameof(DeviceName));
					Identify.FirmwareId = t.GetStaticProperty<int>(nameof(FirmwareId));
					Identify.Description = Identify.Name;
					Identify.Version = t.GetStaticProperty<int>(nameof(Version));
					Identify.Address = GetAddress();
					Identify.Serial = _MeasureData.Serial;
					Identify.FirmwareVersion = IxlaViaMeasureAdapter<IxlaVia.DeviceBase.DeviceMeasurement>.GetFirmwareVersion(pd.FirmwareVersion);
					Identify.Status = "OK";
				}
				return propStatus == "OK" ? m.Status : propStatus;
			}
			catch (Exception ex)
			{
				return (ex.Message);
			}
		}


		public override async Task<string> UpdateFirmware(byte[] data)
		{
			throw new NotSupportedException();
		}


		public string WriteSetpoint(float temp)
		{
			DralaRixSetpoint setpoint = new DralaRixSetpoint() { TempSetpoint = temp, TempUnit = DralaRixInfo.eTempUnit.Celcius };
			return Write(new IxlaViaWriteOnlyAdapter<DralaRixSetpoint>(setpoint));
		}

		String GetDeviceId()
		{
			string rid = "";
			if (Protocol is AsciiProtocol)
			{
				rid = ((AsciiProtocol)Protocol).ReceiveId.ToString();
			}
			// Joins the AsciiProtocol receive id, which is empty for any other protocol, with the
			// device type text, with no separator between them.
			return rid + _MeasureData.DeviceType.ToString();
		}
	}
}
