/*
 * Sets the LAN timing for RMS devices: a single receive timeout, no retries, and short delays
 * between parts and before closing.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.RMS
{
  public class RmsLanDeviceTiming : DeviceTimingBase
  {
    public RmsLanDeviceTiming() : base()
    {
      ReceiveTimeout1 = 800;
      ReceiveTimeout2 = 0;
      Retries = 0;
      RetryDelay = 20;
      MultipartDelay = 5;
      CloseDelay = 1000;
    }
  }
}
