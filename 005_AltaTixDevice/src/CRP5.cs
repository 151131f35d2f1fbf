/*
 * Drives a LAN-attached CRP5 unit over TCP through the IxlaVia adapter classes. Relay switching
 * and maintenance mode go out as DeviceTest commands, while the switch lock lives in the
 * DeviceProperties block held by the Properties adapter. Lock reads and writes share that cached
 * properties object and read it from the device only when it has never been read, so later calls
 * work on the copy fetched first. Maintenance state comes from the last stored measurement rather
 * than from a fresh request.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Device.RMS;
using AltaTix.Device.Protocol;
using IxlaVia.CRP5;
using Microsoft.Extensions.Logging;

namespace AltaTix.Device
{
	public class CRP5 : IxlaViaBase
	{
		public static string DeviceName { get { return "CRP5"; } }
		public static int Version { get { return 1; } }
		public static int FirmwareId { get { return 1017; } }
		public static string PortTypes { get { return "LAN"; } }
		public static string IxlaViaId { get { return "C10"; } }


		//Data
		public IxlaViaPropertyAdapter<DeviceProperties> Properties { get; set; }
		public override IDeviceCharacteristic Characteristic { get; }

		public CRP5()
		{
			Characteristic = new Crp5Characteristic();
			PortType = InterfaceTyp.TCP;
			// Changes one value on the Timing object the base already holds instead of replacing
			// it, so every other timing value stays as the base set it.
			Timing.ReceiveTimeout2 = 500;
		}

		public override void InitAdjust()
		{
			Adjust = new List<IAdjust>();
			Adjust.Add(new Crp5DiffPressureAdjust() { Driver = this });
			Adjust.Add(new Hc2HumiAdjustHcc() { Driver = this, Index = 1 });
			Adjust.Add((new Hc2TempAdjustHcc() { Driver = this, Index = 1 }));
		}


		public override async Task<string> SwitchRelaisAsync(int index, bool state)
		{
			string s = state ? "1" : "0";

			IxlaViaReadOnlyAdapter<DeviceTest> testAdapter = new IxlaViaReadOnlyAdapter<DeviceTest>(
				 new DeviceTest() { Test = DeviceTest.eTest.SetRelays, Parameter = $"{index};{s};" });
			return await ReadAsync(testAdapter);
		}

		public override async Task<bool?> GetMaintenanceModeAsync()
		{
			bool? result = null;
			if (Characteristic.MaintenanceMode == false)
			{
				return false;
			}
			// Uses only the stored measurement and makes no device read, so the result is null
			// until a measurement has been taken.
			IxlaViaMeasureAdapter<IxlaVia.DeviceBase.DeviceMeasurement> mrd = (IxlaViaMeasureAdapter<IxlaVia.DeviceBase.DeviceMeasurement>)MeasureData;
			if (mrd != null)
			{
				result = mrd.MaintenanceMode;
			}
			return result;
		}
		public override async Task<string> SetMaintenanceModeAsync(bool state)
		{
			string s = state ? "1" : "0";
			IxlaViaReadOnlyAdapter<DeviceTest> testAdapter = new IxlaViaReadOnlyAdapter<DeviceTest>(
				 new DeviceTest() { Test = DeviceTest.eTest.StartStopMaintenance, Parameter = $"{s};"});
			return await ReadAsync(testAdapter);
		}
		public override async Task<bool?> GetSwitchLockAsync()
		{
			bool? result = null;
			if (Characteristic.SwitchLock == false)
			{
				return false;
			}
			// Looks the adapter up by the Properties name and reads it only while LastRead is
			// still default, so a later call reuses the earlier copy.
			var host = GetProperty<IReadable>(nameof(Properties));
			if (host.LastRead == default)
			{
				await ReadAsync(host);
			}
			if (host.ReadObject != null)
			{
				DeviceProperties pd = (DeviceProperties)host.ReadObject;
				result = pd.SwitchLockState;
			}
			return result;
		}

		public override async Task<string> SetSwitchLockAsync(bool status, string password)
		{
			// NoChange is returned when the lock is already in the requested state; pd is the
			// cached read object itself, so a change made here is seen by GetSwitchLockAsync
			// without a new read.
			string result = "NoChange";
			var host = GetProperty<IReadable>(nameof(Properties));
			if (host.LastRead == default)
			{
				await ReadAsync(host);
			}
			DeviceProperties pd = (DeviceProperties)host.ReadObject;
			if (pd.SwitchLockState == false && status != false)
			{
				pd.SwitchLockState = true;
				pd.SwitchLockPassword = password;
				var writeAdapter = new IxlaViaWriteOnlyAdapter<DeviceProperties>(pd);
				result = await WriteAsync(writeAdapter);

			}
			else if (pd.SwitchLockState == true && status == false)
			{
				// Unlocking needs the password stored when locking; a mismatch returns
				// PasswordError before anything is written.
				if (password != pd.SwitchLockPassword)
				{
					return "PasswordError";
				}

				pd.SwitchLockState = false;
				pd.SwitchLockPassword = "";
				var writeAdapter = new IxlaViaWriteOnlyAdapter<DeviceProperties>(pd);
				result = await WriteAsync(writeAdapter);

			}
			return result;
		}
	}

	public class Crp5Characteristic : CharacteristicBase
	{
		public override bool MeasureValues { get { return true; } }
		public override bool Properties { get { return true; } }
		public override bool WriteProtection { get { return true; } }
		public override bool Rs485Address { get { return true; } }
		public override int Relais { get { return 6; } }
		public override bool SwitchLock { get { return true; } }

		public override bool Adjust { get { return true; } }
		public override bool Calibrate { get { return true; } }
		public override bool MaintenanceMode { get { return true; } }
	}

}
