/*
 * Runs the AZ drivers from the platform factory over an RS232 link that a serial process started
 * with the listener's port connects to the Instrument object. Tests set the instrument's kind,
 * log, clock or settings, then check both what the driver reports and what the instrument
 * recorded. xUnit makes a new instance per test, so the constructor and Dispose bring the link up
 * and down each time.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using AzInstrument;

namespace AltaTix.Tests;

/// <summary>AZ instruments through the platform factory, on the serial stand-in with the AZ instrument stand-in.</summary>
[Collection("FTDI stand-in")]
public class AzTests : IDisposable
{
    private const string Link = "/dev/ttyUSB80";
    /// <summary>
    /// Shared by driver and test: the driver reaches it over the link, while the test sets and
    /// reads its fields directly.
    /// </summary>
    private readonly Instrument _Instrument = new();
    private readonly IxlaViaDevice.Listener _Listener;
    private readonly System.Diagnostics.Process _Serial;
    private readonly List<IDevice> _Opened = [];

    public AzTests()
    {
        _Listener = new IxlaViaDevice.Listener(_Instrument.Handle);
        // The listener is created first because its port is passed to the serial process.
        _Serial = PortStandIns.StartSerial(Link, _Listener.Port);
    }

    public void Dispose()
    {
        // Opened ports are closed before the serial process and listener stop, the reverse of
        // setup.
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        PortStandIns.StopSerial(_Serial, Link);
        _Listener.Dispose();
    }

    private IDevice Open(string kind, string name)
    {
        // Kind is set before the factory opens the driver so the instrument answers as that model.
        _Instrument.Kind = kind;
        var device = new PlatformDriverFactory().InitDeviceDriver(name, 1, "RS232", Link);
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public async Task Cf1AndHf1_IdentifyMeasurementsSettings()
    {
        var cf1 = Open("cf1", "CF1");
        Assert.Equal("OK", await cf1.ReadIdentifyAsync());
        Assert.Equal([(MeasurePointType.Temp, 22.5f), (MeasurePointType.Humi, 41f), (MeasurePointType.CO2, 650f)],
            cf1.MeasureData.MeasureValues.Select(v => (v.MeasurePointType, v.Value)));
        // Semicolon-separated settings: here the first field reads back as Fahrenheit true and the
        // second as a CO2 alarm limit of 1200.
        _Instrument.Settings = "1;1200";
        var settings = cf1.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await cf1.ReadAsync(settings));
        Assert.Equal((true, 1200), (((AzDevice.CF1.CF1Properties)settings).Fahrenheit, ((AzDevice.CF1.CF1Properties)settings).Co2AlarmLimit));
        cf1.PortDriver!.Close(0);

        var hf1 = Open("hf1", "HF1");
        Assert.Equal("OK", await hf1.ReadIdentifyAsync());
        Assert.Equal([(MeasurePointType.Temp, 22.5f), (MeasurePointType.Humi, 41f)], hf1.MeasureData.MeasureValues.Select(v => (v.MeasurePointType, v.Value)));
        _Instrument.Settings = "0;1";
        Assert.Equal("OK", await hf1.ReadAsync(hf1.GetProperty<IReadable>("Properties")));
        Assert.True(((AzDevice.HF1.HF1DeviceProperties)hf1.GetProperty<IReadable>("Properties")).AutoPowerOff);

        // InitAdjust fills Adjust; adjusting to 35 must land in the instrument's Humi.
        hf1.InitAdjust();
        await hf1.Adjust[0].AdjustAsync(35f);
        Assert.Equal("OK", hf1.Adjust[0].Status);
        Assert.Equal(35f, _Instrument.Humi);
    }

    [Fact]
    public async Task Cl11_SettingsTimeStopAndDownload()
    {
        var start = new DateTime(2026, 11, 2, 8, 0, 0);
        // Forty-five records, one per minute from 08:00, as (time, humidity, temperature, CO2):
        // record i has humidity 40 + i/10 and CO2 600 + i, so record 44 holds 44.4 and 644.
        _Instrument.Log.AddRange(Enumerable.Range(0, 45).Select(i => (start.AddMinutes(i), 40f + i / 10f, 77f, 600f + i)));
        // The instrument clock starts two hours ahead, so a deviation under five seconds shows
        // SetTimeAsync moved it.
        _Instrument.Time = DateTime.Now.AddHours(2);
        var device = Open("cl11", "CL11");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        var settings = (AzDevice.CL11.CL11LoggSettings)device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(settings));
        Assert.Equal(45, settings.RecordCount);
        settings.StartMode = AzDevice.CL11.CL11LoggSettings.eStartMode.Immediately;
        Assert.Equal("OK", await device.WriteAsync(settings));
        Assert.Equal(2, _Instrument.StartMode);

        var logging = device.GetProperty<IDataLogging>("Logging");
        // The logging object needs its driver before any call.
        logging.Driver = device;
        await logging.SetTimeAsync();
        Assert.True(logging.TimeDeviation.Duration() < TimeSpan.FromSeconds(5));
        await logging.StopAsync();
        Assert.False(_Instrument.Logging);
        var progress = new List<int>();
        logging.ProgressEvent += (_, e) => progress.Add(e.Progress);
        await logging.DownloadAsync();
        Assert.Equal("OK", logging.Status);
        var humi = logging.LoggData.Single(d => d.Parameter == MeasurePointType.Humi).Values;
        Assert.Equal(45, humi.Count);
        Assert.Equal((start.AddMinutes(44), 44.4f), (humi[44].Date, humi[44].Value));
        // The stored 77 reads back as 25, which is (77 − 32) × 5/9.
        Assert.Equal(25f, logging.LoggData.Single(d => d.Parameter == MeasurePointType.Temp).Values[0].Value, 0.01f);
        Assert.Equal(644f, logging.LoggData.Single(d => d.Parameter == MeasurePointType.CO2).Values[44].Value);
        Assert.Equal(3, progress[^1]);
    }

    [Fact]
    public async Task Cp11_DownloadInCelsiusAndAnEmptyLog()
    {
        var device = Open("cp11", "CP11");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        var logging = device.GetProperty<IDataLogging>("Logging");
        logging.Driver = device;

        // An empty log makes the download throw ApplicationException with message LoggfileEmpty.
        Assert.Equal("LoggfileEmpty", (await Assert.ThrowsAsync<ApplicationException>(logging.DownloadAsync)).Message);

        _Instrument.Log.Add((new DateTime(2026, 11, 2), 55f, 21.5f, 700f));
        await logging.DownloadAsync();
        Assert.Equal(21.5f, logging.LoggData.Single(d => d.Parameter == MeasurePointType.Temp).Values.Single().Value);
    }
}
