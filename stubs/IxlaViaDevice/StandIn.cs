// What the device stand-ins share: the instruments' clock epoch (2000-01-01), and the command line
// of each stand-in program ("--name value" options, "--name" switches) with its wait for Ctrl+C.
namespace IxlaViaDevice;

public static class StandIn
{
    public static readonly DateTime Epoch2000 = new(2000, 1, 1);

    /// <summary>Seconds since 2000-01-01.</summary>
    public static uint Seconds(DateTime time) => (uint)(time - Epoch2000).TotalSeconds;

    /// <summary>The value after each <paramref name="name"/> on the command line, in order.</summary>
    public static List<string> Options(string[] args, string name) =>
        Enumerable.Range(0, Math.Max(args.Length - 1, 0)).Where(i => args[i] == name).Select(i => args[i + 1]).ToList();

    /// <summary>The value after the last <paramref name="name"/>, or <paramref name="fallback"/>.</summary>
    public static string Option(string[] args, string name, string fallback) => Options(args, name).LastOrDefault() ?? fallback;

    /// <summary>Says what runs where and waits for Ctrl+C.</summary>
    public static void RunUntilCtrlC(string what)
    {
        Console.WriteLine(what + "; Ctrl+C ends");
        var done = new ManualResetEventSlim();
        Console.CancelKeyPress += (_, e) => { e.Cancel = true; done.Set(); };
        done.Wait();
    }
}
