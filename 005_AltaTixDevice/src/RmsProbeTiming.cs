/*
 * Timing for RMS probes: ReceiveTimeout1 is 500, and ReceiveTimeout2 and Retries are both 0.
 */
namespace AltaTix.Device
{
	public class RmsProbeTiming : DeviceTimingBase
	{
		public RmsProbeTiming()
		{
			ReceiveTimeout1 = 500;
			ReceiveTimeout2 = 0;
			Retries = 0;
			RetryDelay = 20;
			MultipartDelay = 5;
			CloseDelay = 1000;
		}
	}
}
