/*
 * Runs the HG2 driver from the factory over TCP against an Hg2 object served by a loopback
 * listener. The Hg2 object keeps its answers in Values and the keys it won't answer in Silent, so
 * tests change those to check reads, written values and error statuses. Each test gets its own
 * listener and driver, closed in Dispose.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using Hg2Device;

namespace AltaTix.Tests;

/// <summary>HG2 over LAN through the factory, against the HG2 stand-in on a loopback port.</summary>
public class Hg2Tests : IDisposable
{
    private readonly Hg2 _Hg2 = new();
    private readonly Hg2Listener _Listener;
    private readonly IDevice _Device;

    public Hg2Tests()
    {
        _Listener = new Hg2Listener(_Hg2);
        // The listener's port goes into the address, so the listener must exist first.
        _Device = new DriverFactory().InitDeviceDriver("HG2", 1, "TCP", $"127.0.0.1:{_Listener.Port}");
    }

    public void Dispose()
    {
        _Device.PortDriver!.Close(0);
        _Listener.Dispose();
    }

    [Fact]
    public async Task Identify_NameSerialFirmware()
    {
        Assert.Equal("OK", await _Device.ReadIdentifyAsync());
        Assert.Equal(("HG2-S", 61234567, 0x0103), (_Device.Identify.Description, _Device.Identify.Serial, _Device.Identify.FirmwareVersion));
    }

    [Fact]
    public async Task Measurements()
    {
        var data = await _Device.ReadMeasureDataAsync();

        Assert.Equal("OK", data.Status);
        Assert.Equal([(MeasurePointType.Temp, 23.4f), (MeasurePointType.Humi, 45.1f)], data.MeasureValues.Select(v => (v.MeasurePointType, v.Value)));
        Assert.Equal(61000009, data.MeasureValues[0].Sensor.Serial);
    }

    [Fact]
    public async Task Settings_ReadChangeWriteReadBack()
    {
        var properties = (HG2Properties)_Device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await _Device.ReadAsync(properties));
        Assert.Equal((23f, 45f, true), (properties.TempSetpoint, properties.HumiSetpoint, properties.TempControl));
        (properties.TempSetpoint, properties.HumiControl) = (30.5f, false);

        Assert.Equal("OK", await _Device.WriteAsync(properties));
        // The write reaches the Hg2 value table as strings, with the false control flag stored as
        // "0".
        Assert.Equal(("30.5", "0"), (_Hg2.Values["TempSP"], _Hg2.Values["RHControl"]));
        // A new properties object ensures the read-back values come from the device, not the
        // object just written.
        var reread = new HG2Properties();
        Assert.Equal("OK", await _Device.ReadAsync(reread));
        Assert.Equal((30.5f, false), (reread.TempSetpoint, reread.HumiControl));
    }

    [Fact]
    public async Task MissingOrMalformedAnswer_GivesAStatus()
    {
        _Hg2.Silent.Add("TempRef");
        // One silent key makes the whole measurement read fail with a Timeout status, formatted as
        // Error, the code number and a colon.
        Assert.StartsWith($"Error {(int)ErrorCode.Timeout}:", (await _Device.ReadMeasureDataAsync()).Status);

        _Hg2.Values["ControllerSerial"] = "not-a-number";
        // An unparseable serial answer gives a non-OK status instead of an exception.
        Assert.NotEqual("OK", await _Device.ReadIdentifyAsync());
    }
}
