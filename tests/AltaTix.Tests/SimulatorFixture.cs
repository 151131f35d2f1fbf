using System.Net;
using System.Net.Sockets;
using System.Text;
using DeviceSimulator;

namespace AltaTix.Tests;

/// <summary>
/// Runs the 001 simulator on a free loopback port for one test class and sends it ASCII frames.
/// </summary>
public sealed class SimulatorFixture : IDisposable
{
    public IxlaViaSim Sim { get; } = new();
    private readonly Thread _Thread;

    public SimulatorFixture()
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        Sim.Port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        _Thread = new Thread(Sim.StartListener) { IsBackground = true };
        _Thread.Start();
        SpinWait.SpinUntil(() => Sim.Running, 5000);
    }

    /// <summary>Sends one frame ("{ 99" + command + checksum character + CR) and returns the reply.</summary>
    public string Send(string command, char checksum = '}')
    {
        using var client = new TcpClient { ReceiveTimeout = 5000 };
        client.Connect(IPAddress.Loopback, Sim.Port);
        var stream = client.GetStream();
        var tx = Encoding.ASCII.GetBytes("{ 99" + command + checksum + "\r");
        stream.Write(tx);
        var buffer = new byte[4096];
        int size = 0;
        do
        {
            size += stream.Read(buffer, size, buffer.Length - size);
        } while (buffer[size - 1] != '\r');
        return Encoding.UTF8.GetString(buffer, 0, size);
    }

    public void Dispose() => Sim.Stop();
}
