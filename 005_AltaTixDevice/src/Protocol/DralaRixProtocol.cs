/*
 * Talks to a device that uses two frame formats, chosen by the read command. A three-byte "RDD"
 * read uses an ASCII-style frame with a three-character address and a '}' where a checksum would
 * go. All other reads, and every write, use a "{Aw" header, the command, an optional ';' and
 * payload, then '}' and CR. Replies are checked against _LastCommand, which is set when each frame
 * is built, so sends and receives must alternate. No checksum is computed in either direction.
 */
using System.Text;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;
using IReadable = AltaTix.Interfaces.Interface.IReadable;

namespace AltaTix.Device.Protocol;

public class DralaRixProtocol : IProtocol
{
    public IPortDriver? PortDriver
    {
        get;
        set;
    }

    /// <summary>
    /// This protocol never parses a numeric address from replies, so this is always 0.
    /// </summary>
    public int ReveiveAddress => 0;

    /// <summary>
    /// Set only by the "RDD" reply path; Aw replies leave it unchanged.
    /// </summary>
    public char ReceiveId => _ReceiveId;

    public string DeviceAddress
    {
        get;
        set;
    } = "";

    protected string _LastCommand = "";

    public enum Status
    {
        SUCCESS = 0,
        UNDEFINED = 300,
        TIMEOUT_ERROR,
        DATA_ERROR,
        CRC_ERROR,
        LENGTH_ERROR,
        COMMAND_ERROR,
        COMPORT_ERROR,
        COMSETTINGS_ERROR,
        UNKNOWN_ERROR,
        TCP_CONNECTION_BUSY,
        PORT_BUSY,
        IP_PING_ERROR,
        HANDLE_ERROR,
        EXCEPTION_ERROR
    }

    private char _ReceiveId;

    public DralaRixProtocol()
    {
        DeviceAddress = " 99";
    }

    public void Transceive(IReadable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitReadStream(deviceData);
        PortDriver.Write(dataToSend);
        var receivedData = PortDriver.Read();
        // The reply parser takes deviceData so that it can pick the same frame format that
        // GetTransmitReadStream chose for the request.
        ReceiveProtocollStream(deviceData, receivedData);
        deviceData.DeSerialize(receivedData);
    }

    public async Task TransceiveAsync(IReadable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitReadStream(deviceData);
        await PortDriver.WriteAsync(dataToSend);
        var receivedData = await PortDriver.ReadAsync();
        ReceiveProtocollStream(deviceData, receivedData);
        deviceData.DeSerialize(receivedData);
    }

    /// <summary>
    /// Writes always use the Aw frame, and the only reply check is the header and command echo.
    /// </summary>
    public void Transceive(IWriteable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger     = 0x7b;

        var dataToSend = GetTransmitWriteStream(deviceData);
        PortDriver.Write(dataToSend);
        var receivedData = PortDriver.Read();
        ReceiveWriteStatus(receivedData);
    }

    public async Task TransceiveAsync(IWriteable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger     = 0x7b;

        var dataToSend = GetTransmitWriteStream(deviceData);
        await PortDriver.WriteAsync(dataToSend);
        var receivedData = await PortDriver.ReadAsync();
        ReceiveWriteStatus(receivedData);
    }

    /// <summary>
    /// The choice between the two frame formats depends only on whether ReadCommand is "RDD".
    /// </summary>
    private MemoryStream GetTransmitReadStream(IReadable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.SerializeReadParameter(payload);
        if (IsRddCommand(deviceData))
        {
            return GetAsciiProtocollStream(deviceData.ReadCommand, payload);
        }

        return GetProtocollStream(deviceData.ReadCommand, payload);
    }

    private MemoryStream GetTransmitWriteStream(IWriteable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.Serialize(payload);
        return GetProtocollStream(deviceData.WriteCommand, payload);
    }

    /// <summary>
    /// Builds "{Aw" + command [+ ';' + payload] + '}' + CR; the ';' is present only when the
    /// payload is non-empty.
    /// </summary>
    public virtual MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
    {
        var stream = new MemoryStream();
        stream.Write((byte) '{');
        stream.Write((byte) 'A');
        stream.Write((byte) 'w');

        foreach (var c in command)
        {
            stream.WriteByte(c);
        }
        if (payload.Length > 0)
        {
            stream.Write((byte) ';');
            payload.WriteTo(stream);
        }

        stream.Write((byte) '}');
        stream.Write((byte) 0x0d);
        _LastCommand = Encoding.UTF8.GetString(command);
        return stream;
    }

