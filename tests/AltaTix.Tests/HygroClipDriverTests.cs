/*
 * Exercises the HygroClip drivers built by DriverFactory over TCP against one simulator shared by
 * all tests of the class through SimulatorFixture. Each driver made by Open is recorded and its
 * port closed in Dispose after the test. Because the simulator keeps its state between tests,
 * checks compare against its current values where earlier tests may have changed them, and
 * protection is switched off again inside its own test.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using static IxlaVia.HygroClip;

namespace AltaTix.Tests;

/// <summary>
/// The HygroClip jobs of the driver library, through the factory, against the 001 simulator.
/// </summary>
public class HygroClipDriverTests : IClassFixture<SimulatorFixture>, IDisposable
{
    private readonly SimulatorFixture _Sim;
    private readonly List<IDevice> _Opened = [];

    public HygroClipDriverTests(SimulatorFixture sim) => _Sim = sim;

    /// <summary>
    /// Also the port key: PortName is "TCP/" plus this address, which the ResourceLocker test
    /// relies on.
    /// </summary>
    private string Address => $"127.0.0.1:{_Sim.Sim.Port}";

    /// <summary>The simulator serves one connection at a time: close each test's ports at once.</summary>
    public void Dispose() => _Opened.ForEach(d => d.PortDriver!.Close(0));

    /// <summary>
    /// Defaults to the simulator driver; listing each device in _Opened lets Dispose close it.
    /// </summary>
    private IDevice Open(string name = "HC2ASim")
    {
        var device = new DriverFactory().InitDeviceDriver(name, 1, "TCP", Address);
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public void Factory_FindsDriversByNameFirmwareIdAndIxlaViaId()
    {
        var factory = new DriverFactory();

        Assert.IsType<HC2ASim>(Open());
        Assert.Equal("TCP/" + Address, Open().PortDriver!.PortName);
        // Firmware id and number look up the driver type, not an instance.
        Assert.Equal(typeof(HC2ASim), factory.GetIxlaViaDriver("F19", 258));
        // HC2A is found by firmware id and version rather than by name.
        Assert.IsType<HC2A>(factory.InitDeviceDriver(HC2A.FirmwareId, HC2A.Version, "TCP", Address));
        Assert.Contains("HC2A", factory.GetDevices("USB"));
        // An unknown name throws ApplicationException.
        Assert.Throws<ApplicationException>(() => factory.InitDeviceDriver("NoSuchDevice", 1, "TCP", Address));
    }

    [Fact]
    public async Task Identify_AndMeasurements()
    {
        var device = Open();

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(_Sim.Sim.Serial, device.Identify.Serial);
        Assert.Equal("HC2ASim", device.Identify.Name);
        var values = (await device.ReadMeasureDataAsync()).MeasureValues;
        Assert.Contains(values, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Humi && v.Value == _Sim.Sim.Humi);
        Assert.Contains(values, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Temp && v.Value == _Sim.Sim.Temp);
    }

    [Fact]
    public async Task Settings_ReadChangeWriteReadBack_AndFactoryData()
    {
        var device = Open();
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        // the factory block read as the second part hides what the probe lacks
        Assert.Contains("Relais,", ((PropertyBase)properties).HiddenCategories);
        ((DeviceProperties)properties.ReadObject).Description = "ROOM 7";

        // Only the Description was changed before the read properties are written back.
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));

        // Only this second driver's properties object is used; the read goes through the first
        // device, so the Description must come from the simulator.
        var again = Open().GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(again));
        Assert.Equal("ROOM 7", ((DeviceProperties)again.ReadObject).Description);

        // The simulator device is closed before the HC2A driver connects to the same simulator.
        device.PortDriver!.Close(0);
        var hc2a = new DriverFactory().InitDeviceDriver(HC2A.FirmwareId, HC2A.Version, "TCP", Address);
        _Opened.Add(hc2a);
        var factory = hc2a.GetProperty<IReadable>("FactoryData");
        Assert.Equal("OK", await hc2a.ReadAsync(factory));
        var mfg = (DeviceMFG)factory.ReadObject;
        (mfg.WriteMode, mfg.SerialNumber) = (DeviceMFG.eWriteMode.WRITE_SERIALNUMBER, "654321");
        Assert.Equal("OK", await hc2a.WriteAsync((IWriteable)factory));
        // A new adapter around an empty DeviceMFG makes the serial come from the device; it
        // returns zero-padded to ten characters.
        var factoryAgain = new IxlaViaFactoryAdapter<DeviceMFG>(new DeviceMFG());
        Assert.Equal("OK", await hc2a.ReadAsync(factoryAgain));
        Assert.Equal("0000654321", ((DeviceMFG)factoryAgain.ReadObject).SerialNumber);
    }

    [Fact]
    public async Task HumidityAndTemperatureAdjust_InfoAcquireAdjustDeleteReset()
    {
        var device = Open();
        // InitAdjust fills Adjust with humidity at index 0 and temperature at index 1.
        device.InitAdjust();
        var humi = device.Adjust[0];
        var temp = device.Adjust[1];
        // The current simulator humidity is the base, since earlier tests may have changed it.
        var before = _Sim.Sim.Humi;

        await humi.ReadAdjustInfoAsync();
        Assert.Equal("OK", humi.Status);
        // One point with before + 5 and before; after AdjustAsync the simulator reads before + 5,
        // e.g. 45 from a base of 40.
        await humi.AcquireAsync(before + 5, before);
        Assert.Equal("OK", humi.Status);
        Assert.Equal(1, humi.AcquiredCount);
        await humi.AdjustAsync();
        Assert.Equal("OK", humi.Status);
        Assert.Equal(before + 5, _Sim.Sim.Humi);

        await humi.AcquireAsync(50, 0);
        // One delete returns the count to zero, so the adjust above left no acquired point behind.
        await humi.DeleteAcquiredAsync(0);
        Assert.Equal("OK", humi.Status);
        Assert.Equal(0, humi.AcquiredCount);
        await humi.ResetAdjustAsync();
        Assert.Equal("OK", humi.Status);

        // the simulator holds no temperature-acquire block (1833): only the info read is tried here
        await temp.ReadAdjustInfoAsync();
        Assert.Equal("OK", temp.Status);
    }

    [Fact]
    public async Task WriteProtection_RefusesTheWrongPassword()
    {
        var device = Open();
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));

        // Protection is switched off again below because every test in the class shares the
        // simulator.
        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "pw12"));
        Assert.True(await device.GetDeviceProtectionAsync());
        // A wrong password gives status PasswordError; the right one writes.
        Assert.Equal("PasswordError", await device.WriteAsync((IWriteable)properties, "wrong"));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties, "pw12"));
        Assert.Equal("OK", await device.SetDeviceProtectionAsync(false, "pw12"));
        Assert.False(await device.GetDeviceProtectionAsync());
    }

    [Fact]
    public async Task Rs485Address_IsReadFromRepliesAndSet()
    {
        var device = Open();
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // The bus address is taken from replies, so it is checked only after an identify.
        Assert.Equal(int.Parse(_Sim.Sim.BusAddressString), device.GetRs485Address());

        Assert.Equal("OK", await device.SetRs485AddressAsync(33));
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(33, device.GetRs485Address());
        // 64 is refused with InvalidAddress.
        Assert.Equal("InvalidAddress", await device.SetRs485AddressAsync(64));
    }

    [Fact]
    public async Task TestCommand_IsSentAsTstAndItsResultKept()
    {
        var device = Open();
        var test = device.GetProperty<IReadable>("DeviceTest");
        ((DeviceTest)test.ReadObject).TestNumber = (int)DeviceTest.eTest.ReadADC;

        // Reading this property runs the chosen test; its first result line, trimmed of spaces,
        // braces and carriage returns, must be OK.
        Assert.Equal("OK", await device.ReadAsync(test));
        Assert.Equal("OK", ((DeviceTest)test.ReadObject).Result[0].Trim(' ', '}', '\r'));
    }

    [Fact]
    public async Task UpdateFirmware_SendsTheFlaSequenceWithProgress()
    {
        var file = Path.GetTempFileName();
        // The container goes through a temporary file and back to bytes, so the update receives
        // the saved file format.
        IxlaVia.FirmwareContainer.SaveToFile(file, new IxlaVia.FirmwareContainer
        {
            StartChar = "S",
            FirmwareData = ":100800000102030405060708090A0B0C0D0E0F1000\r\n:00000001FF\r\n"
        });
        var device = Open();
        var progress = new List<int>();
        device.ProgressEvent += (_, e) => progress.Add(e.Progress);

        Assert.Equal("OK", await device.UpdateFirmware(File.ReadAllBytes(file)));
        // Six progress events, 0 through 5, in order.
        Assert.Equal([0, 1, 2, 3, 4, 5], progress);
        File.Delete(file);
    }

    [Fact]
    public async Task SimLogging_StatusStartStopDownload()
    {
        var device = Open();
        var logging = device.GetProperty<IDataLogging>("Logging");
        logging.Driver = device;

        await logging.ReadStatus();
        Assert.Equal("OK", logging.Status);
        Assert.False(logging.IsLogging);
        await logging.StartAsync();
        Assert.True(logging.IsLogging);
        // The pause before stopping lets the log gain values; the check only needs one humidity
        // value.
        await Task.Delay(1100);
        await logging.StopAsync();
        await logging.DownloadAsync();
        Assert.Equal("OK", logging.Status);
        Assert.Contains(logging.LoggData, set => set.Parameter == Interfaces.Enums.MeasurePointType.Humi && set.Values.Count > 0);
    }

    [Fact]
    public async Task ResourceLocker_SecondTransferOnAPortWaitsForTheFirst()
    {
        var locker = ResourceLocker.GetInstance();
        var port = "TCP/" + Address;
        // The test holds the port under the same "TCP/" key the driver uses.
        Assert.True(await locker.RequestResourceAsync(port, 100));

        var device = Open();
        // With a 100 ms resource timeout the read gives up with Error 1 while the port is held.
        Assert.StartsWith("Error 1:", await device.ReadAsync(device.GetProperty<IReadable>("Properties"), new HC2ASim.HC2ATiming { ResourceTimeout = 100 }));
        // Default timing waits instead: still pending after 200 ms, then OK once the port is
        // released.
        var waiting = device.ReadIdentifyAsync();
        await Task.Delay(200);
        Assert.False(waiting.IsCompleted);
        locker.ReleaseResource(port);
        Assert.Equal("OK", await waiting);
    }

    [Fact]
    public async Task ErrorPaths_NoAnswerWrongChecksumWrongCommand()
    {
        using var silent = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
        silent.Start();
        // This listener accepts connections but never answers.
        var mute = new DriverFactory().InitDeviceDriver("HC2ASim", 1, "TCP", $"127.0.0.1:{((System.Net.IPEndPoint)silent.LocalEndpoint).Port}");
        Assert.StartsWith($"Error {(int)Interfaces.Enums.ErrorCode.Timeout}:", await mute.ReadIdentifyAsync());

        var protocol = new Device.Protocol.AsciiProtocol();
        // Building a request first, into a discarded stream, gives the protocol a command to match
        // replies against.
        protocol.GetProtocollStream("RDD"u8.ToArray(), new MemoryStream());
        var badSum = new MemoryStream("{F55rdd 001;X\r"u8.ToArray());
        // A reply whose checksum doesn't match gives 303.
        Assert.Equal(303, Assert.Throws<Interfaces.Classes.ProtocolException>(() => protocol.GetPayload(badSum)).ResultCode);
        var otherCommand = new MemoryStream("{F55erd 001;}\r"u8.ToArray());
        // A reply for a different command gives 305.
        Assert.Equal(305, Assert.Throws<Interfaces.Classes.ProtocolException>(() => protocol.GetPayload(otherCommand)).ResultCode);
    }
}
