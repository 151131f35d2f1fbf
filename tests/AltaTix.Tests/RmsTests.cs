/*
 * Drives RMS and Modbus devices through PlatformDriverFactory against one simulated
 * RmsDevice.Device. Both an RTU listener, reached as "USB" through SetUsbTarget, and a Modbus TCP
 * listener serve that same device. Because the two share state, a change made over one transport
 * is visible over the other. Tests check identify, properties, protection, adjustment, firmware
 * update, injected protocol faults and UDP discovery, each asserting both on the driver's results
 * and on the simulated device's fields. Open records each driver so Dispose can close it before
 * the listeners stop and the USB target is cleared.
 */
using AltaTix.Device;
using AltaTix.Device.RMS;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using RmsDevice;

namespace AltaTix.Tests;

/// <summary>
/// RMS / Modbus devices through the platform factory against the RMS stand-in: probes over
/// Modbus RTU behind the FTDI stand-in ("USB"), the LAN logger over Modbus TCP.
/// </summary>
[Collection("FTDI stand-in")]
public class RmsTests : IDisposable
{
    /// <summary>
    /// One device behind both listeners; tests change its FirmwareId, PropertyId and Values to pick
    /// the driver and the data it serves.
    /// </summary>
    private readonly RmsDevice.Device _Device = new();
    private readonly RtuListener _Rtu;
    private readonly TcpModbusListener _Tcp;
    private readonly List<IDevice> _Opened = [];

    public RmsTests()
    {
        _Rtu = new RtuListener(_Device);
        _Tcp = new TcpModbusListener(_Device);
        // Every "USB" open in this class reaches the RTU listener through this target.
        PortStandIns.SetUsbTarget(_Rtu.Port);
    }

    public void Dispose()
    {
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        _Rtu.Dispose();
        _Tcp.Dispose();
        PortStandIns.SetUsbTarget(null);
    }

