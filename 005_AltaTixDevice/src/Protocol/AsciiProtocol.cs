/*
 * Frames commands for a checksummed ASCII protocol and checks the replies. An outgoing frame is
 * 0x7b, a three-character DeviceAddress, the command bytes, an optional space and payload, one
 * checksum byte and 0x0d. Transceive sets the port's trigger and terminator to those framing
 * bytes, writes, reads one reply, and checks its header and checksum. For a read it then hands the
 * reply to DeSerialize; for a write it expects an OK status. _LastCommand is set when a frame is
 * built and checked when the reply arrives, so each send must be followed by its own receive on
 * the same instance.
 */
using System.Text;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;
using IReadable = AltaTix.Interfaces.Interface.IReadable;

namespace AltaTix.Device.Protocol;

public class AsciiProtocol : IProtocol
{
    public IPortDriver? PortDriver
    {
        get;
        set;
    }

    public int ReveiveAddress => _ReceiveAddress;

    public char ReceiveId => _ReceiveId;

    public string DeviceAddress
    {
        get;
        set;
    } = "";

    protected string _LastCommand = "";

    /// <summary>
    /// Only SUCCESS and UNDEFINED have explicit values; the rest count up from 300, so CRC_ERROR is
    /// 303 and COMMAND_ERROR is 305.
    /// </summary>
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

    private int _ReceiveAddress;
    private char _ReceiveId;

    public AsciiProtocol()
    {
        // " 99" is three characters, which matches the fixed width of the address field in
        // GetProtocollStream.
        DeviceAddress = " 99";
    }

    /// <summary>
    /// The port is told to begin a frame at 0x7b and end it at 0x0d, the same bytes
    /// GetProtocollStream writes.
    /// </summary>
    public void Transceive(IReadable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitReadStream(deviceData);
        PortDriver.Write(dataToSend);
        var receivedData = PortDriver.Read();
        // The header check runs first and replaces the checksum byte with '}', so DeSerialize
        // reads a payload that ends in the same byte as the end marker.
        ReceiveProtocollStream(receivedData);
        deviceData.DeSerialize(receivedData);
    }

    public async Task TransceiveAsync(IReadable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitReadStream(deviceData);
        await PortDriver.WriteAsync(dataToSend);
        var receivedData = await PortDriver.ReadAsync();
        ReceiveProtocollStream(receivedData);
        deviceData.DeSerialize(receivedData);
    }

    public void Transceive(IWriteable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitWriteStream(deviceData);
        PortDriver.Write(dataToSend);
        var receivedData = PortDriver.Read();
        ReceiveWriteStatus(receivedData);
    }

    public async Task TransceiveAsync(IWriteable deviceData)
    {
        PortDriver!.ReceiveTerminator = 0x0d;
        PortDriver.ReceiveTrigger = 0x7b;

        var dataToSend = GetTransmitWriteStream(deviceData);
        await PortDriver.WriteAsync(dataToSend);
        var receivedData = await PortDriver.ReadAsync();
        ReceiveWriteStatus(receivedData);
    }

    private MemoryStream GetTransmitReadStream(IReadable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.SerializeReadParameter(payload);
        return GetProtocollStream(deviceData.ReadCommand, payload);
    }

    protected MemoryStream GetTransmitWriteStream(IWriteable deviceData)
    {
        var payload = new MemoryStream();
        deviceData.Serialize(payload);
        return GetProtocollStream(deviceData.WriteCommand, payload);
    }

    /// <summary>
    /// Builds a frame such as 0x7b " 99" + command [+ ' ' + payload] + checksum + 0x0d; the space
    /// is left out when the payload is empty.
    /// </summary>
    public virtual MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
    {
        var stream = new MemoryStream();
        stream.Write((byte) 0x7b);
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

        AppendChecksum(stream);

        stream.Write((byte) 0x0d);
        // Stored so that ReceiveProtocollStream can check that the reply echoes this command.
        _LastCommand = Encoding.UTF8.GetString(command);
        return stream;
    }

