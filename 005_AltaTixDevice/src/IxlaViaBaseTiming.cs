/*
 * IxlaVia timing that keeps the base 1500 resource timeout but uses a 200 second receive timeout,
 * no close delay and a 7000 firmware-update timeout offset.
 */
namespace AltaTix.Device
{
    public class IxlaViaBaseTiming : DeviceTimingBase
    {
        const int IxlaViaFirmwareTimeoutOffset = 7000;

        public override int FirmwareUpdateTimeoutOffset => IxlaViaFirmwareTimeoutOffset;

        public IxlaViaBaseTiming()
        {
            ReceiveTimeout1 = 500;
            ReceiveTimeout2 = 200;
            Retries = 0;
            RetryDelay = 20;
            MultipartDelay = 5;
            CloseDelay = 0;
        }
    }
}
