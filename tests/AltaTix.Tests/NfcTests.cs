using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using NfcReader;

namespace AltaTix.Tests;

/// <summary>
/// NFC devices through the platform factory: the reader stand-in on the serial stand-in, with a
/// powered device or a powerless one's EEPROM on it.
/// </summary>
public class NfcTests : IDisposable
{
    private const string ReaderLink = "/dev/ttyUSB79";
    private readonly Reader _Reader = new();
    private readonly ReaderListener _Listener;
    private readonly System.Diagnostics.Process _Serial;
    private readonly List<IDevice> _Opened = [];

    public NfcTests()
    {
        _Listener = new ReaderListener(_Reader);
        _Serial = PortStandIns.StartSerial(ReaderLink, _Listener.Port);
    }

    public void Dispose()
    {
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        PortStandIns.StopSerial(_Serial, ReaderLink);
        _Listener.Dispose();
    }

    private IDevice Open(string name, int version, string port)
    {
        var device = new PlatformDriverFactory().InitDeviceDriver(name, version, port, ReaderLink);
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public void NfcReader_IsFoundOnItsPortAndThenKnown()
    {
        var factory = new PlatformDriverFactory();
        var others = factory.GetComPorts().Where(p => p != ReaderLink).ToList();

        Assert.Empty(factory.GetNfcReader(ResourceLocker.GetInstance(), [.. others, ReaderLink]));
        Assert.Empty(factory.GetKnownNfcReader());
        Assert.Equal([ReaderLink], factory.GetNfcReader(ResourceLocker.GetInstance(), others));
        Assert.Equal([ReaderLink], factory.GetKnownNfcReader());
    }

    [Fact]
    public async Task PoweredHf5A_IdentifyMeasurementsSettingsFactoryInformationAuditTrail()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33, Serial = 33000001, Humi = 41.5f };
        _Reader.Device.Events.Add((new DateTime(2026, 3, 1), 0x8000, []));
        var device = Open("HF5A", 1, "NFC");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal((33000001, 33, 0x0104), (device.Identify.Serial, device.Identify.FirmwareId, device.Identify.FirmwareVersion));
        Assert.Contains(device.MeasureData.MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Humi && v.Value == 41.5f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF5AProperties)properties).DeviceDescription = "LAB 4";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        var reread = new HF5AProperties();
        Assert.Equal("OK", await device.ReadAsync(reread));
        Assert.Equal("LAB 4", reread.DeviceDescription);

        Assert.Equal("OK", await device.ReadAsync(device.GetProperty<IReadable>("Factory")));
        var information = new HF5ADeviceInformation();
        Assert.Equal("OK", await device.ReadAsync(information));
        Assert.Equal(0x0104, information.FirmwareVersion);
        var audit = new HF5AAuditTrailData();
        Assert.Equal("OK", await device.ReadAsync(audit));
        Assert.Single(audit.Events);
    }
}
