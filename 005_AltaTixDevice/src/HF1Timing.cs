namespace AltaTix.Device
{
    public class HF1Timing : DeviceTimingBase
    {
        public HF1Timing()
        {
            ReceiveTimeout1 = 1500;
            ReceiveTimeout2 = 500;
            Retries = 3;
            RetryDelay = 500; // delay between retries in milliseconds
            MultipartDelay = 5; // milliseconds
            CloseDelay = 0; // no delay
        }
    }
}
