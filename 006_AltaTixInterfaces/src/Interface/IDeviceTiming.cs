namespace AltaTix.Interfaces.Interface
{
    public interface IDeviceTiming
    {
        /// <summary>
        /// Waittime to acquire exclusive access of a single or multiple RF868 Ports
        /// </summary>
        int ResourceTimeout { get; set; }        // Resource Timeout
        /// <summary>
        /// Waittime For Response of device
        /// for ReadDevice SHT1 +
        /// </summary>
        int ReceiveTimeout1 { get; set; }       // Receive Timeout (ms)
        /// <summary>
        /// for normal devices = ReceiveTimeout1
        /// for radio devices = much shorter than ReceiveTimout1
        /// </summary>
        int ReceiveTimeout2 { get; set; }       // Receive Timeout before command switch (ms)
        int Retries { get; set; }           // Retry count
        int RetryDelay { get; set; }        // Sleep(ms) after Retry (ms)
        int MultipartDelay { get; set; }         // Sleep (ms) between Multipart headers
        int CloseDelay { get; set; }             // Delay before close Port
        /// <summary>
        /// 2x Timeout
        /// </summary>
        int MonitoringTimeout { get; }
        /// <summary>
        /// time for reset, flash WDT, e.g. for flash erase and program
        /// </summary>
        int FirmwareUpdateTimeoutOffset { get; }

        IDeviceTiming GetMonitoringTiming();
        IDeviceTiming GetClone();
        IDeviceTiming GetClone(int resourceTimeout);
    }
}