    protected virtual void ReceiveWriteStatus(MemoryStream portData)
    {
        ReceiveProtocollStream(portData);
    }

    /// <summary>
    /// Checks an Aw header, then copies bytes up to '}' or CR into a new stream rewound to 0.
    /// </summary>
    public MemoryStream GetPayload(MemoryStream portData)
    {
        ReceiveProtocollStream(portData);
        var stream = new MemoryStream();
        do
        {
            var c = portData.ReadBYTE();
            if (c == 0x7d || c == 0x0d)
                break;
            stream.Write(c);
        } while (portData.Position < portData.Length);

        stream.Position = 0;
        return stream;
    }

    protected virtual void ReceiveProtocollStream(IReadable deviceData, MemoryStream portData)
    {
        if (IsRddCommand(deviceData))
        {
            ReceiveAsciiProtocollStream(portData);
        }
        else
        {
            ReceiveProtocollStream(portData);
        }
    }

    /// <summary>
    /// Reads a three-character header, a two-character command and one separator byte. The header
    /// must be "{Aw", and the command must appear in the lower-cased last command.
    /// </summary>
    protected virtual void ReceiveProtocollStream(MemoryStream portData)
    {
        var header     = portData.ReadString(3);
        var command    = portData.ReadString(2);
        var semicolumn = portData.ReadBYTE();
        if (header != "{Aw")
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, "AsciiProtokoll: Invalid start char");
        }

        if (!_LastCommand.ToLower().Contains(command) )
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, $"AsciiProtokoll: Command error (received:{command}, expected:{_LastCommand})");
        }
    }

    /// <summary>
    /// Requires exactly three bytes that decode to "RDD"; case matters, so "rdd" uses the Aw frame.
    /// </summary>
    private bool IsRddCommand(IReadable deviceData)
    {
        var result = false;
        var roCommand = Encoding.UTF8.GetString(deviceData.ReadCommand);
        if (deviceData.ReadCommand.Length == 3)
        {
            result = (roCommand == "RDD");
        }

        return result;
    }

    /// <summary>
    /// Same layout as AsciiProtocol's frame, but a fixed '}' takes the place of the checksum byte.
    /// </summary>
    private MemoryStream GetAsciiProtocollStream(byte[] command, MemoryStream payload)
    {
        var stream = new MemoryStream();
        stream.Write((byte) '{');
        stream.Write(DeviceAddress, 3);
        foreach (var c in command)
        {
            stream.WriteByte(c);
        }

        if (payload.Length > 0)
        {
            stream.Write((byte) ' ');
            payload.WriteTo(stream);
        }

        stream.Write((byte) '}');
        stream.Write((byte) 0x0d);
        _LastCommand = Encoding.UTF8.GetString(command);
        return stream;
    }

    /// <summary>
    /// Parses the same header as AsciiProtocol, but the two address bytes are read and ignored and
    /// no checksum is tested.
    /// </summary>
    private void ReceiveAsciiProtocollStream(MemoryStream portData)
    {
        var start      = portData.Position;
        var startChar  = portData.ReadBYTE();
        _ReceiveId = (char)portData.ReadBYTE();
        var add1 = portData.ReadBYTE();
        var add2 = portData.ReadBYTE();
        var command = portData.ReadString(3);
        if (startChar != '{')
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, "AsciiProtokoll: Invalid start char");
        }

        if (!_LastCommand.ToLower().Contains(command) && _LastCommand != "HCC")
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, $"AsciiProtokoll: Command error (received:{command}, expected:{_LastCommand})");
        }

        ReplaceChecksum(portData);
    }

    /// <summary>
    /// Scans forward to the first CR. After ReadByte, Position is one past the CR, so stepping back
    /// 2 lands on the byte before it, which is overwritten with '}'. The original position is then
    /// restored.
    /// </summary>
    private void ReplaceChecksum(MemoryStream portData)
    {
        var pos = portData.Position;
        while(portData.Position < portData.Length)
        {
            var checkSumPos = portData.ReadByte();

            if (checkSumPos == 0x0d)
            {
                portData.Position -=2;
                portData.Write('}');
                break;
            }
        }

        portData.Position = pos;
    }
}
