// Loopback TCP listeners of the device stand-ins: a base that accepts the connections and serves
// each on its own, and the ASCII device stand-in's listener, which answers every frame up to CR.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace IxlaViaDevice;

public abstract class LoopbackListener : IDisposable
{
    private readonly TcpListener _Listener;

    public int Port => ((IPEndPoint)_Listener.LocalEndpoint).Port;

    protected LoopbackListener(int port)
    {
        _Listener = new TcpListener(IPAddress.Loopback, port);
        _Listener.Start();
        _ = AcceptAsync();
    }

    private async Task AcceptAsync()
    {
        while (true)
        {
            TcpClient client;
            try
            {
                client = await _Listener.AcceptTcpClientAsync();
            }
            catch (Exception)
            {
                return;
            }
            _ = ServeAsync(client);
        }
    }

    private async Task ServeAsync(TcpClient client)
    {
        using var _ = client;
        try
        {
            await Serve(client.GetStream());
        }
        catch (Exception e) when (e is IOException or EndOfStreamException)
        {
        }
    }

    /// <summary>Serves one connection until it closes.</summary>
    protected abstract Task Serve(NetworkStream stream);

    public void Dispose() => _Listener.Stop();
}

public sealed class Listener(Func<string, byte[]> handle, int port = 0) : LoopbackListener(port)
{
    protected override async Task Serve(NetworkStream stream)
    {
        var frame = new List<byte>();
        var buffer = new byte[4096];
        int size;
        while ((size = await stream.ReadAsync(buffer)) > 0)
        {
            for (int i = 0; i < size; i++)
            {
                frame.Add(buffer[i]);
                if (buffer[i] != '\r')
                    continue;
                byte[] reply;
                lock (handle)
                    reply = handle(Encoding.Latin1.GetString(frame.ToArray()));
                frame.Clear();
                await stream.WriteAsync(reply);
            }
        }
    }
}
