/*
 * Opens HC2 devices through PlatformDriverFactory on USB and on RS232, checking which port driver
 * each address leads to and that identify and measurement reads reach the shared simulator. USB
 * traffic goes to the simulator's TCP port set by SetUsbTarget, while RS232 runs through a socat
 * pty linked at SerialLink. Port listings are checked with and without both paths active. A TCP
 * listener that never answers drives the USB read into its timeout error.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Tests;

/// <summary>
/// USB and RS232 port drivers joined through the platform factory, against the simulator behind
/// the FTDI and serial stand-ins. The serial port is listable only where /sys/class is hidden
/// (.ci/run runs the tests in such a mount namespace).
/// </summary>
[Collection("FTDI stand-in")]
public class PlatformPortTests : IClassFixture<SimulatorFixture>, IDisposable
{
    /// <summary>
    /// The pty link StartSerial creates; it exists only between StartSerial and StopSerial.
    /// </summary>
    private const string SerialLink = "/dev/ttyUSB77";
    private readonly SimulatorFixture _Sim;
    private readonly PlatformDriverFactory _Factory = new();
    private readonly List<Interfaces.Interface.IDevice> _Opened = [];

    /// <summary>
    /// xUnit injects the class fixture, so every test here talks to the same simulator.
    /// </summary>
    public PlatformPortTests(SimulatorFixture sim) => _Sim = sim;

    public void Dispose()
    {
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        // Clearing the USB target keeps later tests from reaching this class's simulator through
        // USB.
        PortStandIns.SetUsbTarget(null);
    }

    private Interfaces.Interface.IDevice Open(string name, string port, string address)
    {
        var device = _Factory.InitDeviceDriver(name, 1, port, address);
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public void PortLists_ShowTheStandInsOnlyWhileTheyRun()
    {
        // With no USB target set, no USB ports are listed; this holds only while the bridge has
        // not started.
        PortStandIns.SetUsbTarget(null);
        Assert.Empty(_Factory.GetUsbPorts());
        Assert.DoesNotContain(SerialLink, _Factory.GetComPorts());

        PortStandIns.SetUsbTarget(_Sim.Sim.Port);
        using var serial = PortStandIns.StartSerial(SerialLink, _Sim.Sim.Port);
        try
        {
            // Once a target is set, exactly one USB port is listed: the address PortStandIns
            // gives.
            Assert.Equal([PortStandIns.UsbAddress], _Factory.GetUsbPorts());
            Assert.Contains(SerialLink, _Factory.GetComPorts());
        }
        finally
        {
            PortStandIns.StopSerial(serial, SerialLink);
        }
    }

    [Fact]
    public async Task Hc2OnUsb_ReadsIdentifyAndMeasurements()
    {
        PortStandIns.SetUsbTarget(_Sim.Sim.Port);
        var device = Open("HC2A", "USB", PortStandIns.UsbAddress);

        // "USB" as the port type gives the WinUsbFtdi USB driver.
        Assert.IsType<WinUsbFtdi.USB>(device.PortDriver);
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.Equal(_Sim.Sim.Serial, device.Identify.Serial);
        Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == MeasurePointType.Humi && v.Value == _Sim.Sim.Humi);
    }

    [Fact]
    public async Task Hc2OnRs232_ReadsIdentifyAndMeasurements()
    {
        using var serial = PortStandIns.StartSerial(SerialLink, _Sim.Sim.Port);
        try
        {
            var device = Open("HC2A-AW-USB", "RS232", SerialLink);

            // "RS232" gives the NfcDriverNeo2 RS232 driver, here over the pty bridged to the
            // simulator.
            Assert.IsType<NfcDriverNeo2.RS232>(device.PortDriver);
            Assert.Equal("OK", await device.ReadIdentifyAsync());
            Assert.Equal(_Sim.Sim.Serial, device.Identify.Serial);
            Assert.Contains((await device.ReadMeasureDataAsync()).MeasureValues, v => v.MeasurePointType == MeasurePointType.Temp && v.Value == _Sim.Sim.Temp);
        }
        finally
        {
            // The device's port must be closed before socat is killed and the link deleted.
            _Opened.ForEach(d => d.PortDriver!.Close(0));
            PortStandIns.StopSerial(serial, SerialLink);
        }
    }

    [Fact]
    public async Task ReadWithoutAnswer_EndsInTheTimeoutError()
    {
        // Port 0 lets the system pick a free port; nothing is ever accepted or answered on it.
        using var silent = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
        silent.Start();
        PortStandIns.SetUsbTarget(((System.Net.IPEndPoint)silent.LocalEndpoint).Port);
        var device = Open("HC2A", "USB", PortStandIns.UsbAddress);

        var watch = System.Diagnostics.Stopwatch.StartNew();

        // USB.Read reports its receive timeout as a port error
        Assert.Equal($"Error {(int)ErrorCode.PortError}: USB: Read Error, USB: Receive timeout error", await device.ReadIdentifyAsync());
        // The timeout error must come back within 5 seconds, so a read that hangs fails the test.
        Assert.True(watch.ElapsedMilliseconds < 5000);
    }
}
