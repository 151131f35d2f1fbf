/*
 * Reads a logger's state over the driver as a chain: device status, log configuration, log
 * settings, capture names, then the status of eight log slots and eight batch slots. Each step
 * runs only if the one before left Status as "OK". The chain fills LoggFiles, with log slots at
 * indexes 0–7 and batches at 8–15. SelectedLoggFile then picks the entry that delete, start, stop
 * and download act on, and a batch's device index is the list index minus 8. The request objects
 * kept in fields are reused between calls, so ReadStatus must run before the other operations.
 */
using System;


using System.Linq;
using System.Threading.Tasks;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HP32Logging : LoggingBase
    {
        #region Public Constructors

        public HP32Logging()
        {

        }

        /// <summary>
        /// The parameterless constructor does not set Driver, which every read and write below
        /// uses.
        /// </summary>
        public HP32Logging(IDevice driver)
        {
            Driver = driver;
        }
        #endregion Public Constructors

        #region Public Methods

        /// <summary>
        /// Each step overwrites Status, so after a failure Status holds the failing step's result
        /// and later steps are skipped.
        /// </summary>
        public override async Task ReadStatus()
        {
            IxlaVia.HP32.DeviceStatusInfo status = new IxlaVia.HP32.DeviceStatusInfo();
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceStatusInfo> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceStatusInfo>(status);
            Status = await Driver.ReadAsync(adapter);
            if (Status == "OK")
            {
                // Positive when the device clock is ahead; a device time of 12:00:05 against a
                // local 12:00:00 gives +5 seconds.
                TimeDeviation = status.Time - DateTime.Now;
                // "85%" becomes 85; int.Parse throws if what remains is not a number.
                Battery = int.Parse(status.Battery.Replace("%", ""));
                await ReadLoggStatus();
            }
        }

        private async Task ReadLoggStatus()
        {
            // Kept in a field so StartAsync and StopAsync can write back this same configuration
            // with only some members changed.
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogConfig> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogConfig>(_LogStatus);
            Status = await Driver.ReadAsync(adapter);
            if (Status == "OK")
            {
                IsLogging = _LogStatus.LoggingEnabled;
                await ReadLoggSettings();
            }
        }

        private async Task ReadLoggSettings()
        {
            // The settings are kept for GetInterval; nothing else is read from them here.
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogSettings> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogSettings>(_LogSettings);
            Status = await Driver.ReadAsync(adapter);
            if (Status == "OK")
            {
                await ReadLoggFileNames();
            }
        }

        private async Task ReadLoggFileNames()
        {
            // The names serve both log slots and batch slots.
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogCaptureNames> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogCaptureNames>(_LoggFileNames);
            Status = await Driver.ReadAsync(adapter);
            if (Status == "OK")
            {
                // Order matters: ReadLoggFileStatus clears LoggFiles, so batches are appended
                // after it or they would be wiped.
                await ReadLoggFileStatus();
                await ReadBatchStatus();
            }
        }

        private async Task ReadLoggFileStatus()
        {
            LoggFiles.Clear();
            // Eight log slots, 0–7; a slot whose read fails is skipped and the loop goes on.
            for (int i = 0; i < 8; i++)
            {
                await ReadFileStatus(i);
                if (Status == "OK")
                {
                    LoggFile loggFile = new LoggFile()
                    {
                        Index = i,
                        Name = _LoggFileNames.GetLogName(i),
                        Size = _FileStatus.LogFileVolume,
                        StartTime = _FileStatus.LogFileStartTime
                    };
                    // A slot is listed if it has a name or data. SelectedLoggFile ends on the
                    // highest listed slot, so data in slots 0 and 3 selects 3. If no slot is
                    // listed, the selection is unchanged.
                    if (!String.IsNullOrEmpty(loggFile.Name) || loggFile.Size > 0)
                    {
                        LoggFiles.Add(loggFile);
                        SelectedLoggFile = i;
                    }
                }
            }
        }
        private async Task ReadBatchStatus()
        {
            // Only batches with data are listed, at indexes 8–15; the selection is not changed
            // here.
            for (int i = 0; i < 8; i++)
            {
                await ReadBatchStatus(i);
                if (Status == "OK")
                {
                    if (_BatchStatus.BatchVolume > 0)
                    {
                        LoggFile loggFile = new LoggFile()
                        {
                            Index = i + 8,
                            Name = _LoggFileNames.GetBatchName(i),
                            Size = _BatchStatus.BatchVolume
                        };
                        LoggFiles.Add(loggFile);
                    }
                }
            }
        }


        private async Task ReadFileStatus(int fileIndex)
        {
            // The index goes on the shared field before the read so the request targets that slot.
            // The field is overwritten by each call, so callers copy values out at once.
            _FileStatus.LogFileIndex = fileIndex;
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogFileStatusInfo> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogFileStatusInfo>(_FileStatus);
            Status = await Driver.ReadAsync(adapter);
        }

        private async Task ReadBatchStatus(int fileIndex)
        {
            _BatchStatus.BatchIndex = fileIndex;
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceBatchStatusInfo> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceBatchStatusInfo>(_BatchStatus);
            Status = await Driver.ReadAsync(adapter);
        }

        public override async Task SetTimeAsync()
        {
            // The time object is sent as constructed, with no members set here.
            IxlaVia.HP32.DeviceTimeInfo time = new IxlaVia.HP32.DeviceTimeInfo() { };
            IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceTimeInfo> adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceTimeInfo>(time);
            Status = await Driver.WriteAsync(adapter);
            if (Status == "OK")
            {
                // On success the deviation is zeroed locally without re-reading the device clock.
                TimeDeviation = new TimeSpan();
            }
        }

        public override async Task DeleteAsync()
        {
            // A negative value means nothing is selected; 0–7 is a log slot, and 8 and above is a
            // batch.
            if (SelectedLoggFile < 0)
            {
                return;
            }
            if (SelectedLoggFile < 8)
            {
                await DeleteFileAsync();
            }
            else
            {
                await DeleteBatchAsync();
            }
            if (Status == "OK")
            {
                // The local size is zeroed, so DownloadAsync then skips this entry.
                ClearLoggFile();
            }
        }

        public async Task DeleteFileAsync()
        {
            IxlaVia.HP32.DeviceDeleteLogFile delLogFile = new IxlaVia.HP32.DeviceDeleteLogFile() { LogFileIndex = (uint)SelectedLoggFile };
            IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceDeleteLogFile> adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceDeleteLogFile>(delLogFile);
            Status = await Driver.WriteAsync(adapter);
        }
        public async Task DeleteBatchAsync()
        {
            // A selection of 10 deletes batch 2.
            IxlaVia.HP32.DeviceDeleteBatch delLogFile = new IxlaVia.HP32.DeviceDeleteBatch() { BatchIndex = (uint)(SelectedLoggFile-8) };
            IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceDeleteBatch> adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceDeleteBatch>(delLogFile);
            Status = await Driver.WriteAsync(adapter);
        }
        public override async Task StartAsync()
        {
            // Only log slots 0–7 can be started, and not while logging is on.
            if (SelectedLoggFile < 0)
            {
                return;
            }
            if (SelectedLoggFile > 7)
            {
                return;
            }
            if (IsLogging == true)
            {
                return;
            }
            // The Status left by the previous call gates the write, so after any failed operation
            // start does nothing.
            if (Status == "OK")
            {
                _LogStatus.LoggingEnabled = true;
                // The interval comes from the stored settings, in seconds.
                _LogStatus.LoggingInterval = GetInterval();
                _LogStatus.LoggingFileIndex = SelectedLoggFile;
                IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceLogConfig> adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceLogConfig>(_LogStatus);
                Status = await Driver.WriteAsync(adapter);
                if (Status == "OK")
                {
                    IsLogging = true;
                    ClearLoggFile();
                }
            }
        }

        public override async Task StopAsync()
        {
            if (SelectedLoggFile < 0)
            {
                return;
            }
            if (SelectedLoggFile > 7)
            {
                return;
            }
            if (IsLogging == false)
            {
                return;
            }
            // Only the enabled flag changes; the interval and file index stay as last read or
            // started.
            _LogStatus.LoggingEnabled = false;
            IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceLogConfig> adapter = new IxlaViaWriteOnlyAdapter<IxlaVia.HP32.DeviceLogConfig>(_LogStatus);
            Status = await Driver.WriteAsync(adapter);
            if (Status == "OK")
            {
                IsLogging = false;
                // Re-reads only the log slots. This rebuilds LoggFiles without batch entries and
                // may move SelectedLoggFile to the highest listed slot.
                await ReadLoggFileStatus();
            }
        }

        public override async Task DownloadAsync()
        {
            if (SelectedLoggFile < 0)
            {
                return;
            }
            // A size of 0, or no list entry for the selection, means nothing to download.
            if (GetLoggFileSize() == 0)
            {
                return;
            }
            if (SelectedLoggFile < 8)
            {
                await DownloadLogAsync();
            }
            else
            {
                await DownloadBatchAsync();
            }
        }

        public async Task DownloadLogAsync()
        {
            IxlaVia.HP32.DeviceLogFile logfile = new IxlaVia.HP32.DeviceLogFile();
            logfile.LogFileIndex = (uint)SelectedLoggFile;
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogFile> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceLogFile>(logfile);
            // The timer length depends on the file size; batch downloads use no timer.
            InitTimer();
            Status = await Driver.ReadAsync(adapter);
            StopTimer();
            if (Status == "OK")
            {
                LoggData.Clear();
                // Each entry yields one point in each set at the same time: Value1 for humidity
                // and Value2 for temperature.
                LoggDataSet set1 = new LoggDataSet() { Parameter = MeasurePointType.Humi };
                LoggDataSet set2 = new LoggDataSet() { Parameter = MeasurePointType.Temp };
                foreach (IxlaVia.HP32.LogFileEntry e in logfile.LogFileEntries)
                {
                    set1.Values.Add(new DateValue() { Date = e.Time, Value = e.Value1 });
                    set2.Values.Add(new DateValue() { Date = e.Time, Value = e.Value2 });
                }
                LoggData.Add(set1);
                LoggData.Add(set2);
            }
        }

        public async Task DownloadBatchAsync()
        {
            IxlaVia.HP32.DeviceBatch logfile = new IxlaVia.HP32.DeviceBatch();
            logfile.BatchIndex = SelectedLoggFile-8;
            IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceBatch> adapter = new IxlaViaReadOnlyAdapter<IxlaVia.HP32.DeviceBatch>(logfile);
            Status = await Driver.ReadAsync(adapter);
            if (Status == "OK")
            {
                LoggData.Clear();
                LoggDataSet set1 = new LoggDataSet() { Parameter = MeasurePointType.Humi };
                LoggDataSet set2 = new LoggDataSet() { Parameter = MeasurePointType.Temp };
                foreach (IxlaVia.HP32.BatchEntry e in logfile.BatchEntries)
                {
                    set1.Values.Add(new DateValue() { Date = e.Time, Value = e.Value1 });
                    set2.Values.Add(new DateValue() { Date = e.Time, Value = e.Value2 });
                }
                LoggData.Add(set1);
                LoggData.Add(set2);
            }
        }

        private void InitTimer()
        {
            // Size 1000 gives 30, and size 1001 gives 30.03, rounded up to 31.
            int timerDuration = Convert.ToInt32(Math.Ceiling(GetLoggFileSize() * 0.030));
            StartTimer(timerDuration);
        }

        private int GetInterval()
        {
            // 30 s, 5 min and 1 h give 30 + 300 + 3600 = 3930.
            int result = _LogSettings.LogIntervalSecond +
                _LogSettings.LogIntervalMinute * 60 +
                _LogSettings.LogIntervalHour * 3600;
            return result;
        }

        private void ClearLoggFile()
        {
            // If no entry matches the selection, nothing changes.
            var result = GetLoggFile();
            if (result != null)
            {
                result.Size = 0;
            }
        }

        private LoggFile GetLoggFile()
        {
            var LoggFile = LoggFiles
                .Where(x => x.Index == SelectedLoggFile)
                .FirstOrDefault();
            return LoggFile;
        }


        private Int32 GetLoggFileSize()
        {
            // FirstOrDefault over int yields 0 when no entry matches, so a missing file and an
            // empty one look the same.
            Int32 result = LoggFiles
                .Where(x => x.Index == SelectedLoggFile)
                .Select(x => x.Size)
                .FirstOrDefault();
            return result;
        }
        #endregion Public Methods
        #region Data Members
        /// <summary>
        /// Request objects reused across calls; each read overwrites their contents.
        /// </summary>
        private IxlaVia.HP32.DeviceLogConfig _LogStatus = new IxlaVia.HP32.DeviceLogConfig();
        private IxlaVia.HP32.DeviceLogSettings _LogSettings = new IxlaVia.HP32.DeviceLogSettings();
        private IxlaVia.HP32.DeviceLogFileStatusInfo _FileStatus = new IxlaVia.HP32.DeviceLogFileStatusInfo();
        private IxlaVia.HP32.DeviceBatchStatusInfo _BatchStatus = new IxlaVia.HP32.DeviceBatchStatusInfo();
        private IxlaVia.HP32.DeviceLogCaptureNames _LoggFileNames = new IxlaVia.HP32.DeviceLogCaptureNames();
        #endregion Fields
    }
}