    /// <summary>
    /// Adds every byte written so far, from the start byte through the payload, and reduces the sum
    /// to 32..95. For example, a sum of 300 gives 300 % 64 = 44, plus 32 is 76.
    /// </summary>
    private void AppendChecksum(MemoryStream payload)
    {
        var sum = 0;
        payload.Position = 0;
        // Reading up to Length leaves Position at the end, so the checksum write below appends
        // rather than overwriting.
        while (payload.Position < payload.Length)
        {
            sum += payload.ReadBYTE();
        }

        var checkSum = (byte) (sum % 64 + 32);
        payload.Write(checkSum);
    }

    private MemoryStream GetReceiveReadPayload(MemoryStream portData)
    {
        ReceiveProtocollStream(portData);
        return portData;
    }

    /// <summary>
    /// After the header, one byte is skipped and the next two must be 'O' and 'K'; anything else
    /// throws COMMAND_ERROR.
    /// </summary>
    protected virtual void ReceiveWriteStatus(MemoryStream portData)
    {
        ReceiveProtocollStream(portData);
        var comp = portData.ReadBYTE();
        var status1 = portData.ReadBYTE();
        var status2 = (char) portData.ReadBYTE();
        if (status1 != 'O' || status2 != 'K')
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, "AsciiProtokoll: Write Status error");
        }
    }

    /// <summary>
    /// Copies the bytes after the header up to, but not including, the first '}' (0x7d) or CR, and
    /// rewinds the copy for reading.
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

    /// <summary>
    /// Reads the start byte, a reply id, two address digits and a three-character command, then
    /// checks them in that order. The address digits are ASCII, so '4' and '2' give 10*4 + 2 = 42.
    /// </summary>
    protected virtual void ReceiveProtocollStream(MemoryStream portData)
    {
        var start      = portData.Position;
        var startChar  = portData.ReadBYTE();
        _ReceiveId = (char)portData.ReadBYTE();
        var addrUpper = portData.ReadBYTE();
        var addrLower = portData.ReadBYTE();
        var command = portData.ReadString(3);
        _ReceiveAddress = 10 * (addrUpper - 0x30) + (addrLower - 0x30);
        if (startChar != 0x7b)
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, "AsciiProtokoll: Invalid start char");
        }

        // The received command is looked for in the lower-cased last command, so only a lower-case
        // echo passes; when the last command is "HCC", any reply command is accepted.
        if (!_LastCommand.ToLower().Contains(command) && _LastCommand != "HCC")
        {
            throw new ProtocolException((int) Status.COMMAND_ERROR, $"AsciiProtokoll: Command error (received:{command}, expected:{_LastCommand})");
        }

        // The checksum is tested over the whole buffer starting at the original frame start, and
        // its byte is then replaced with '}' so that later readers stop there.
        var checkPos = TestCheckSum(portData.ToArray(), (int) start);
        ReplaceChecksum(portData, checkPos);
    }

    /// <summary>
    /// Adds the bytes from startPos up to the byte just before the first CR and treats that byte as
    /// the sent checksum. A checksum byte of '}' skips the comparison, and without a CR the method
    /// returns 0 with no check.
    /// </summary>
    private int TestCheckSum(byte[] data, int startPos)
    {
        var sum = 0;
        byte checkSum;
        var sendCheckSum = '}';
        var pos = 0;

        for (var i = startPos; i < data.Length - 1; i++)
        {
            if (data[i + 1] == 0x0d)
            {
                sendCheckSum = (char) data[i];
                pos          = i;
                break;
            }

            sum += data[i];
        }

        checkSum = (byte) (sum % 64 + 32);

        if (sendCheckSum != '}' && sendCheckSum != checkSum)
        {
            throw new ProtocolException((int) Status.CRC_ERROR, "AsciiProtokoll: CRC error");
        }

        return pos;
    }

    /// <summary>
    /// Overwrites one byte with '}' and restores the read position so that parsing continues where
    /// the header ended.
    /// </summary>
    private void ReplaceChecksum(MemoryStream portData, int position)
    {
        var pos = portData.Position;
        portData.Position = position;
        portData.Write('}');
        portData.Position = pos;
    }
}
