using System.Text;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

namespace AzDevice;

/// <summary>
/// Protocol of the AZ instruments (CF1, CL11, CP11, HF1): a request is the command's bytes and its
/// parameters, ending in CR; the answer is ASCII text ending in CR, and an accepted write answers
/// "OK". The log download starts with a command that gets no answer: the log then follows as raw
/// blocks.
/// </summary>
public class AzProtocol : IProtocol
{
    private const byte Terminator = 0x0D;

    public IPortDriver PortDriver { get; set; } = null!;

    public string DeviceAddress { get; set; } = "";

    public void Transceive(IReadable deviceData) => TransceiveAsync(deviceData).GetAwaiter().GetResult();

    public void Transceive(IWriteable deviceData) => TransceiveAsync(deviceData).GetAwaiter().GetResult();

    public async Task TransceiveAsync(IReadable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.SerializeReadParameter(payload);
        await SendAsync(deviceData.ReadCommand, payload);
        deviceData.DeSerialize(await PortDriver.ReadAsync());
    }

    public async Task TransceiveAsync(IWriteable deviceData)
    {
        await TransmitAsync(deviceData);
        var answer = Encoding.ASCII.GetString((await PortDriver.ReadAsync()).ToArray());
        if (answer != "OK\r")
        {
            throw new ProtocolException(204, $"AZ: write not accepted ({answer.TrimEnd()})");
        }
    }

    /// <summary>Sends a command without reading an answer.</summary>
    public async Task TransmitAsync(IWriteable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.Serialize(payload);
        await SendAsync(deviceData.WriteCommand, payload);
    }

    private async Task SendAsync(byte[] command, MemoryStream payload)
    {
        PortDriver.ReceiveTrigger = 0;
        PortDriver.ReceiveTerminator = Terminator;
        await PortDriver.WriteAsync(GetProtocollStream(command, payload));
    }

    public MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
    {
        var stream = new MemoryStream();
        stream.Write(command);
        payload.WriteTo(stream);
        stream.WriteByte(Terminator);
        stream.Position = 0;
        return stream;
    }

    public MemoryStream GetPayload(MemoryStream portData) => portData;
}

/// <summary>
/// The fields of an AZ answer: ASCII text "field;field;…" ending in CR.
/// </summary>
internal static class AzAnswer
{
    public static string[] Fields(MemoryStream data) =>
        Encoding.ASCII.GetString(data.ToArray(), (int)data.Position, (int)(data.Length - data.Position)).TrimEnd('\r').Split(';');

    public static float Float(string field) => float.Parse(field, System.Globalization.CultureInfo.InvariantCulture);

    public static void Write(MemoryStream data, FormattableString text) =>
        data.Write(Encoding.ASCII.GetBytes(FormattableString.Invariant(text)));
}
