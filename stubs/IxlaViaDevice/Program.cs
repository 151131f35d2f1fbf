// Starts the ASCII device stand-in on 127.0.0.1.
// Usage: IxlaViaDevice --port 13100 --id H --type 52 --serial 1234567 --version V1.4-2 --name HF52
//        [--family crp5|ldp] [--probes 2] [--hcc-probes 2] [--pressure 12.5] [--block "004;22.10;°C;0;=;PT100;"]
using System.Globalization;
using IxlaViaDevice;

var options = new Dictionary<string, List<string>>();
for (int i = 0; i + 1 < args.Length; i += 2)
{
    if (!options.TryGetValue(args[i], out var values))
        options[args[i]] = values = [];
    values.Add(args[i + 1]);
}
string Option(string name, string fallback) => options.TryGetValue(name, out var v) ? v[^1] : fallback;

AsciiDevice device = Option("--family", "") switch
{
    "crp5" => new Crp5Device(),
    "ldp" => new LowDpDevice(),
    _ => new AsciiDevice(),
};
device.IdChar = Option("--id", "F")[0];
device.Type = int.Parse(Option("--type", "19"));
device.Serial = int.Parse(Option("--serial", "1234567"));
device.Version = Option("--version", "V1.4-2");
device.Name = Option("--name", "DEVICE");
if (options.ContainsKey("--pressure"))
    device.Pressure = float.Parse(Option("--pressure", "0"), CultureInfo.InvariantCulture);
for (int i = 1; i < int.Parse(Option("--probes", "1")); i++)
    device.Probes.Add(new Probe());
for (int i = 0; i < int.Parse(Option("--hcc-probes", "0")); i++)
    device.HccProbes.Add(new AsciiDevice { Serial = device.Serial + i + 1, Name = "HC2-S" });
device.ExtraBlocks.AddRange(options.GetValueOrDefault("--block") ?? []);

using var listener = new Listener(device.HandleBytes, int.Parse(Option("--port", "13100")));
Console.WriteLine($"{device.Name} ({device.IdChar}{device.Type}, serial {device.Serial}) on 127.0.0.1:{listener.Port}; Ctrl+C ends");
var done = new ManualResetEventSlim();
Console.CancelKeyPress += (_, e) => { e.Cancel = true; done.Set(); };
done.Wait();
