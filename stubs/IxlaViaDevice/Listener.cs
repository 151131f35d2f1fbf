// Loopback TCP listener of the ASCII device stand-in: every frame up to CR is answered by the device.
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace IxlaViaDevice;

public sealed class Listener : IDisposable
{
    private readonly TcpListener _Listener;
    private readonly Func<string, byte[]> _Handle;

    public int Port => ((IPEndPoint)_Listener.LocalEndpoint).Port;

    public Listener(Func<string, byte[]> handle, int port = 0)
    {
        _Handle = handle;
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
        var stream = client.GetStream();
        var frame = new List<byte>();
        var buffer = new byte[4096];
        try
        {
            int size;
            while ((size = await stream.ReadAsync(buffer)) > 0)
            {
                for (int i = 0; i < size; i++)
                {
                    frame.Add(buffer[i]);
                    if (buffer[i] != '\r')
                        continue;
                    byte[] reply;
                    lock (_Handle)
                        reply = _Handle(Encoding.UTF8.GetString(frame.ToArray()));
                    frame.Clear();
                    await stream.WriteAsync(reply);
                }
            }
        }
        catch (IOException)
        {
        }
    }

    public void Dispose() => _Listener.Stop();
}
