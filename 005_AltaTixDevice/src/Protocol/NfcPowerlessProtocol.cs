using AltaTix.Interfaces.Interface;

namespace AltaTix.Device.Protocol;

/// <summary>
/// Protocol of the powerless NFC devices: their data lies in the EEPROM of the NFC chip, which the
/// reader reads and writes in blocks of 4 bytes (block number little-endian). A read command is
/// {first block, block count}; a write command is {block}, and Serialize gives that block's bytes.
/// </summary>
public class NfcPowerlessProtocol : IProtocol
{
    private const int BlockSize = 4;
    private const int ReplyHeaderLength = 6;

    public IPortDriver PortDriver { get; set; } = null!;

    public string DeviceAddress { get; set; } = "";

    public void Transceive(IReadable deviceData) => TransceiveAsync(deviceData).GetAwaiter().GetResult();

    public void Transceive(IWriteable deviceData) => TransceiveAsync(deviceData).GetAwaiter().GetResult();

    /// <summary>
    /// Reads the blocks one by one and hands them on as one reply: the first reply's header, the
    /// data of all blocks and the last reply's checksum, positioned at the data.
    /// </summary>
    public async Task TransceiveAsync(IReadable deviceData)
    {
        var port = (INfcPortDriver)PortDriver;
        port.TransceiveDirection = INfcPortDriver.ReadDirection;
        var command = deviceData.ReadCommand;
        var data = new MemoryStream();
        byte[] reply = [];
        for (int block = command[0]; block < command[0] + command[1]; block++)
        {
            await port.WriteAsync(new MemoryStream(BitConverter.GetBytes((ushort)block)));
            reply = (await port.ReadAsync()).ToArray();
            if (data.Length == 0)
            {
                data.Write(reply, 0, ReplyHeaderLength);
            }
            data.Write(reply, ReplyHeaderLength, BlockSize);
        }

        data.WriteByte(reply[^1]);
        data.Position = ReplyHeaderLength;
        deviceData.DeSerialize(data);
    }

    public async Task TransceiveAsync(IWriteable deviceData)
    {
        var port = (INfcPortDriver)PortDriver;
        port.TransceiveDirection = INfcPortDriver.WriteDirection;
        var block = new MemoryStream();
        block.Write(BitConverter.GetBytes((ushort)deviceData.WriteCommand[0]));
        deviceData.Serialize(block);
        await port.WriteAsync(block);
    }

    public MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
    {
        throw new NotSupportedException();
    }

    public MemoryStream GetPayload(MemoryStream portData)
    {
        throw new NotSupportedException();
    }
}
