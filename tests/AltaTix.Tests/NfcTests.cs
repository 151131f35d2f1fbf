/*
 * Drives NFC devices through PlatformDriverFactory against an in-process reader that each test
 * loads with a powered NfcDevice, or with factory data for a powerless one. The constructor puts a
 * ReaderListener on that reader and bridges it to a pty linked at ReaderLink, which is the address
 * every Open passes to the factory. Each test then checks what the driver reports and what the
 * simulated device holds afterwards. Open records every driver it creates, so Dispose can close
 * their ports before it stops the serial bridge and the listener.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;
using NfcReader;

namespace AltaTix.Tests;

/// <summary>
/// NFC devices through the platform factory: the reader stand-in on the serial stand-in, with a
/// powered device or a powerless one's EEPROM on it.
/// </summary>
[Collection("FTDI stand-in")]
public class NfcTests : IDisposable
{
    /// <summary>
    /// The pty link that socat creates; GetComPorts lists it, and every device opened here is
    /// addressed through it.
    /// </summary>
    private const string ReaderLink = "/dev/ttyUSB79";
    /// <summary>
    /// Each test replaces Device or sets factory data on this reader before opening a driver, then
    /// asserts on its state afterwards.
    /// </summary>
    private readonly Reader _Reader = new();
    private readonly ReaderListener _Listener;
    private readonly System.Diagnostics.Process _Serial;
    /// <summary>
    /// Drivers opened in this test; Dispose closes their ports first, while the bridge is still up.
    /// </summary>
    private readonly List<IDevice> _Opened = [];

    public NfcTests()
    {
        _Listener = new ReaderListener(_Reader);
        // StartSerial waits up to 5 seconds for the link to appear, so the factory can find the
        // port right after construction.
        _Serial = PortStandIns.StartSerial(ReaderLink, _Listener.Port);
    }

    public void Dispose()
    {
        // Closing the ports before StopSerial kills socat and deletes the link means no driver is
        // left holding a vanished pty.
        _Opened.ForEach(d => d.PortDriver!.Close(0));
        PortStandIns.StopSerial(_Serial, ReaderLink);
        _Listener.Dispose();
    }

    private IDevice Open(string name, int version, string port)
    {
        // The first argument picks the driver class and the third the transport ("NFC" or
        // "NfcPowerless"); the tests below assert which type comes back.
        var device = new PlatformDriverFactory().InitDeviceDriver(name, version, port, ReaderLink);
        _Opened.Add(device);
        return device;
    }

    [Fact]
    public void NfcReader_IsFoundOnItsPortAndThenKnown()
    {
        var factory = new PlatformDriverFactory();
        // Every port except the reader's, so the two searches below differ only in whether
        // ReaderLink is in the list.
        var others = factory.GetComPorts().Where(p => p != ReaderLink).ToList();

        // With ReaderLink in the list nothing is found, so the list acts as ports to leave out;
        // nothing is remembered yet either.
        Assert.Empty(factory.GetNfcReader(ResourceLocker.GetInstance(), [.. others, ReaderLink]));
        Assert.Empty(factory.GetKnownNfcReader());
        // Leaving the reader's port out of the list finds it, and the factory then keeps it as a
        // known reader.
        Assert.Equal([ReaderLink], factory.GetNfcReader(ResourceLocker.GetInstance(), others));
        Assert.Equal([ReaderLink], factory.GetKnownNfcReader());
    }

    [Fact]
    public async Task PoweredHf5A_IdentifyMeasurementsSettingsFactoryInformationAuditTrail()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33, Serial = 33000001, Humi = 41.5f };
        // A single audit event, which the audit trail read at the end must return as exactly one
        // entry.
        _Reader.Device.Events.Add((new DateTime(2026, 3, 1), 0x8000, []));
        var device = Open("HF5A", 1, "NFC");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // Serial and firmware id come from the NfcDevice set above; the firmware version 0x0104 is
        // what the reader reports.
        Assert.Equal((33000001, 33, 0x0104), (device.Identify.Serial, device.Identify.FirmwareId, device.Identify.FirmwareVersion));
        Assert.Contains(device.MeasureData.MeasureValues, v => v.MeasurePointType == Interfaces.Enums.MeasurePointType.Humi && v.Value == 41.5f);

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF5AProperties)properties).DeviceDescription = "LAB 4";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        // Reading into a fresh object shows the description was stored on the device, not just
        // kept in the written object.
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

    [Fact]
    public async Task Password_SetRefusesTheWrongOneAndResets()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33 };
        var device = Open("HF5A", 1, "NFC");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));

        Assert.Equal("OK", await device.SetDeviceProtectionAsync(true, "nfc-pw"));
        Assert.True(await device.GetDeviceProtectionAsync());
        // While protection is on, a write with the wrong password is refused and the right one is
        // accepted.
        Assert.NotEqual("OK", await device.WriteAsync((IWriteable)properties, "wrong"));
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties, "nfc-pw"));
        // Protection can only be cleared with the current password; a wrong one yields
        // "PasswordError".
        Assert.Equal("PasswordError", await device.SetDeviceProtectionAsync(false, "wrong"));
        Assert.Equal("OK", await device.SetDeviceProtectionAsync(false, "nfc-pw"));
        // Clearing protection also removes the password stored on the simulated device.
        Assert.Equal("", _Reader.Device.Password);
    }

    [Fact]
    public async Task Adjust_ProbeBehindTheDeviceAndAnalogOutput()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33 };
        var device = Open("HF5A", 1, "NFC");
        device.InitAdjust();
        var humi = device.Adjust[0];
        await humi.ReadAdjustInfoAsync();
        Assert.Equal("OK", humi.Status);
        await humi.AcquireAsync(50f, 45f);
        Assert.Equal(1, humi.AcquiredCount);
        await humi.AdjustAsync();
        // The humidity adjustment is applied to the probe behind the device: the reference value
        // 50 becomes the probe's reading.
        Assert.Equal(50f, _Reader.Device.Probe.Probes[0].Humi);

        // Two DAC points are acquired, a low one (reference 4, measured 4.1) and a high one
        // (reference 20, measured 19.8), before the adjustment is computed.
        foreach (var (level, reference, measured) in new[] { (Device.HF5AEnums.DacLevel.LOW_Value, 4f, 4.1f), (Device.HF5AEnums.DacLevel.HIGH_Value, 20f, 19.8f) })
        {
            var acquire = new HF5ADacAdjustmentAcquire { AdjustData = Device.HF5AEnums.AdjustData.FACTORY_DATA, Level = level, ReferenceValue = reference, MeasuredValue = measured };
            Assert.Equal("OK", await device.WriteAsync(acquire));
        }
        Assert.Equal("OK", await device.WriteAsync(new HF5ADacAdjustOrClear { AdjustData = Device.HF5AEnums.AdjustData.FACTORY_DATA }));
        var read = new HF5ADacAdjustmentRead();
        Assert.Equal("OK", await device.ReadAsync(read));
        // The gain is the reference span over the measured span: (20 − 4) / (19.8 − 4.1) = 16 /
        // 15.7 ≈ 1.019.
        Assert.Equal(16f / 15.7f, read.Adjustments[0].Adjustment_Gain_DAC1, 0.001f);
    }

    [Fact]
    public async Task TestCommands_ResetLedRevisionErrorsAndFlashPages()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33 };
        var device = Open("HF5A", 1, "NFC");

        Assert.Equal("OK", await device.WriteAsync(new Device.Test.TestReset()));
        Assert.Equal("OK", await device.WriteAsync(new Device.Test.TestSetLED()));
        // The reader records the last test command it received, so the LED command can be checked
        // on the device side.
        Assert.Equal((byte)Device.HF5AEnums.TestCommand.SetLED, _Reader.Device.LastTest);
        var revision = new Device.Test.TestReadRevision();
        Assert.Equal("OK", await device.ReadAsync(revision));
        Assert.Equal("V1.4", revision.RevisionNumber);
        Assert.Equal("OK", await device.ReadAsync(new Device.Test.TestReadErrors()));

        Assert.Equal("OK", await device.WriteAsync(new Device.Test.TestWriteFlashPage { FlashPageAddress = 7, DataHexString = "01 02 03 04" }));
        var page = new Device.Test.TestReadFlashPage { FlashPageAddress = 7 };
        Assert.Equal("OK", await device.ReadAsync(page));
        Assert.Equal("01 02 03 04", page.DataHexString);
        Assert.Equal("OK", await device.WriteAsync(new Device.Test.TestDeleteFlashPage { FlashPageAddress = 7, NumberOfPages = 1 }));
        // Deleting one page from address 7 removes the only page written, leaving the device with
        // no flash pages.
        Assert.Empty(_Reader.Device.FlashPages);
    }

    [Fact]
    public async Task FirmwareUpdate_SendsThePackagesAndChecksTheCrcAfterReboot()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 33 };
        var device = Open("HF5A", 1, "NFC");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // A 384-byte image whose bytes count up from 0 and wrap at 256, so any misplaced or
        // dropped byte shows up in the comparison.
        var image = Enumerable.Range(0, 384).Select(i => (byte)i).ToArray();
        var progress = new List<int>();
        device.ProgressEvent += (_, e) => progress.Add(e.Progress);

        Assert.Equal("OK", await device.UpdateFirmware(image));
        Assert.Equal(image, _Reader.Device.Firmware.ToArray());
        // These are the progress values reported during the update, in this exact order.
        Assert.Equal([0, 2, 3, 4], progress);
        // The version changes to 0x0105 only because identify is read again after the device
        // restarts.
        Assert.Equal(0x0105, device.Identify.FirmwareVersion);
    }

    [Fact]
    public async Task PowerlessHf5A_IdentifySettingsFactoryEepromAndARefusedBlock()
    {
        // A powerless device has no firmware to answer, so its identify and factory data come from
        // EEPROM contents the reader is given here.
        _Reader.SetFactory(0x21, 1, 3, 1, 21000001);
        var device = Open("HF5A", 101, "NfcPowerless");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // Version 101 is the value passed to Open, and it selects the powerless variant of the
        // HF5A driver.
        Assert.Equal((21000001, 0x21, 0x0103, 101), (device.Identify.Serial, device.Identify.FirmwareId, device.Identify.FirmwareVersion, device.Identify.Version));
        Assert.Equal("OK", await device.ReadAsync(device.GetProperty<IReadable>("Factory")));

        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF5APowerlessProperties)properties).Output1ScaleHi = 80f;
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        var reread = new HF5APowerlessProperties();
        Assert.Equal("OK", await device.ReadAsync(reread));
        Assert.Equal(80f, reread.Output1ScaleHi);
        // The flags read back are checked along with the scale value, so a write that disturbs the
        // other stored fields would fail here.
        Assert.Equal(17083, reread.PropertyFlags);

        var eeprom = new HF5APowerlessEepromData { StartBlock = 0, BlocksCount = 2 };
        Assert.Equal("OK", await device.ReadAsync(eeprom));
        // Two blocks read from block 0 match the first 8 EEPROM bytes, so a block here is 4 bytes
        // long.
        Assert.Equal(_Reader.Eeprom[..8], eeprom.EEPROMData);

        _Reader.LockedBlocks.Add(0x20);
        // Block 0x20 now refuses writes; a shorter receive timeout keeps the failing write from
        // waiting long.
        device.Timing.ReceiveTimeout1 = 500;
        // The refused block write comes back as a port error whose text begins with the NFC block
        // write error.
        Assert.StartsWith($"Error {(int)Interfaces.Enums.ErrorCode.PortError}: NFC Error: Writing block error", await device.WriteAsync((IWriteable)properties));
    }

    [Fact]
    public async Task PoweredHf52A_IdentifyAndSettings()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 0x20, Serial = 32000001 };
        // The name "HF5A-2L" makes the factory create an HF52A driver, as the type check below
        // confirms.
        var device = Open("HF5A-2L", 1, "NFC");

        Assert.Equal("OK", await device.ReadIdentifyAsync());
        Assert.IsType<HF52A>(device);
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF52AProperties)properties).DeviceDescription = "HANDHELD";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        var reread = new HF52AProperties();
        Assert.Equal("OK", await device.ReadAsync(reread));
        Assert.Equal("HANDHELD", reread.DeviceDescription);
    }

    [Fact]
    public async Task PoweredHf3A_SettingsFactoryAndSensorAdjust()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 0x24 };
        var device = Open("HF3A", 1, "NFC");
        Assert.Equal("OK", await device.ReadIdentifyAsync());
        // An HF3A opened over "NFC" gets the HF3A_NFC driver class.
        Assert.IsType<HF3A_NFC>(device);
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((HF3AProperties)properties).DeviceDescription = "COLD ROOM";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal("COLD ROOM", ((HF3AProperties)properties).DeviceDescription);
        Assert.Equal("OK", await device.ReadAsync(device.GetProperty<IReadable>("Factory")));

        device.InitAdjust();
        var (humi, temp) = (device.Adjust[0], device.Adjust[1]);
        await humi.ReadAdjustInfoAsync();
        await humi.AcquireAsync(60f, 45f);
        // After one acquisition, its reference value (60) is the first acquired entry.
        Assert.Equal((1, 60f), (humi.AcquiredCount, humi.Acquired[0].Reference));
        await humi.AdjustAsync();
        // Adjusting humidity sets the sensor's value at index 1 to the acquired reference.
        Assert.Equal(60f, _Reader.Device.Sensor.Values[1]);
        await humi.AcquireAsync(70f, 60f);
        await humi.AcquireAsync(80f, 75f);
        // Deleting index 0 drops the 70 point and keeps only the 80 point.
        await humi.DeleteAcquiredAsync(0);
        Assert.Equal(80f, humi.Acquired.Single().Reference);
        // Index 5 is past the single remaining point, and the device still holds that one point
        // afterwards.
        await humi.DeleteAcquiredAsync(5);
        // The acquired list is checked on the simulated device itself, not just in the driver's
        // copy.
        Assert.Single(_Reader.Device.Sensor.Adjust[1].Acquired);
        await humi.DeleteAcquiredAsync(0);
        Assert.Empty(_Reader.Device.Sensor.Adjust[1].Acquired);
        await humi.ResetAdjustAsync();
        Assert.Equal(0, humi.UserAdjustCount);

        await temp.ReadAdjustInfoAsync();
        await temp.AcquireAsync(23f, 21f);
        await temp.AdjustAsync();
        Assert.Equal("OK", temp.Status);
        // Temperature adjustment works on the sensor's value at index 2.
        Assert.Equal(23f, _Reader.Device.Sensor.Values[2]);
    }

    [Fact]
    public async Task PoweredTf5A_Settings()
    {
        _Reader.Device = new NfcDevice { FirmwareId = 0x25 };
        // Version 16 with "NFC" gives the TF5A_NFC class, and its properties can be read without
        // reading identify first.
        var device = Open("TF5A", 16, "NFC");
        Assert.IsType<Device.TF5A.TF5A_NFC>(device);
        var properties = device.GetProperty<IReadable>("Properties");
        Assert.Equal("OK", await device.ReadAsync(properties));
        ((Device.TF5A.TF5AProperties)properties).DeviceDescription = "TF5A ROOM";
        Assert.Equal("OK", await device.WriteAsync((IWriteable)properties));
        Assert.Equal("OK", await device.ReadAsync(properties));
        Assert.Equal("TF5A ROOM", ((Device.TF5A.TF5AProperties)properties).DeviceDescription);
    }
}
