using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using IxlaViaDevice;

namespace AltaTix.Tests;

/// <summary>
/// The ASCII instrument families through the platform factory, against the ASCII device stand-in
/// (on USB through the FTDI stand-in, or on TCP).
/// </summary>
[Collection("FTDI stand-in")]
public class AsciiFamilyTests : IDisposable
{
    /// <summary>
    /// Listeners and serial-bridge stoppers, disposed in the order added when the test ends.
    /// </summary>
    private readonly List<IDisposable> _Owned = [];
    /// <summary>
    /// Every driver handed out by Fresh, including the first one from Open, so Dispose can close
    /// its port.
    /// </summary>
    private readonly List<IDevice> _Opened = [];
    /// <summary>
    /// Set by Open and read by Fresh; until Open runs it is empty, so Fresh must only be called
    /// after Open.
    /// </summary>
    private string _Address = "";

    /// <summary>
    /// Ports are closed before the listeners and serial bridges they talk to are disposed, and the
    /// USB target is reset last so the next test starts without one.
    /// </summary>
    public void Dispose()
    {
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        _Owned.ForEach(o => o.Dispose());
        // Clearing the list means a second Dispose does not dispose the same listeners or run the
        // same stop actions again.
        _Owned.Clear();
        PortStandIns.SetUsbTarget(null);
    }

    /// <summary>Starts the stand-in and opens the driver on USB (FTDI stand-in), RS232 (serial stand-in) or TCP.</summary>
    private IDevice Open(AsciiDevice standIn, string driver, string port = "USB", int version = 1)
    {
        var listener = new Listener(standIn.HandleBytes);
        _Owned.Add(listener);
        // The USB target is set on every Open, whatever port is asked for, so USB drivers always
        // reach the last listener Open started.
        PortStandIns.SetUsbTarget(listener.Port);
        // The same link name is the device address for RS232, so the driver opens exactly what
        // StartSerial created.
        const string serialLink = "/dev/ttyUSB78";
        if (port == "RS232")
        {
            // The value StartSerial returns is kept and handed back to StopSerial together with
            // the link name.
            var socat = PortStandIns.StartSerial(serialLink, listener.Port);
            // Wrapping the stop action in Stop lets it sit in _Owned, so the bridge stops in
            // Dispose after the drivers have closed their ports.
            _Owned.Add(new Stop(() => PortStandIns.StopSerial(socat, serialLink)));
        }
        _Address = port switch
        {
            "USB" => PortStandIns.UsbAddress,
            "RS232" => serialLink,
            _ => $"127.0.0.1:{listener.Port}",
        };
        // Going through Fresh means the first driver is recorded in _Opened like every later one.
        return Fresh(driver, port, version);
    }

    /// <summary>Another driver on the stand-in that Open started last, which has read nothing yet.</summary>
    private IDevice Fresh(string driver, string port = "USB", int version = 1)
    {
        // The version goes straight to the factory; the PF5-PT100 and BL-1D tests ask for 2 and
        // get their version-2 settings types.
        var device = new PlatformDriverFactory().InitDeviceDriver(driver, version, port, _Address);
        _Opened.Add(device);
        return device;
    }

    /// <summary>
    /// Adapts a plain action to IDisposable so it can join _Owned.
    /// </summary>
    private sealed class Stop(Action stop) : IDisposable
    {
        public void Dispose() => stop();
    }

    /// <summary>
    /// Gives the bytes of a saved firmware container by writing it to a temporary file and reading
    /// the file back; the data is Intel HEX text with one 16-byte record at address 0x0400 and the
    /// end-of-file record.
    /// </summary>
    private static byte[] Rof(string startChar)
    {
        var file = Path.GetTempFileName();
        IxlaVia.FirmwareContainer.SaveToFile(file, new IxlaVia.FirmwareContainer
        {
            StartChar = startChar,
            FirmwareData = ":100400000102030405060708090A0B0C0D0E0F1000\r\n:00000001FF\r\n"
        });
        var bytes = File.ReadAllBytes(file);
        // The temporary file is deleted once read so repeated runs leave nothing behind.
        File.Delete(file);
        return bytes;
    }

