/*
 * Runs the simulator listener, on the port from the first argument if one is given; Ctrl+C stops
 * it.
 */
using DeviceSimulator;

var sim = new IxlaViaSim();
if (args.Length > 0)
    sim.Port = int.Parse(args[0]);
Console.CancelKeyPress += (_, e) =>
{
    e.Cancel = true;
    sim.Stop();
};
sim.StartListener();
