/*
 * Shared logging logic for the CL11-family loggers: clock status, setting the time, and
 * downloading the log. DownloadAsync reads CL11LoggSettings for the record count, locks the port
 * and sends CL11Loggfile. It then reads fixed-size blocks of up to 20 records each and passes
 * every block to the subclass's ParseEntry. ParseEntry appends to the three data sets, which are
 * added to LoggData only after the loop ends. Subclasses provide ReadBlockSize and ParseEntry.
 * Start, stop and delete throw NotSupportedException unless a subclass overrides them.
 */
using AzDevice;
using AzDevice.CL11;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.IO;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    public abstract class Cx11LoggingBase : LoggingBase
    {
        public override bool CanDelete => false;
        public override bool CanStart => false;
        public override bool CanStop => false;
        /// <summary>
        /// Read again by every download for the record count; CL11Logging also reads and writes it
        /// to start logging.
        /// </summary>
        protected CL11LoggSettings LogSettings { get; set; }
        protected IReadWriteable Properties { get; set; }
        /// <summary>
        /// Subclasses override this with their block length, which is both the number of bytes read
        /// per port call and the length ParseEntry accepts.
        /// </summary>
        protected virtual int ReadBlockSize { get; }
        /// <summary>
        /// Filled by ParseEntry and replaced with fresh sets by InitLoggData at the start of each
        /// download.
        /// </summary>
        protected LoggDataSet _TempData;
        protected LoggDataSet _HumiData;
        protected LoggDataSet _Co2Data;


        public Cx11LoggingBase() : base()
        {
            Init();
        }

        public Cx11LoggingBase(IDevice driver) : base()
        {
            Driver = driver;
            Init();
        }

        private void Init()
        {
            LogSettings = new CL11LoggSettings();
        }

        public override async Task ReadStatus()
        {
            var readable = new CL11TimeSettings();
            Status = await Driver.ReadAsync(readable);
            if (Status == "OK")
            {
                // Positive when the device clock is ahead: a device reading 12:00:05 against a
                // local 12:00:00 gives +5 s.
                TimeDeviation = readable.DeviceTime - DateTime.Now;
                Battery = -1;
            }
        }

        public async override Task SetTimeAsync()
        {
            var writeable = new CL11TimeSettings();
            // After a successful write, ReadStatus reads the clock again so TimeDeviation reflects
            // the new time.
            Status = await Driver.WriteAsync(writeable);
            if (Status == "OK")
            {
                await ReadStatus();
            }
        }

        public async override Task StartAsync()
        {
            throw new NotSupportedException();
        }

        public override async Task StopAsync()
        {
            throw new NotSupportedException();
        }

        public override async Task DeleteAsync()
        {
            throw new NotSupportedException();
        }

        public async override Task DownloadAsync()
        {
            // Clearing first means a download that fails at any later point leaves LoggData empty.
            InitLoggData();

            var driver = Driver;
            Status = await driver.ReadAsync(LogSettings);
            if (Status != "OK")
            {
                // A failed settings read or an empty log throws ApplicationException, while
                // failures during the transfer below only set Status.
                throw new ApplicationException(Status);
            }

            if (LogSettings.RecordCount == 0)
            {
                throw new ApplicationException("LoggfileEmpty");
            }

            CL11Loggfile startObj = new CL11Loggfile();
            var portName = driver.PortDriver.PortName;
            // The port stays locked for the whole transfer; the finally block closes it and
            // releases the lock on every exit path.
            if (await driver.Lock.RequestResourceAsync(portName, driver.Timing.ResourceTimeout))
            {
                try
                {
                    await ((AzProtocol)driver.Protocol).TransmitAsync(startObj);
                    if (Status == "OK")
                    {
                        // One block per 20 records, rounded up: 45 records give Math.Ceiling(2.25)
                        // = 3 blocks.
                        var partCount = (int)Math.Ceiling(LogSettings.RecordCount / 20.0);
                        var recordCount = LogSettings.RecordCount;
                        var progressCount = 0;

                        // Each pass reads one block and subtracts 20; for 45 records the remaining
                        // counts are 45, 25 and 5, so there are three reads and the last one
                        // decodes 5 entries.
                        while (recordCount > 0)
                        {
                            var portData = await driver.PortDriver.ReadAsync(ReadBlockSize);
                            ParseEntry(portData, recordCount);
                            recordCount -= 20;
                            // The post-increment reports on passes 1, 11, 21 and so on with
                            // progress values 1, 11, 21; the call after the loop always reports
                            // completion.
                            if (progressCount++ % 10 == 0)
                            {
                                OnUpdateProgress(progressCount, partCount);
                            }
                            
                        }
                        OnUpdateProgress(partCount, partCount);
                        // The series are added only after every block has been parsed, so an
                        // exception part way through adds nothing.
                        LoggData.Add(_HumiData);
                        LoggData.Add(_TempData);
                        LoggData.Add(_Co2Data);
                    }
                }
                catch (Exception ex)
                {
                    // Transfer errors are turned into Status text and not rethrown.
                    Status = "Error " + ex.Message;
                }
                finally
                {
                    driver.PortDriver.Close(0);
                    driver.Lock.ReleaseResource(portName);
                }
            }
            else
            {
                // Reached when the lock is not obtained within the driver's ResourceTimeout.
                Status = $"Error {(int)ErrorCode.ResourceLocked}: Resource {driver.PortDriver.Address} not available";
            }
        }

        private void InitLoggData()
        {
            LoggData.Clear();
            _TempData = new LoggDataSet() { Parameter = MeasurePointType.Temp };
            _HumiData = new LoggDataSet() { Parameter = MeasurePointType.Humi };
            _Co2Data = new LoggDataSet() { Parameter = MeasurePointType.CO2 };
        }

        /// <summary>
        /// part is one block read from the port, and count is the number of records still expected,
        /// which may exceed 20.
        /// </summary>
        protected abstract void ParseEntry(MemoryStream part, int count);

    }
}
