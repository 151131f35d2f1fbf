/*
 * Holds the timeout, retry and delay settings a device driver uses, with defaults set in the
 * constructor that subclasses override in their own constructors. Callers get adjusted copies
 * through MemberwiseClone, so changing a copy leaves the driver's own timing untouched. All
 * settings are ints, so the shallow copy shares no state.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class DeviceTimingBase : IDeviceTiming
    {
        public int ResourceTimeout { get; set; }
        public int ReceiveTimeout1 { get; set; }
        public int ReceiveTimeout2 { get; set; }
        public int Retries { get; set; }
        public int RetryDelay { get; set; }
        public int MultipartDelay { get; set; }
        public int CloseDelay { get; set; }
        /// <summary>
        /// In the base class the monitoring timeout equals ReceiveTimeout1, so GetMonitoringTiming
        /// only zeroes ResourceTimeout unless a subclass overrides this.
        /// </summary>
        public virtual int MonitoringTimeout => ReceiveTimeout1;
        public virtual int FirmwareUpdateTimeoutOffset => 0;

        public DeviceTimingBase()
        {
            ResourceTimeout = 1500;
            ReceiveTimeout1 = 500;
            ReceiveTimeout2 = 10;
            Retries = 0;
            RetryDelay = 20;
            MultipartDelay = 5;
            CloseDelay = 1000;
        }

        public IDeviceTiming GetMonitoringTiming()
        {
            // Gives a copy with ResourceTimeout set to 0 and the subclass's MonitoringTimeout as
            // ReceiveTimeout1; for NfcTiming that turns 20000 into 2000.
            IDeviceTiming timing = (IDeviceTiming)MemberwiseClone();
            timing.ResourceTimeout = 0;
            timing.ReceiveTimeout1 = timing.MonitoringTimeout;
            return timing;
        }

        public IDeviceTiming GetClone()
        {
            return (IDeviceTiming)MemberwiseClone();
        }

        public IDeviceTiming GetClone(int resourceTimeout)
        {
            IDeviceTiming timing = (IDeviceTiming)MemberwiseClone();
            timing.ResourceTimeout = resourceTimeout;
            return timing;
        }
    }
}
