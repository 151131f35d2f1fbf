/*
 * Platform abstraction that reports which operating system is running. It also supplies report,
 * database and log file names and the version text, opens browsers, links and files, asks for
 * storage write permission, and restarts or exits the application.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IDevicePlatformService
    {
        bool IsAndroid { get; }
        bool IsIOS { get; }
        bool IsWindows { get; }
        bool IsMobile { get; }

        string GetReportPath();
        string GetDataBaseName();
        string GetLogfileName();
        string GetAppVersion(string versionAddendumLong); // das angehängte Zeichen entstammt OemVersions.json!
        Task OpenBrowserAsync(string url);
        Task OpenLinkAsync(string url);
        bool AddAwContact(DateOnly today, string awCode);
        string AddAwCompany(TimeOnly timeStamp, string awCode);
        Task<Stream> OpenFile();
        Task<bool> RequestStorageWritePermission();
        void RestartApplication();
        void ExitApplication();
    }
}
