/*
 * Sets the HG2 timing profile, overriding the base defaults: ReceiveTimeout1 800, ReceiveTimeout2
 * 100, no retries and no close delay.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices
{
    public class Hg2Timing : DeviceTimingBase
    {
        public Hg2Timing() : base()
        {
            this.ReceiveTimeout1 = 800;
            this.ReceiveTimeout2 = 100;
            this.Retries = 0;
            this.RetryDelay = 20;
            this.MultipartDelay = 5;
            this.CloseDelay = 0;
        }
    }
}