    [Fact]
    public async Task Hf5_IdentifySettingsFactoryProbeAdjustFirmwareProtection()
    {
        // The factory key asserted below is IdChar followed by Type, here "H53"; the one HCC probe
        // added here is the one whose humidity the adjust later changes.
        var standIn = new AsciiDevice { IdChar = 'H', Type = 53, Serial = 5300001, Name = "HF53" };
        standIn.HccProbes.Add(new AsciiDevice { Serial = 61000001, Name = "HC2-S" });
        var device = Open(standIn, "HF53");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(5300001, device.Identify.Serial);
        Assert.Equal(typeof(HF53), new DriverFactory().GetIxlaViaDriver("H53", device.Identify.FirmwareVersion));
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.Value == 45.0f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((IxlaVia.HF5.DeviceProperties)properties.ReadObject).Description = "HALL 3";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("TST", standIn.Received[^1][..3]);
        var again = Fresh("HF53");
        var reread = again.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await again.ReadAsync(reread));
        Assert.Equal("HALL 3", ((IxlaVia.HF5.DeviceProperties)reread.ReadObject).Description);
        Assert.Equal("OK", await device.ReadAsync(device.GetProperty<IReadable>("FactoryData")));

        device.InitAdjust();
        var humi = device.Adjust[0];
        await humi.AcquireAsync(50, 45);
        Assert.Equal(1, humi.AcquiredCount);
        await humi.AdjustAsync();
        Assert.Equal("OK", humi.Status);
        Assert.Equal(50f, standIn.HccProbes[0].Probes[0].Humi);
        var temp = device.Adjust[1];
        // The temperature channel reads its adjust info before acquiring, covering that order as
        // well as the direct acquire used for humidity above.
        await temp.ReadAdjustInfoAsync();
        await temp.AcquireAsync(25f, 21.5f);
        Assert.Equal("OK", temp.Status);
        Assert.Equal(1, temp.AcquiredCount);

