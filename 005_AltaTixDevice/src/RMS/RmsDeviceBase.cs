/*
 * Base device for the RMS family: it reports its name, port types and protocol through static and
 * overridden members, and it builds the device identity from a chain of reads. ReadIdentifyAsync
 * first reads an identify block, then the measure data. Only when both answer "OK" does it fill a
 * new DeviceIdentify from the identify block, the device address, a serial read and a firmware
 * version read. The serial and firmware steps are virtual so a subclass can replace them.
 */
using AltaTix.Interfaces.Interface;
using System.Threading.Tasks;
using wDevicePortable;
using wDevicePortable.Driver;

namespace AltaTix.Device.RMS
{
  public class RmsDeviceBase : DeviceBase
  {
    /// <summary>
    /// Static, so a subclass hides it with new; ReadIdentifyAsync asks for it by name on the
    /// runtime type, which gives the subclass's value.
    /// </summary>
    public static string DeviceName => "RmsDeviceBase";
    public static int Version => 0;
    public static int FirmwareId => 0;
    public static string PortTypes => "USB,LAN,RF";
    public override string ProtocolName => "RoModbusRtuProtocol";

    public override IMeasureData MeasureData { get; }

    public override IDeviceIdentify Identify { get; set; }
    public override IDeviceCharacteristic Characteristic => throw new NotImplementedException();

    public override Task<string> UpdateFirmware(byte[] data)
    {
      throw new NotImplementedException();
    }

    public RmsDeviceBase() : base()
    {
    }

    public override Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
    {
      throw new NotImplementedException();
    }

    public override IMeasureData ReadMeasureData()
    {
      throw new NotImplementedException();
    }

    public override void ApplyMeasureData(IMeasureData measureData)
    {
      throw new NotImplementedException();
    }

    /// <summary>
    /// The return value is the status of the identify read alone. When the measure read fails,
    /// Identify is left as it was, yet the method still returns "OK".
    /// </summary>
    public override async Task<string> ReadIdentifyAsync(IDeviceTiming timing)
    {
      string result;
      LanIdentify identify = new();
      result = await ReadAsync(identify, timing);

      if (result == "OK")
      {
        var measure = await ReadMeasureDataAsync(timing);
        if (measure.Status == "OK")
        {
          DriverFactory factory = new();
          var deviceType = GetType();
          // Identify is replaced rather than updated, so values from an earlier identify are
          // dropped.
          Identify = new DeviceIdentify();
          Identify.Name = deviceType.GetStaticProperty<string>("DeviceName");
          Identify.FirmwareId = (int)identify.FirmwareId;
          Identify.Version = (int)identify.PropertyId;
          Identify.Address = GetAddress();
          Identify.Serial = await ReadSerialAsync(timing);
          await ReadFwVersionAsync(Identify, timing);
          Identify.Status = "OK";
        }
      }
      return result;
    }

    /// <summary>
    /// Returns 0 whenever the read status is anything other than "OK".
    /// </summary>
    public virtual async Task<int> ReadSerialAsync(IDeviceTiming timing)
    {
      int serialNumber = 0;
      LanSerialIdentify factory = new();
      var factoryTask = await ReadAsync(factory);
      if (factoryTask == "OK")
        serialNumber = factory.Serial;

      return serialNumber;
    }

    /// <summary>
    /// Writes into the given identify object only on an "OK" read; otherwise its firmware version,
    /// online and write-protect fields keep their earlier values.
    /// </summary>
    public virtual async Task ReadFwVersionAsync(IDeviceIdentify deviceIdentify, IDeviceTiming timing)
    {
      LanFwVersionIdentify statusInfo = new();

      string result = await ReadAsync(statusInfo);
      if (result == "OK")
      {
        deviceIdentify.FirmwareVersion = (int)statusInfo.FirmwareVersion;
        deviceIdentify.RmsOnline = statusInfo.RmsOnline;
        deviceIdentify.WriteProtected = statusInfo.WriteProtected;
      }
    }
  }
}
