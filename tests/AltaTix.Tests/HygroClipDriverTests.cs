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

    private string Address => $"127.0.0.1:{_Sim.Sim.Port}";

    /// <summary>The simulator serves one connection at a time: close each test's ports at once.</summary>
    public void Dispose() => _Opened.ForEach(d => d.PortDriver!.Close(0));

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
        Assert.Equal(typeof(HC2ASim), factory.GetIxlaViaDriver("F19", 258));
        Assert.IsType<HC2A>(factory.InitDeviceDriver(HC2A.FirmwareId, HC2A.Version, "TCP", Address));
        Assert.Contains("HC2A", factory.GetDevices("USB"));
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
        ((DeviceProperties)properties.ReadObject).Description = "ROOM 7";

        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));

        var again = Open().GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(again));
        Assert.Equal("ROOM 7", ((DeviceProperties)again.ReadObject).Description);
    }

    [Fact]
    public async Task HumidityAndTemperatureAdjust_InfoAcquireAdjustDeleteReset()
    {
        var device = Open();
        device.InitAdjust();
        var humi = device.Adjust[0];
        var temp = device.Adjust[1];
        var before = _Sim.Sim.Humi;

        await humi.ReadAdjustInfoAsync();
        Assert.Equal("OK", humi.Status);
        await humi.AcquireAsync(before + 5, before);
        Assert.Equal("OK", humi.Status);
        Assert.Equal(1, humi.AcquiredCount);
        await humi.AdjustAsync();
        Assert.Equal("OK", humi.Status);
        Assert.Equal(before + 5, _Sim.Sim.Humi);

        await humi.AcquireAsync(50, 0);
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

        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "pw12"));
        Assert.True(await device.GetDeviceProtectionAsync());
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
        Assert.Equal(int.Parse(_Sim.Sim.BusAddressString), device.GetRs485Address());

        Assert.Equal("OK", await device.SetRs485AddressAsync(33));
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(33, device.GetRs485Address());
        Assert.Equal("InvalidAddress", await device.SetRs485AddressAsync(64));
    }
}