    private IDevice Open(string name, int version = 1, string port = "USB")
    {
        // "USB" uses the fixed USB address, and any other port type gets the TCP listener's host
        // and port.
        var device = new PlatformDriverFactory().InitDeviceDriver(name, version, port,
            port == "USB" ? PortStandIns.UsbAddress : $"127.0.0.1:{_Tcp.Port}");
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public async Task Probe_IdentifyMeasurementsSettingsStatusPassword()
    {
        var device = Open("HCD");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // Firmware id 4, serial and version are the values the device serves by default.
        Assert.Equal((4, 40000001, 0x0102), (device.Identify.FirmwareId, device.Identify.Serial, device.Identify.FirmwareVersion));
        Assert.Contains(device.MeasureData.MeasureValues, v => v.MeasurePointType == MeasurePointType.Humi && v.Value == 45f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((wDevicePortable.Driver.Properties.PropertiesData_Probe)properties.ReadObject).Description = "DUCT 9";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        // A fresh adapter reads the probe's properties again, which proves the description was
        // written to the device.
        var reread = new RmsDevicePropertyAdapter<wDevicePortable.Driver.Properties.PropertiesData_Probe>(new());
        Assert.Equal("OK", await device.ReadAsync(reread));
        Assert.Equal("DUCT 9", ((wDevicePortable.Driver.Properties.PropertiesData_Probe)reread.ReadObject).Description);

        Assert.False(await device.GetDeviceProtectionAsync());

        // by firmware id: the probe's RS485 is reached through the FTDI adapter
        var byId = new PlatformDriverFactory().InitDeviceDriver(4, 1, PortStandIns.UsbAddress);
        _Opened.Add(byId);
        Assert.Equal("OK", await byId.ReadIdentifyAsync());
        // With PropertyId 2, a driver opened as version 2 reads identify and measurements from the
        // same device.
        _Device.PropertyId = 2;
        var v2 = Open("HCD", 2);
        Assert.Equal("OK", await v2.ReadIdentifyAsync());
        Assert.Equal((2, 40000001), (v2.Identify.Version, v2.Identify.Serial));
        Assert.Contains((await v2.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == MeasurePointType.Humi && v.Value == 45f);
    }

    [Fact]
    public async Task Hf3aOnUsb_SettingsOfItsNfcRecordAndPassword()
    {
        _Device.FirmwareId = 0x24;
        var device = Open("HF3A");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF3AProperties)properties.ReadObject).DeviceDescription = "TRUCK 2";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal("TRUCK 2", ((HF3AProperties)properties.ReadObject).DeviceDescription);

        Assert.False(await device.GetDeviceProtectionAsync());
        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "rms-pw"));
        Assert.True(await device.GetDeviceProtectionAsync());
        // With protection on, a write without a password is refused with WriteProtected.
        Assert.StartsWith($"Error {(int)ErrorCode.WriteProtected}:", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("PasswordError", await device.SetDeviceProtectionAsync(false, "wrong"));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties, "rms-pw"));
        // A write made with the password leaves protection switched on.
        Assert.True(await device.GetDeviceProtectionAsync());
    }

    [Fact]
    public async Task Adjust_InfoAcquireAdjustDeleteReset()
    {
        var device = Open("HCD");
        device.InitAdjust();
        var (humi, temp) = (device.Adjust[0], device.Adjust[1]);

        await humi.ReadAdjustInfoAsync();
        // The device reports one factory adjustment point, at 50.
        Assert.Equal(("OK", 1, 50f), (humi.Status, humi.FactoryAdjustCount, humi.FactoryAdjustRefs[0]));
        await humi.AcquireAsync(48f, 45f);
        Assert.Equal((1, 48f, 45f), (humi.AcquiredCount, humi.Acquired[0].Reference, humi.Acquired[0].Measured));
        await humi.AdjustAsync();
        // A successful adjust consumes the acquired point and adds one user adjustment.
        Assert.Equal((0, 1), (humi.AcquiredCount, humi.UserAdjustCount));
        Assert.Equal(48f, _Device.Values[1]);
        await humi.AcquireAsync(50f, 48f);
        await humi.DeleteAcquiredAsync(0);
        // Deleting the only acquired point empties the list on the device itself.
        Assert.Empty(_Device.Adjust[1].Acquired);
        await humi.ResetAdjustAsync();
        Assert.Equal(0, humi.UserAdjustCount);

        await temp.ReadAdjustInfoAsync();
        await temp.AcquireAsync(22f, 21f);
        await temp.AdjustAsync();
        Assert.Equal("OK", temp.Status);
        Assert.Equal(22f, _Device.Values[2]);

        _Device.FirmwareId = 0x24;
        var hf3a = Open("HF3A");
        hf3a.InitAdjust();
        // Because FirmwareId is 0x24, the factory opens an HF3A, whose humidity adjustment is an
        // Hf3aHumiAdjust.
        var hf3aHumi = Assert.IsType<Hf3aHumiAdjust>(hf3a.Adjust[0]);
        await hf3aHumi.ReadAdjustInfoAsync();
        await hf3aHumi.AcquireAsync(60f, 48f);
        Assert.Equal((1, 60f), (hf3aHumi.AcquiredCount, hf3aHumi.Acquired[0].Reference));
    }

    [Fact]
    public async Task FirmwareUpdate_ThroughTheBootloader()
    {
        var device = Open("HCD");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // An Intel HEX image: an extended linear address record, two 16-byte data records and an
        // end-of-file record.
        var hex = ":020000040800F2\r\n:10000000000102030405060708090A0B0C0D0E0F78\r\n:10010000101112131415161718191A1B1C1D1E1F68\r\n:00000001FF\r\n";
        var progress = new List<int>();
        device.ProgressEvent += (_, e) => progress.Add(e.Progress);

        Assert.Equal("OK", await device.UpdateFirmware(System.Text.Encoding.UTF8.GetBytes(hex)));
        Assert.True(_Device.Erased && _Device.Started);
        // The two data records land at flash addresses 0x08000000 and 0x08000100, each being its
        // record's address plus the extended base.
        Assert.Equal([0x08000000, 0x08000100], _Device.Flash.Keys);
        Assert.Equal(Enumerable.Range(0, 16).Select(i => (byte)i), _Device.Flash[0x08000000][..16]);
        // Three progress reports, with these values in this order.
        Assert.Equal([1, 2, 2], progress);
        Assert.Equal("OK", await device.UpdateFirmware(System.Text.Encoding.UTF8.GetBytes(":020000040800F2\r\n:0101000055A9\r\n:00000001FF\r\n")));
        // A second update writes one byte at 0x08000100 and replaces the first byte there.
        Assert.Equal(0x55, _Device.Flash[0x08000100][0]);
    }

    [Fact]
    public async Task LanLogger_IdentifyAndMeasurementsOverModbusTcp()
    {
        // Register 0x30 is read back by the logger as a pressure value.
        _Device.Values[0x30] = 1013.2f;
        var device = Open("RmsDeviceBaseLan", 0, "TCP");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(40000001, device.Identify.Serial);
        Assert.Contains(device.MeasureData.MeasureValues, v => v.MeasurePointType == MeasurePointType.Pressure && v.Value == 1013.2f);
    }

    [Fact]
    public async Task ErrorPaths_WrongCrcFunctionTransactionAndADeviceError()
    {
        var probe = Open("HCD");
        // The fault applies to the next reply only; later reads are answered normally.
        _Rtu.NextFault = Fault.WrongCrc;
        // If the read returns null, the empty string fails the check instead of throwing.
        Assert.StartsWith($"Error {(int)ErrorCode.WRONG_CRC}:", await probe.ReadMeasureDataAsync() is { } m ? m.Status : "");
        _Rtu.NextFault = Fault.WrongFunction;
        Assert.StartsWith($"Error {(int)ErrorCode.WRONG_RESPONSE_FUNCTION_CODE}:", (await probe.ReadMeasureDataAsync()).Status);

        var logger = Open("RmsDeviceBaseLan", 0, "TCP");
        // Protection is set over RTU, and because both listeners share the device, the write over
        // TCP below is refused.
        Assert.Equal("OK", await probe.SetDeviceProtectionAsync(true, "pw"));
        var settings = new RmsDevicePropertyAdapter<wDevicePortable.Driver.Properties.PropertiesData_Probe>(new());
        Assert.StartsWith($"Error {(int)ErrorCode.WriteProtected}:", await logger.WriteAsync(settings));
        // A reply with the wrong transaction id yields WRONG_TRANSACTION_ID.
        _Tcp.NextFault = Fault.WrongTransaction;
        Assert.StartsWith($"Error {(int)ErrorCode.WRONG_TRANSACTION_ID}:", (await logger.ReadMeasureDataAsync()).Status);
    }

    [Fact]
    public async Task UdpDiscovery_FindsTheStandInWithItsSettings()
    {
        // only on the test network that .ci/run makes (veth pair rms0/rms1 in its own namespace):
        // discovery broadcasts on every Ethernet interface
        Assert.Contains(System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces(), n => n.Name == "rms0");
        using var responder = new DiscoveryResponder(_Device);

        // Exactly one device answers discovery for this serial; its type, serial and network
        // settings come from the responder.
        var found = Assert.Single(await new Device.Protocol.UdpDiscovery().DiscoverAsync(_Device.Serial));
        Assert.Equal((Enums.DeviceType.HCD, 40000001u), (found.DeviceID, found.Serial));
        Assert.Equal(("10.77.0.50", "255.255.255.0", "10.77.0.254"), (found.IP.ToString(), found.SubnetMask.ToString(), found.Gateway.ToString()));
    }
}
