// Starts the ASCII device stand-in on 127.0.0.1.
// Usage: IxlaViaDevice --port 13100 --id H --type 52 --serial 1234567 --version V1.4-2 --name HF52
//        [--family crp5|ldp|hl20|hp32|dralarix|bl1d] [--probes 2] [--hcc-probes 2] [--pressure 12.5]
//        [--block "004;22.10;°C;0;=;PT100;"]
using System.Globalization;
using IxlaViaDevice;

string Option(string name, string fallback) => StandIn.Option(args, name, fallback);

AsciiDevice device = Option("--family", "") switch
{
    "crp5" => new Crp5Device(),
    "ldp" => new LowDpDevice(),
    "hl20" => new Hl20Device(),
    "hp32" => new Hp32Device(),
    "dralarix" => new DralaRixDevice(),
    "bl1d" => new Bl1dDevice(),
    _ => new AsciiDevice(),
};
device.IdChar = Option("--id", "F")[0];
device.Type = int.Parse(Option("--type", "19"));
device.Serial = int.Parse(Option("--serial", "1234567"));
device.Version = Option("--version", "V1.4-2");
device.Name = Option("--name", "DEVICE");
if (args.Contains("--pressure"))
    device.Pressure = float.Parse(Option("--pressure", "0"), CultureInfo.InvariantCulture);
for (int i = 1; i < int.Parse(Option("--probes", "1")); i++)
    device.Probes.Add(new Probe());
for (int i = 0; i < int.Parse(Option("--hcc-probes", "0")); i++)
    device.HccProbes.Add(new AsciiDevice { Serial = device.Serial + i + 1, Name = "HC2-S" });
device.ExtraBlocks.AddRange(StandIn.Options(args, "--block"));

using var listener = new Listener(device.HandleBytes, int.Parse(Option("--port", "13100")));
StandIn.RunUntilCtrlC($"{device.Name} ({device.IdChar}{device.Type}, serial {device.Serial}) on 127.0.0.1:{listener.Port}");