        var progress = 0;
        // Only the last reported progress is kept, so the assertion below checks the final value
        // of the update, 5.
        device.ProgressEvent += (_, e) => progress = e.Progress;
        Assert.Equal("OK", await device.UpdateFirmware(Rof("S")));
        Assert.Equal(5, progress);

        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "secret"));
        // Once protection is on, a write with the wrong password is refused and one with the right
        // password goes through.
        Assert.Equal("PasswordError", await device.WriteAsync((IWriteable)properties, "wrong"));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties, "secret"));

        // a driver that has not read the settings reads them before it answers or changes the protection
        var fresh = Fresh("HF53");
        Assert.True(await fresh.GetDeviceProtectionAsync());
        Assert.Equal("OK", await fresh.SetDeviceProtectionAsync(false, "secret"));
        // After the fresh driver has lifted the protection, the description written with the
        // password is still "HALL 3" in the device.
        Assert.Equal("OK", await again.ReadAsync(reread));
        Assert.Equal("HALL 3", ((IxlaVia.HF5.DeviceProperties)reread.ReadObject).Description);
    }

    [Fact]
    public async Task Pf5_SettingsRelaysSwitchLockAdjustFirmware()
    {
        // The factory key is "C30"; Pressure is the value the measurement must report and the one
        // the adjust later moves.
        var standIn = new AsciiDevice { IdChar = 'C', Type = 30, Serial = 3000001, Name = "PF5", Version = "V1.0-0", Pressure = 12.5f };
        var device = Open(standIn, "PF5");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(PF5), new DriverFactory().GetIxlaViaDriver("C30", device.Identify.FirmwareVersion));
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Pressure && v.Value == 12.5f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((IxlaVia.PF5.DeviceProperties)properties.ReadObject).Description = "DUCT 2";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.SwitchRelaisAsync(1, true));
        Assert.Equal("1", standIn.Relays);

        // The driver refuses "abc" with PasswordInvalid while it accepts "1234"; the test does not
        // show which rule "abc" fails.
        Assert.Equal("PasswordInvalid", await device.SetSwitchLockAsync(true, "abc"));
        Assert.Equal("OK", await device.SetSwitchLockAsync(true, "1234"));
        Assert.True(await device.GetSwitchLockAsync());
        // Unlocking with a wrong password gives PasswordError and leaves the lock on, as the fresh
        // driver confirms next.
        Assert.Equal("PasswordError", await device.SetSwitchLockAsync(false, "4321"));
        var fresh = Fresh("PF5");
        Assert.True(await fresh.GetSwitchLockAsync());
        Assert.Equal("OK", await fresh.SetSwitchLockAsync(false, "1234"));
        // Another fresh driver locks again with a new password; the settings read that follows
        // shows the switch lock does not block reading settings.
        Assert.Equal("OK", await Fresh("PF5").SetSwitchLockAsync(true, "5678"));
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal("DUCT 2", ((IxlaVia.PF5.DeviceProperties)properties.ReadObject).Description);

        device.InitAdjust();
        var pressure = device.Adjust[0];
        await pressure.AcquireAsync(15f, 12.5f);
        Assert.Equal(1, pressure.AcquiredCount);
        await pressure.AdjustAsync();
        Assert.Equal("OK", pressure.Status);
        Assert.Equal(15f, standIn.Pressure);

        var progress = 0;
        device.ProgressEvent += (_, e) => progress = e.Progress;
        Assert.Equal("OK", await device.UpdateFirmware(Rof("S")));
        // Unlike the HF5 test, only some progress is required here, not a particular final value.
        Assert.True(progress > 0);
    }

    [Fact]
    public async Task Pf5Pt100V2_SettingsAndTemperatureAdjust()
    {
        var standIn = new AsciiDevice { IdChar = 'C', Type = 33, Serial = 3300001, Name = "PF5-PT100", Pressure = 1.0f };
        // Version 2 makes the factory hand out the driver whose settings object is
        // DevicePropertiesPt100V2.
        var device = Open(standIn, "PF5-PT100", version: 2);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        var settings = (IxlaVia.PF5.DevicePropertiesPt100V2)properties.ReadObject;
        settings.ExponentialEnable = true;
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.True(((IxlaVia.PF5.DevicePropertiesPt100V2)properties.ReadObject).ExponentialEnable);

        device.InitAdjust();
        var temp = device.Adjust[1];
        await temp.AdjustAsync(25.5f);
        Assert.Equal("OK", temp.Status);
        Assert.Equal(25.5f, standIn.Probes[0].Temp);
    }

    [Fact]
    public async Task Crp5_SettingsRelaysSwitchLockMaintenanceAdjust()
    {
        var standIn = new Crp5Device { IdChar = 'C', Type = 10, Serial = 1000001, Name = "CRP5", Pressure = 3.5f };
        var device = Open(standIn, "CRP5", "TCP");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(CRP5), new DriverFactory().GetIxlaViaDriver("C10", device.Identify.FirmwareVersion));
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Pressure && v.Value == 3.5f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((IxlaVia.CRP5.DeviceProperties)properties.ReadObject).Description = "ROOM A";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        var settings = (IxlaVia.CRP5.DeviceProperties)properties.ReadObject;
        (settings.DescriptionPressure, settings.Description) = ("DP 1", "Südflügel äöü");
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.ReadAsync(properties));
        settings = (IxlaVia.CRP5.DeviceProperties)properties.ReadObject;
        Assert.Equal(("Südflügel", "DP 1"), (settings.Description, settings.DescriptionPressure));
        Assert.Equal("OK", await device.SwitchRelaisAsync(2, true));
        Assert.Equal("2;1", standIn.Relays);

        Assert.Equal("OK", await device.SetSwitchLockAsync(true, "7777"));
        Assert.True(await device.GetSwitchLockAsync());
        Assert.Equal("PasswordError", await device.SetSwitchLockAsync(false, "0000"));
        // A fresh driver on the same TCP address must see the lock the first driver set.
        Assert.True(await Fresh("CRP5", "TCP").GetSwitchLockAsync());

        Assert.Equal("OK", await device.SetMaintenanceModeAsync(true));
        // A measurement read sits between setting and reading the maintenance mode, and the mode
        // must still be reported on afterwards.
        await device.ReadMeasureDataAsync();
        Assert.True(await device.GetMaintenanceModeAsync());

        device.InitAdjust();
        await device.Adjust[0].AdjustAsync(4.0f);
        Assert.Equal("OK", device.Adjust[0].Status);
        Assert.Equal(4.0f, standIn.Pressure);
    }

    [Fact]
    public async Task LowDp_SettingsAndDewFrostTemperatureAdjust()
    {
        var standIn = new LowDpDevice { IdChar = 'f', Type = 1, Serial = 1100001, Name = "HC2-LDP" };
        standIn.Probes[0].Calc = -40.5f;
        var device = Open(standIn, "HC2-LDP");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(LowDp), new DriverFactory().GetIxlaViaDriver("f1", device.Identify.FirmwareVersion));
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.DewPoint && v.Value == -40.5f);
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));

        device.InitAdjust();
        var (dewPoint, frostPoint, temp) = (device.Adjust[0], device.Adjust[1], device.Adjust[2]);
        await dewPoint.ReadAdjustInfoAsync();
        // The temperature is set before acquiring; the stored reference is then checked against 5
        // only within a tolerance of 1.
        dewPoint.SetTemperature(21.5f);
        await dewPoint.AcquireAsync(5f, 4.5f);
        Assert.Equal("OK", dewPoint.Status);
        Assert.Equal(1, dewPoint.AcquiredCount);
        Assert.Equal(5f, dewPoint.Acquired[0].Reference, 1f);
        await dewPoint.AdjustAsync();
        Assert.Equal("OK", dewPoint.Status);
        // After the adjust the acquired list is expected to be empty.
        Assert.Equal(0, dewPoint.AcquiredCount);

        await frostPoint.ReadAdjustInfoAsync();
        frostPoint.SetTemperature(21.5f);
        await frostPoint.AcquireAsync(-5f, -5.5f);
        Assert.Equal(-5f, frostPoint.Acquired[0].Reference, 1f);
        // Deleting index 3 when only one point is acquired leaves the count at 1; deleting index 0
        // then removes that point.
        await frostPoint.DeleteAcquiredAsync(3);
        Assert.Equal(1, frostPoint.AcquiredCount);
        await frostPoint.DeleteAcquiredAsync(0);
        Assert.Equal(0, frostPoint.AcquiredCount);

        await temp.AdjustAsync(22.0f);
        Assert.Equal("OK", temp.Status);
        Assert.Equal(22.0f, standIn.Probes[0].Temp);
    }

    [Fact]
    public async Task Hl20_SettingsAndLoggingStatusTimeStartStopDownload()
    {
        var standIn = new Hl20Device { IdChar = 'F', Type = 120, Serial = 1200001, Name = "HL20", Time = DateTime.Now.AddHours(-1) };
        standIn.Log.AddRange([(40.5f, 22.1f), (41.0f, 22.3f), (41.5f, 22.4f)]);
        var device = Open(standIn, "HL20");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(HL20), new DriverFactory().GetIxlaViaDriver("F120", device.Identify.FirmwareVersion));

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HL20MultiProperties)properties).Description = "STORE 1";
        ((HL20MultiProperties)properties).Alarm1Hi = 70;
        ((HL20MultiProperties)properties).FixValue1 = 12.5f;
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        var reread = new HL20MultiProperties();
        Assert.Equal("OK", await device.ReadAsync(reread));
        Assert.Equal(("STORE 1", 70f, 12.5f), (reread.Description, reread.Alarm1Hi, reread.FixValue1));

        var logging = device.GetProperty<IDataLogging>("Logging");
        logging.Driver = device;
        await logging.ReadStatus();
        Assert.Equal("OK", logging.Status);
        Assert.True(logging.TimeDeviation < TimeSpan.FromMinutes(-59));
        await logging.SetTimeAsync();
        // After SetTimeAsync the deviation must be within 2 seconds either way.
        Assert.True(logging.TimeDeviation.Duration() < TimeSpan.FromSeconds(2));
        await logging.StartAsync();
        Assert.Equal(1, standIn.LogStatus);
        var start = standIn.Start5;
        await logging.StopAsync();
        // Stopping sets the log status back to 0 and must leave Start5 at the value the start
        // produced.
        Assert.Equal((0, start), (standIn.LogStatus, standIn.Start5));
        await logging.DownloadAsync();
        Assert.Equal("OK", logging.Status);
        Assert.Equal([40.5f, 41.0f, 41.5f], logging.LoggData.Single(d => d.Parameter == Interfaces.Enums.MeasurePointType.Humi).Values.Select(v => v.Value));
        // Download must give the three logged humidity values in order; the second temperature,
        // 22.3, is compared within 0.01.
        Assert.Equal(22.3f, logging.LoggData.Single(d => d.Parameter == Interfaces.Enums.MeasurePointType.Temp).Values[1].Value, 0.01f);
        Assert.False(logging.CanDelete);
    }

    [Fact]
    public async Task Hp32_SettingsAndLogFilesBatchesListedDownloadedDeleted()
    {
        var standIn = new Hp32Device { IdChar = 'J', Type = 56, Serial = 5600001, Name = "HP32" };
        var start = new DateTime(2026, 5, 4, 10, 0, 0);
        // Log file 1 holds two records and batch 0 one; renaming them below makes the driver list
        // them as ("TRIP", 1, 2) and ("CHECK", 8, 1), so batch 0 appears under index 8.
        standIn.LogFiles[1].AddRange([(start, 40f, 20f), (start.AddMinutes(1), 41f, 20.5f)]);
        standIn.Batches[0].Add((start, 55f, 19f));
        var device = Open(standIn, "HP32");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(HP32), new DriverFactory().GetIxlaViaDriver("J56", device.Identify.FirmwareVersion));

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HP32MultiProperties)properties).LogName2 = "TRIP";
        ((HP32MultiProperties)properties).CaptureName1 = "CHECK";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));

        var logging = (HP32Logging)device.GetProperty<IDataLogging>("Logging");
        logging.Driver = device;
        await logging.ReadStatus();
        Assert.Equal("OK", logging.Status);
        Assert.Equal(92, logging.Battery);
        Assert.Equal([("TRIP", 1, 2), ("CHECK", 8, 1)], logging.LoggFiles.Select(f => (f.Name, f.Index, f.Size)));

        logging.SelectedLoggFile = 1;
        await logging.DownloadAsync();
        // Downloading file 1 gives its two humidity values in LoggData[0] and its times in
        // LoggData[1], the second one start plus one minute.
        Assert.Equal([40f, 41f], logging.LoggData[0].Values.Select(v => v.Value));
        Assert.Equal(start.AddMinutes(1), logging.LoggData[1].Values[1].Date);
        logging.SelectedLoggFile = 8;
        await logging.DownloadAsync();
        Assert.Equal(55f, logging.LoggData[0].Values.Single().Value);

        // With file 8 still selected, the delete empties batch 0; selecting 1 and deleting then
        // empties log file 1.
        await logging.DeleteAsync();
        Assert.Empty(standIn.Batches[0]);
        logging.SelectedLoggFile = 1;
        await logging.DeleteAsync();
        Assert.Empty(standIn.LogFiles[1]);
    }

    [Fact]
    public async Task DralaRix_IdentifyMeasurementsSetpoint()
    {
        var standIn = new DralaRixDevice { IdChar = 'F', Type = 110, Serial = 1100077, Name = "DralaRix" };
        // The cast gives access to WriteSetpoint, which the common device interface does not
        // expose; the driver runs over the socat link on RS232.
        var device = (DralaRix)Open(standIn, "DralaRix", "RS232");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(1100077, device.Identify.Serial);
        Assert.Equal(0x0104, device.Identify.FirmwareVersion);
        // The setpoint, 21.5, is already in the driver's properties after identify, without a
        // separate settings read.
        Assert.Equal(21.5f, ((IxlaVia.DralaRix.DralaRixInfo)device.Properties.ReadObject).TempSetpoint);
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Temp);

        Assert.Equal("OK", device.WriteSetpoint(37.5f));
        Assert.Equal(("C", "037.5"), (standIn.TempUnit, standIn.Setpoint));
    }

    [Fact]
    public async Task Hc2Aw_AdjustAndHc2AB_SettingsAttributes()
    {
        var standIn = new AsciiDevice { IdChar = 'F', Type = 7, Name = "HC2-AW" };
        // A humidity of 0.75 is read as water activity; the reference 0.753 is then checked within
        // 0.00001.
        standIn.Probes[0].Humi = 0.75f;
        var aw = Open(standIn, "HC2A-AW");
        aw.InitAdjust();
        var awAdjust = Assert.IsType<Hc2AwAdjust>(aw.Adjust[0]);
        await awAdjust.ReadAdjustInfoAsync();
        await awAdjust.AcquireAsync(0.753f, 0.75f);
        Assert.Equal(("OK", 1), (awAdjust.Status, awAdjust.AcquiredCount));
        Assert.Equal(0.753f, awAdjust.Acquired[0].Reference, 0.00001f);
        await awAdjust.AdjustAsync();
        Assert.Equal("OK", awAdjust.Status);
        // After the adjust, a measurement must report the reference 0.753.
        Assert.Contains((await aw.ReadMeasureDataAsync()).MeasureValues, v => Math.Abs(v.Value - 0.753f) < 0.00001f);
        await awAdjust.ResetAdjustAsync();
        Assert.Equal("OK", awAdjust.Status);
        aw.PortDriver!.Close(0);

        using var sim = new SimulatorFixture();
        PortStandIns.SetUsbTarget(sim.Sim.Port);
        var factory = new PlatformDriverFactory();
        var b = factory.InitDeviceDriver("HC2A-B", 1, "USB", PortStandIns.UsbAddress);
        _Opened.Add(b);
        var properties = b.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await b.ReadAsync(properties));
        var settings = (IxlaVia.HygroClip.DeviceProperties)properties.ReadObject;
        settings.Out1Select = IxlaVia.HygroClip.DeviceProperties.eDataSelect.Temp;
        settings.UnitTemp = IxlaVia.HygroClip.DeviceProperties.eTempUnit.Farenheit;
        var range = Assert.IsType<System.ComponentModel.DataAnnotations.RangeAttribute>(
            Assert.Single(((DeviceBase)b).GetAdditionalPropertyAttributes("Out1Hi", settings)));
        // With output 1 showing temperature in Fahrenheit, Out1Hi must carry a range of -40 to
        // 176, which is -40 to 80 °C converted; Out2Hi gets no extra attribute.
        Assert.Equal((-40, 176), ((int)range.Minimum, (int)range.Maximum));
        Assert.Empty(((DeviceBase)b).GetAdditionalPropertyAttributes("Out2Hi", settings));
        Assert.False(b.IsEnumValueSupported(typeof(IxlaVia.HygroClip.DeviceProperties.eCalculation), "CALC_ENTHALPY_H"));
        // This driver reports device protection as NotSupported, and writing the settings still
        // succeeds.
        Assert.Equal("NotSupported", await b.SetDeviceProtectionAsync(true, "pw"));
        Assert.Equal("OK", await b.WriteAsync((IWriteable)properties));
    }

    [Fact]
    public async Task Bl1d_IdentifySettingsAdjust()
    {
        var standIn = new Bl1dDevice { IdChar = 'A', Type = 2, Serial = 2000001, Name = "BL-1D", Version = "V1.2-0" };
        var device = Open(standIn, "BL-1D", version: 2);

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(typeof(BL1D_V2), new DriverFactory().GetIxlaViaDriver("A2", device.Identify.FirmwareVersion));
        // The version text "V1.2-0" must come out as firmware version 0x0102, and identify alone
        // must already fill the measurement data checked next.
        Assert.Equal((2000001, 0x0102), (device.Identify.Serial, device.Identify.FirmwareVersion));
        Assert.Equal([(Interfaces.Enums.MeasurePointType.Temp, 71.6f), (Interfaces.Enums.MeasurePointType.Humi, 45f), (Interfaces.Enums.MeasurePointType.Pressure, 1013.2f)],
            device.MeasureData.MeasureValues.Select(v => (v.MeasurePointType, v.Value)));

        var properties = (Bl1MultiPropertiesV2)device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal((80f, 1100f), (properties.Alarm1Hi, properties.Alarm4Hi));
        (properties.Alarm1Hi, properties.Alarm4Low, properties.AutoStartEnable, properties.AutoStartTime) = (75f, 950f, true, new DateTime(2027, 1, 2, 3, 4, 5));
        Assert.Equal("OK", await device.WriteAsync(properties));
        var reread = new Bl1MultiPropertiesV2();
        Assert.Equal("OK", await device.ReadAsync(reread));
        // A new settings object read back must hold all four values written, the auto-start time
        // included.
        Assert.Equal((75f, 950f, true, new DateTime(2027, 1, 2, 3, 4, 5)), (reread.Alarm1Hi, reread.Alarm4Low, reread.AutoStartEnable, reread.AutoStartTime));

        device.InitAdjust();
        await device.Adjust[0].AdjustAsync(40f); // 01 90: the low byte arrives as it is
        Assert.Equal("OK", device.Adjust[0].Status);
        Assert.Equal(40f, standIn.Humi);
    }

    [Fact]
    public async Task Bl1dLogging_StatusTimeStartStopClearAndARetriedDownload()
    {
        var standIn = new Bl1dDevice { IdChar = 'A', Type = 2, Serial = 2000002, Name = "BL-1D", Version = "V1.0-0", Time = DateTime.Now.AddHours(-3) };
        var start = new DateTime(2026, 12, 1, 10, 0, 0);
        // Thirty records one minute apart: humidity 40 + i/10, so record 29 has 42.9; temperature
        // 68, expected back as 20 (68 °F is 20 °C); pressure 1000 + i.
        standIn.Log.AddRange(Enumerable.Range(0, 30).Select(i => (start.AddMinutes(i), 40f + i / 10f, 68f, 1000f + i)));
        var device = Open(standIn, "BL-1D");
        var logging = device.GetProperty<IDataLogging>("Logging");
        logging.Driver = device;

        await logging.ReadStatus();
        Assert.Equal(("OK", 92), (logging.Status, logging.Battery));
        Assert.True(logging.TimeDeviation < TimeSpan.FromHours(-2));
        await logging.SetTimeAsync();
        Assert.True(logging.TimeDeviation.Duration() < TimeSpan.FromSeconds(5));
        await logging.StartAsync();
        Assert.True(standIn.LoggingEnabled);
        await logging.StopAsync();
        Assert.False(standIn.LoggingEnabled);

        standIn.CutNextDownload = 5;
        await logging.DownloadAsync();
        Assert.Equal("OK", logging.Status);
        var humi = logging.LoggData.Single(d => d.Parameter == Interfaces.Enums.MeasurePointType.HumiCorr).Values;
        Assert.Equal(30, humi.Count);
        Assert.Equal((start.AddMinutes(29), 42.9f), (humi[29].Date, humi[29].Value));
        Assert.Equal(20f, logging.LoggData.Single(d => d.Parameter == Interfaces.Enums.MeasurePointType.TempCorr).Values[0].Value);

        await logging.DeleteAsync();
        Assert.Empty(standIn.Log);
    }
}
