/*
 * Drives an HL20 data logger's recording through its driver: reading status, setting the clock,
 * starting, stopping and downloading. Log settings and properties are wrapped in adapters so the
 * driver can read and write them. Start and stop read the log settings, change them and write them
 * back. Each step goes on only when the driver returns the status text "OK", and each successful
 * write is followed by ReadStatus to refresh time deviation, battery and logging flag.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia.HL20;
using static IxlaVia.HygroClip;

namespace AltaTix.Device;

public class HL20Logging : LoggingBase
{
    public HL20Logging()
    {
        Init();
    }

    public HL20Logging(IDevice driver)
    {
        Driver = driver;
        Init();
    }

    /// <summary>
    /// Shared by both constructors; only the second one assigns Driver.
    /// </summary>
    private void Init()
    {
        Properties = new IxlaViaPropertyAdapter<HL20Properties>(new HL20Properties());
        LogSettings = new IxlaViaPropertyAdapter<HL20LogSettings>(new HL20LogSettings());
    }

    public IReadWriteable LogSettings { get; set; }
    public IReadWriteable Properties { get; set; }

    public override bool CanDelete => false;

    public override async Task ReadStatus()
    {
        var status = new HL20StatusInfo();
        var adapter = new IxlaViaReadOnlyAdapter<HL20StatusInfo>(status);
        Status = await Driver.ReadAsync(adapter);

        if (Status == "OK")
        {
            // Positive when the device clock is ahead: device time 12:00:05 against local time
            // 12:00:00 gives +5 seconds.
            TimeDeviation = status.DeviceTime - DateTime.Now;
            Battery = status.BatteryStatusPercent;
            IsLogging = status.Logging;
        }
    }

    public override async Task SetTimeAsync()
    {
        var adapter = new IxlaViaWriteOnlyAdapter<HL20TimeInfo>(new HL20TimeInfo());
        Status = await Driver.WriteAsync(adapter);

        if (Status == "OK")
        {
            await ReadStatus();
        }
    }

    public override async Task DeleteAsync()
    {
        throw new NotSupportedException();
    }

    public override async Task StartAsync()
    {
        // Reading first keeps the device's other log settings, so only the start time and status
        // change when they are written back.
        Status = await Driver.ReadAsync(LogSettings);

        if (Status == "OK")
        {
            var loggSettings = (HL20LogSettings)LogSettings.ReadObject;

            loggSettings.StartTime = DateTime.Now;
                loggSettings.Status = DeviceLogSettings.eLogStatus.Started;
            
            Status = await Driver.WriteAsync(LogSettings);

            if (Status == "OK")
            {
                await ReadStatus();
            }
        }
    }

    public override async Task StopAsync()
    {
        Status = await Driver.ReadAsync(LogSettings);

        if (Status == "OK")
        {
            var loggSettings = (HL20LogSettings)LogSettings.ReadObject;

            // Only the two running states switch to their stopped counterparts; any other status
            // is written back unchanged.
            if (loggSettings.Status == DeviceLogSettings.eLogStatus.Started)
            {
                loggSettings.Status = DeviceLogSettings.eLogStatus.Stopped;
            }

            if (loggSettings.Status == DeviceLogSettings.eLogStatus.StartedAndOverflow)
            {
                loggSettings.Status = DeviceLogSettings.eLogStatus.StoppedAndOverflow;
            }


            Status = await Driver.WriteAsync(LogSettings);

            if (Status == "OK")
            {
                await ReadStatus();
            }
        }
    }

    public override async Task DownloadAsync()
    {

        Status = await Driver.ReadAsync(LogSettings);

        if (Status != "OK")
        {
            throw new ApplicationException(Status);
        }

        var logfile = new HL20LogFile();
        logfile.StatusInfo = (HL20LogSettings)LogSettings.ReadObject;

        // The timeout scales with the recorded size: a Size of 10000 gives ceil(50.0) = 50, and a
        // Size of 1 still gives 1.
        var timeout = (int)Math.Ceiling(logfile.StatusInfo.Size * 0.005);

        StartTimer(timeout);

        try
        {
            var adapter = new IxlaViaReadOnlyAdapter<HL20LogFile>(logfile);
            Status = await Driver.ReadAsync(adapter);

            if (Status == "OK")
            {
                // Previous data is cleared only after a successful read, so a failed download
                // keeps the old sets.
                LoggData.Clear();

                var tLogg = new LoggDataSet { Parameter = MeasurePointType.Temp};
                var hLogg = new LoggDataSet { Parameter = MeasurePointType.Humi };

                foreach (var entry in logfile.LoggData)
                {
                    hLogg.Values.Add(new DateValue() { Date = entry.Time, Value = entry.Humidity });
                    tLogg.Values.Add(new DateValue() { Date = entry.Time, Value = entry.Temperature });
                }

                // Humidity is added before temperature, and both sets carry the same timestamps.
                LoggData.Add(hLogg);
                LoggData.Add(tLogg);
            }
        }
        finally
        {
            // Runs in finally, so the timer is stopped even when the read throws.
            StopTimer();
        }
    }
}
