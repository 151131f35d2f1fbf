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
    private readonly List<IDisposable> _Owned = [];
    private readonly List<IDevice> _Opened = [];

    public void Dispose()
    {
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        _Owned.ForEach(o => o.Dispose());
        PortStandIns.SetUsbTarget(null);
    }

    /// <summary>Starts the stand-in and opens the driver on USB (through the FTDI stand-in) or TCP.</summary>
    private IDevice Open(AsciiDevice standIn, string driver, string port = "USB", int version = 1)
    {
        var listener = new Listener(standIn.Handle);
        _Owned.Add(listener);
        PortStandIns.SetUsbTarget(listener.Port);
        var device = new PlatformDriverFactory().InitDeviceDriver(driver, version, port,
            port == "USB" ? PortStandIns.UsbAddress : $"127.0.0.1:{listener.Port}");
        _Opened.Add(device);
        return device;
    }

    private static byte[] Rof(string startChar)
    {
        var file = Path.GetTempFileName();
        IxlaVia.FirmwareContainer.SaveToFile(file, new IxlaVia.FirmwareContainer
        {
            StartChar = startChar,
            FirmwareData = ":100400000102030405060708090A0B0C0D0E0F1000\r\n:00000001FF\r\n"
        });
        var bytes = File.ReadAllBytes(file);
        File.Delete(file);
        return bytes;
    }

    [Fact]
    public async Task Hf5_IdentifySettingsFactoryProbeAdjustFirmwareProtection()
    {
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
        var again = new PlatformDriverFactory().InitDeviceDriver("HF53", 1, "USB", PortStandIns.UsbAddress);
        _Opened.Add(again);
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

        var progress = 0;
        device.ProgressEvent += (_, e) => progress = e.Progress;
        Assert.Equal("OK", await device.UpdateFirmware(Rof("S")));
        Assert.Equal(5, progress);

        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "secret"));
        Assert.Equal("PasswordError", await device.WriteAsync((IWriteable)properties, "wrong"));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties, "secret"));
    }
}
