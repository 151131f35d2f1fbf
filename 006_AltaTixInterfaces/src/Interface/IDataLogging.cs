using AltaTix.Interfaces.Classes;

namespace AltaTix.Interfaces.Interface
{
    public interface IDataLogging
    {
        IDevice Driver { get; set; }
        /// <summary>
        /// can device delete data.
        /// </summary>
        bool CanDelete { get; }
        /// <summary>
        /// can device start logging
        /// </summary>
        bool CanStart { get; }
        /// <summary>
        /// can device stop logging
        /// </summary>
        bool CanStop { get; }
        /// <summary>
        /// Null if not supported or unknown
        /// </summary>
        bool? IsLogging { get; }
        /// <summary>
        /// is an alarm detected by the device.
        /// </summary>
        bool AlarmStatus { get; }
        /// <summary>
        /// Time difference between PC and logger device after downloaded the file.
        /// </summary>
        TimeSpan TimeDeviation { get; set; }
        /// <summary>
        /// battery status = voltage
        /// </summary>
        int Battery { get; set; }
        /// <summary>
        /// on download logg data
        /// </summary>
        List<LoggDataSet> LoggData { get; }
        /// <summary>
        /// Returns empty list, if LAN Logger is not able to Read list of files.
        /// </summary>
        List<LoggFile> LoggFiles { get; }
        /// <summary>
        /// Set the Index of the LoggingFile you want to download. If it is the first file, index should be set to 0.
        /// </summary>
        int SelectedLoggFile { get; set; }
        /// <summary>
        /// State desccription text including
        /// short status text after operation
        /// complete error text
        /// internal device states LAN: FW-Mode, Logging State 
        /// </summary>
        string Status { get; set; }

        event EventHandler<ProgressEventArgs> ProgressEvent;

        Task  ReadStatus();
        Task DeleteAsync();
        Task DownloadAsync();
        Task SetTimeAsync();
        Task StartAsync();
        Task StopAsync();
    }
}
