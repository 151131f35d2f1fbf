// Starts the HG2 stand-in on 127.0.0.1; point the HG2 driver at 127.0.0.1:<port>.
// Usage: Hg2Device --port 13500
using Hg2Device;

var options = args.ToList();
var port = options.IndexOf("--port") is int i and >= 0 && i + 1 < options.Count ? int.Parse(options[i + 1]) : 13500;
using var listener = new Hg2Listener(new Hg2(), port);
Console.WriteLine($"HG2 on 127.0.0.1:{listener.Port}; Ctrl+C ends");
var done = new ManualResetEventSlim();
Console.CancelKeyPress += (_, e) => { e.Cancel = true; done.Set(); };
done.Wait();
