/*
 * Base for data-logger drivers. Subclasses implement the status, time, download, delete, start and
 * stop operations, and this class holds their shared results and a progress timer. A subclass
 * calls StartTimer with the expected download duration in seconds. Every two seconds the timer
 * adds 2 to the elapsed count and raises ProgressEvent, until StopTimer halts it.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public abstract class LoggingBase : IDataLogging
    {
        public IDevice Driver { get; set; }

        public List<LoggDataSet> LoggData { get; protected set; } = new List<LoggDataSet>();
        public List<LoggFile> LoggFiles { get; protected set; } = new List<LoggFile>(8);

        /// <summary>
        /// Starts at -1 before any file index is selected.
        /// </summary>
        public int SelectedLoggFile { get; set; } = -1;

        public abstract Task ReadStatus();
        public abstract Task SetTimeAsync();
        public abstract Task DownloadAsync();
        public abstract Task DeleteAsync();
        public abstract Task StopAsync();
        public abstract Task StartAsync();
        public virtual bool CanStart => true;
        public virtual bool CanStop => true;
        public virtual bool CanDelete => true;
        public TimeSpan TimeDeviation { get; set; }
        public int Battery { get; set; }
        public bool AlarmStatus { get; protected set; }
        public bool? IsLogging { get; protected set; }
        public string Status { get; set; } = "";

        #region ProgressEvent

        private int _ElapsedTime;
        private int _DownloadTime;
        private System.Threading.Timer? _Timer;

        public event EventHandler<ProgressEventArgs>? ProgressEvent;

        protected void StartTimer(int downloadSeconds)
        {
            _DownloadTime = downloadSeconds;
            _ElapsedTime = 0;
            // The timer is created once and reused by later downloads.
            if (_Timer == null)
            {
                _Timer = new System.Threading.Timer(TimerElapsed);
            }
            // The first tick comes after 2000 ms and then every 2000 ms after that.
            _Timer.Change(2000, 2000);
        }

        protected void StopTimer()
        {
            if (_Timer != null)
            {
                // Passing -1 for both values suspends the timer without disposing it, so
                // StartTimer can restart it.
                _Timer.Change(-1, -1);
            }
        }

        private void TimerElapsed(object? state)
        {
            _ElapsedTime += 2;
            // The count is capped at the expected duration, so with 5 s the reports are 2, 4, 5, 5
            // and so on until StopTimer. Handlers run on the timer's thread-pool thread.
            if(_ElapsedTime > _DownloadTime)
            {
                _ElapsedTime = _DownloadTime;                
            }
            OnUpdateProgress(_ElapsedTime, _DownloadTime);
        }

        protected void OnUpdateProgress(int progress, int maxValue)
        {
            ProgressEvent?.Invoke(this, new ProgressEventArgs(progress, maxValue));
        }
        #endregion
    }
}
