/*
 * Sets the LDP driver's receive timeouts, turns retries off and sets short retry, multipart and
 * close delays.
 */
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class LdpDeviceTiming : DeviceTimingBase
    {
        public LdpDeviceTiming()
        {
            ReceiveTimeout1 = 800;
            ReceiveTimeout2 = 500;
            Retries = 0;
            RetryDelay = 20;
            MultipartDelay = 5;
            CloseDelay = 0;
        }
    }
}
