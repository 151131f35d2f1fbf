using System.Diagnostics;
using System.Runtime.InteropServices;

namespace AltaTix.Tests;

/// <summary>
/// Puts a TCP device stand-in behind "USB" (the FTDI stand-in library reads FTD2XX_STANDIN)
/// or behind a serial port (socat bridges a pty, linked as /dev/ttyUSBn, to it).
/// </summary>
public static class PortStandIns
{
    [DllImport("libc", EntryPoint = "setenv")]
    private static extern int SetEnv(string name, string value, int overwrite);

    [DllImport("libc", EntryPoint = "unsetenv")]
    private static extern int UnsetEnv(string name);

    /// <summary>
    /// A USB read blocks a pool thread in the FTDI stand-in's FT_Read, while the in-process stand-ins
    /// need pool threads to answer within the drivers' timeouts: enough are reserved for all test classes.
    /// </summary>
    [System.Runtime.CompilerServices.ModuleInitializer]
    internal static void ReservePoolThreads() => ThreadPool.SetMinThreads(64, 64);

    /// <summary>The FTDI stand-in's adapter, by location id as USB.GetPortNames lists it.</summary>
    public const string UsbAddress = "4660";

    public static void SetUsbTarget(int? tcpPort)
    {
        if (tcpPort is null)
            UnsetEnv("FTD2XX_STANDIN");
        else
            SetEnv("FTD2XX_STANDIN", $"127.0.0.1:{tcpPort}", 1);
    }

    /// <summary>Starts socat with a pty linked as <paramref name="link"/>, bridged to the TCP port.</summary>
    public static Process StartSerial(string link, int tcpPort)
    {
        var socat = Process.Start("socat", $"PTY,link={link},raw,echo=0 TCP:127.0.0.1:{tcpPort}")!;
        SpinWait.SpinUntil(() => File.Exists(link), 5000);
        return socat;
    }

    public static void StopSerial(Process socat, string link)
    {
        socat.Kill();
        socat.WaitForExit();
        File.Delete(link);
    }
}
