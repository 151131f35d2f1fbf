// Starts the HG2 stand-in on 127.0.0.1; point the HG2 driver at 127.0.0.1:<port>.
// Usage: Hg2Device --port 13500
using Hg2Device;
using IxlaViaDevice;

using var listener = new Hg2Listener(new Hg2(), int.Parse(StandIn.Option(args, "--port", "13500")));
StandIn.RunUntilCtrlC($"HG2 on 127.0.0.1:{listener.Port}");
