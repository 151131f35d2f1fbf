using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.Protocol;

/// <summary>
/// Protocol of the HL1 family (BL-1D): the ASCII frame of <see cref="AsciiProtocol"/>; a command
/// shorter than three letters (the humidity adjust "L") is answered padded with spaces. The log
/// download command is sent byte by byte and gets no answer frame: the log follows as raw bytes.
/// </summary>
public class HL1Protocol : AsciiProtocol, IProtocolByteByByte
{
    protected override void ReceiveProtocollStream(MemoryStream portData)
    {
        var command = _LastCommand;
        _LastCommand = command.PadRight(3);
        try
        {
            base.ReceiveProtocollStream(portData);
        }
        finally
        {
            _LastCommand = command;
        }
    }

    public async Task TransceiveByteByByteAsync(IWriteable deviceData)
    {
        var frame = GetTransmitWriteStream(deviceData).ToArray();
        foreach (var b in frame)
        {
            await PortDriver!.WriteAsync(new MemoryStream([b]));
        }
    }
}
