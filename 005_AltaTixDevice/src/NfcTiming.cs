/*
 * NFC timing with a long 20000 ms default receive timeout and a shorter ShortReceiveTimeout for
 * monitoring. ResourceTimeout is ShortReceiveTimeout plus 1000, e.g. 2000 + 1000 = 3000.
 */
namespace AltaTix.Device
{
    public class NfcTiming : DeviceTimingBase
    {
        public virtual int ShortReceiveTimeout { get; set; } = 2000;
        public const int LongReceiveTimeout = 20000;
        public override int MonitoringTimeout => ShortReceiveTimeout;

        public NfcTiming()
        {
            // ShortReceiveTimeout is virtual, and a subclass's property initializer runs before
            // this constructor, so NfcTiming2L gets 3200 + 1000 = 4200 here.
            ResourceTimeout = ShortReceiveTimeout + 1000;
            ReceiveTimeout1 = LongReceiveTimeout;
            ReceiveTimeout2 = 10;
            Retries = 0;
            RetryDelay = 20;
            MultipartDelay = 20;
            CloseDelay = 0;
        }
    }
}
