namespace AltaTix.Device
{
    public class HL1BaseTiming : DeviceTimingBase
    {
        public HL1BaseTiming()
        {
            ReceiveTimeout1 = 1500;
            ReceiveTimeout2 = 500;
            Retries = 0;
            RetryDelay = 20; // delay between retries in milliseconds
            MultipartDelay = 5; // milliseconds
            CloseDelay = 0; // no delay
        }
    }
}
