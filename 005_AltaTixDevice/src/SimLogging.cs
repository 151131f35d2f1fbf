/*
 * Simulates a data logger behind the LoggingBase operations without real logging hardware. Status,
 * clock, start, stop and delete act on the in-memory SimLoggStatus and SimLoggData, each after a
 * 10 ms delay. Download reads the real properties through the driver, optionally regenerates
 * synthetic humidity and temperature samples from the start time up to now, publishes them as
 * LoggData and copies the alarm limits onto them. SimLoggData keeps humidity at index 0 and
 * temperature at index 1, which both Add and the alarm mapping rely on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using static IxlaVia.HygroClip;

namespace AltaTix.Device
{
    public class SimLogging : LoggingBase
    {
        /// <summary>
        /// Set only by StartAsync; while it is still DateTime.MinValue, SimulateLoggData produces
        /// no samples.
        /// </summary>
        private DateTime _StartTime;
        public IxlaViaPropertyAdapter<DeviceProperties> Properties { get; set; }
        public SimLoggSettings LogSettings { get; set; } = new();
        public SimLoggStatus LogStatus { get; set; } = new();
        public SimLoggData LogDataStore { get; set; } = new();
        public bool EnableSimValues { get; set; }

        public SimLogging() : base()
        {
            Init();
        }

        /// <summary>
        /// DownloadAsync calls Driver.ReadAsync, so this constructor is the one to use for
        /// downloads; the parameterless one leaves Driver as the base sets it.
        /// </summary>
        public SimLogging(IDevice driver)
        {
            Driver = driver;
            Init();
        }

        /// <summary>
        /// Defaults: 10-second interval, battery 92, and a device clock 5 seconds ahead, so
        /// ReadStatus reports about +5 s deviation until SetTimeAsync runs.
        /// </summary>
        private void Init()
        {
            Properties = new IxlaViaPropertyAdapter<DeviceProperties>(new());
            EnableSimValues = true;

            LogSettings.Intervall = 10;
            LogStatus.BatteryStatus = 92;
            LogStatus.DeviceDateTime = DateTime.Now.AddSeconds(5);
        }

        public void AddLoggData(DateTime time, float humi, float temp)
        {
            LogDataStore.Add(time, humi, temp);
        }

        public override async Task ReadStatus()
        {
            var status = LogStatus;

            await Task.Delay(10);

            // Positive when the simulated device clock is ahead of the PC clock.
            TimeDeviation = status.DeviceDateTime - DateTime.Now;
            Battery = status.BatteryStatus;
            IsLogging = status.LoggingEnabled;
            Status = "OK";
        }

        public override async Task SetTimeAsync()
        {
            await Task.Delay(10);

            LogStatus.DeviceDateTime = DateTime.Now;
            // Close to zero right after setting, only the gap between the two DateTime.Now reads.
            TimeDeviation = LogStatus.DeviceDateTime - DateTime.Now;
            Status = "OK";
        }

        public override async Task StartAsync()
        {
            await Task.Delay(10);

            LogStatus.LoggingEnabled = true;
            IsLogging = true;
            // Each start moves the simulation window; StopAsync leaves _StartTime set, so later
            // downloads still generate samples up to the current time.
            _StartTime = DateTime.Now;
            Status = "OK";
        }

        public override async Task StopAsync()
        {
            await Task.Delay(10);

            LogStatus.LoggingEnabled = false;
            IsLogging = false;
            Status = "OK";
        }

        public override async Task DeleteAsync()
        {
            await Task.Delay(10);

            // Empties the values but keeps both series, so the humidity/temperature index order
            // survives.
            LogDataStore.Clear();

            Status = "OK";
        }

        public override async Task DownloadAsync()
        {
            // A status other than "OK" throws ApplicationException with that status, before any
            // LoggData is replaced.
            Status = await Driver.ReadAsync(Properties);

            if (Status != "OK")
                throw new ApplicationException(Status);

            // With simulation on, the store is rebuilt, discarding samples added through
            // AddLoggData.
            if (EnableSimValues)
                SimulateLoggData();

            LoggData = LogDataStore.LoggData;

            // Must follow the LoggData assignment because it searches LoggData for the series.
            ApplyAlarmSettings();

            Status = "OK";
        }

        private void ApplyAlarmSettings()
        {
            // Alarm 1 goes to the humidity series and alarm 2 to temperature; a missing series is
            // skipped.
            var p = (DeviceProperties)Properties.ReadObject;
            var x1 = LoggData.Where((x) => x.Parameter == MeasurePointType.Humi).FirstOrDefault();
            if (x1 != null)
            {
                x1.AlarmEnable = p.Alarm1Enable;
                x1.AlarmLow = p.Alarm1Low;
                x1.AlarmHigh = p.Alarm1Hi;
            }
            var x2 = LoggData.Where((x) => x.Parameter == MeasurePointType.Temp).FirstOrDefault();
            if (x2 != null)
            {
                x2.AlarmEnable = p.Alarm2Enable;
                x2.AlarmLow = p.Alarm2Low;
                x2.AlarmHigh = p.Alarm2Hi;
            }
        }

        private void SimulateLoggData()
        {
            if (_StartTime == DateTime.MinValue)
                return;

            LogDataStore.Clear();

            var Time = _StartTime;
            // E.g. start 12:00:00, interval 10, now 12:00:25 gives samples at :00, :10 and :20; at
            // :20 humidity is 35.667 and temperature 23.667.
            while (Time < DateTime.Now)
            {
                // The seconds part adds 0 to about 1.97, so values follow a sawtooth that repeats
                // every minute.
                var humi = (float)(35.0 + (Time.Second / 30.0));
                var temp = (float)(23.0 + (Time.Second / 30.0));
                LogDataStore.Add(Time, humi, temp);
                Time = Time.AddSeconds(LogSettings.Intervall);
            }
        }
    }


    public class SimLoggSettings
    {
        public int Intervall { get; set; }
    }
    public class SimLoggStatus
    {
        public bool LoggingEnabled { get; set; }
        public int BatteryStatus { get; set; }
        public DateTime DeviceDateTime { get; set; }
    }

    public class SimLoggData
    {
        /// <summary>
        /// Number of timestamps added; each Add writes one value to both series.
        /// </summary>
        public int Count { get; set; }
        public List<LoggDataSet> LoggData { get; set; } = new();
        public SimLoggData()
        {
            // Order matters: Add writes humidity to index 0 and temperature to index 1.
            LoggData.Add(new() { Parameter = MeasurePointType.Humi, Values = new() });
            LoggData.Add(new() { Parameter = MeasurePointType.Temp, Values = new() });
        }
        public void Clear()
        {
            foreach (var l in LoggData)
                l.Values.Clear();
            Count = 0;
        }
        public void Add(DateTime time, float humi, float temp)
        {
            LoggData[0].Values.Add(new() { Date = time, Value = humi });
            LoggData[1].Values.Add(new() { Date = time, Value = temp });
            ++Count;
        }
    }
}
