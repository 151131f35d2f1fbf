/*
 * IxlaVia timing with doubled receive timeouts, 1000 and 400, compared with IxlaViaBaseTiming, a
 * 30 retry delay and the same 7000 firmware offset.
 */
namespace AltaTix.Device
{
    public class IxlaViaTiming2L : DeviceTimingBase
    {
        const int IxlaViaFirmwareTimeoutOffset = 7000;

        public override int FirmwareUpdateTimeoutOffset => IxlaViaFirmwareTimeoutOffset;

        public IxlaViaTiming2L()
        {
            ReceiveTimeout1 = 1000;
            ReceiveTimeout2 = 400;
            Retries = 0;
            RetryDelay = 30;
            MultipartDelay = 5;
            CloseDelay = 0;
        }
    }
}
