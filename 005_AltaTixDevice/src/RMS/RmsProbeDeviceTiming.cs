/*
 * Default timing for probes: receive timeout 500, no second timeout, no retries, and short retry
 * and multipart delays.
 */
namespace AltaTix.Device.RMS
{
    public class RmsProbeDeviceTiming : DeviceTimingBase
    {

        public RmsProbeDeviceTiming()
        {
            this.ReceiveTimeout1 = 500;
            this.ReceiveTimeout2 = 0;
            this.Retries = 0;
            this.RetryDelay = 20;
            this.MultipartDelay = 5;
            this.CloseDelay = 1000;
        }

    }
}
