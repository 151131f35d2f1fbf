// Stand-in for an HG2 humidity generator on a loopback TCP port: it answers the text requests of
// the HG2 protocol ("Name?" … ending in CR LF) with a line ending in CR, and keeps the set points
// and control switches written to it ("TempSP=21.5"). It is a test device, not a rebuilt one.
using System.Net.Sockets;
using System.Text;

namespace Hg2Device;

public class Hg2
{
    public Dictionary<string, string> Values { get; } = new()
    {
        ["Name"] = "HG2-S",
        ["Version"] = "V1.3-2",
        ["ControllerSerial"] = "61234567",
        ["HC2Serial"] = "61000009",
        ["TempRef"] = "23.40",
        ["RHRef"] = "45.10",
        ["TempSP"] = "23.0",
        ["RHSP"] = "45.0",
        ["TempControl"] = "1",
        ["RHControl"] = "1",
    };
    /// <summary>Requests that get no answer, to try what the driver does then.</summary>
    public HashSet<string> Silent { get; } = [];

    public string? Handle(string request)
    {
        if (request.EndsWith('?'))
        {
            var name = request[..^1];
            return Silent.Contains(name) ? null : Values.GetValueOrDefault(name, "ERR") + "\r";
        }
        var set = request.Split('=', 2);
        if (set.Length == 2 && Values.ContainsKey(set[0]))
        {
            Values[set[0]] = set[1];
            return "OK\r";
        }
        return "ERR\r";
    }
}

public sealed class Hg2Listener(Hg2 device, int port = 0) : IxlaViaDevice.LoopbackListener(port)
{
    protected override async Task Serve(NetworkStream stream)
    {
        var line = new StringBuilder();
        var buffer = new byte[256];
        int size;
        while ((size = await stream.ReadAsync(buffer)) > 0)
        {
            foreach (var c in Encoding.ASCII.GetString(buffer, 0, size))
            {
                if (c == '\r')
                    continue;
                if (c != '\n')
                {
                    line.Append(c);
                    continue;
                }
                string? reply;
                lock (device)
                    reply = device.Handle(line.ToString());
                line.Clear();
                if (reply is not null)
                    await stream.WriteAsync(Encoding.ASCII.GetBytes(reply));
            }
        }
    }
}
