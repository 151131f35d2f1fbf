/*
 * LAN variant of the RMS device: it switches to TCP with its own timing and reads measurements
 * into one adapter that is kept and reused across calls. The sync and async readers share this
 * lazily created adapter and store the read status on it. They stamp LastRead in UTC only on
 * success, so a failed read returns the older data together with the new status.
 */
using wDevicePortable;
using wDevicePortable.Driver.Measurement;
using wDevicePortable.Attributes;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Device.RMS
{
  public class RmsDeviceBaseLan : RmsDeviceBase
  {
    /// <summary>
    /// Null until the first measurement read, so MeasureData returns null before then.
    /// </summary>
    private RmsDeviceMeasureAdapter<MeasurementData_LanLogger> _MeasureData;

    public static new string DeviceName => "RmsDeviceBaseLan";
    public static new int Version => 0;
    public static new int FirmwareId => 0;
    public static new string PortTypes => "LAN";

    public override IMeasureData MeasureData => _MeasureData;

    public override string ProtocolName => "RoModbusTcpProtocol";

    public RmsDeviceBaseLan() : base()
    {
      Timing = new RmsLanDeviceTiming();
      PortType = InterfaceTyp.TCP;
    }

    public override IMeasureData ReadMeasureData()
    {
      if (_MeasureData == null)
        _MeasureData = new RmsDeviceMeasureAdapter<MeasurementData_LanLogger>(new MeasurementData_LanLogger(), "");

      _MeasureData.Status = Read(_MeasureData);
      if (_MeasureData.Status == "OK")
        _MeasureData.LastRead = DateTime.UtcNow;
      return _MeasureData;
    }

    public override async Task<IMeasureData> ReadMeasureDataAsync(IDeviceTiming timing)
    {
      if (_MeasureData == null)
        _MeasureData = new RmsDeviceMeasureAdapter<MeasurementData_LanLogger>(new MeasurementData_LanLogger(), "");

      _MeasureData.Status = await ReadAsync(_MeasureData, timing);
      if (_MeasureData.Status == "OK")
        _MeasureData.LastRead = DateTime.UtcNow;
      return _MeasureData;
    }
  }
}
