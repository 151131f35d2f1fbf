/*
 * Writing through an RS232 driver whose address names no existing device throws a PortException
 * carrying ErrorCode.PortError.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using NfcDriverNeo2;

namespace AltaTix.Tests;

[Collection("FTDI stand-in")]
public class PortDriverTests
{
    [Fact]
    public void Rs232Write_ToMissingPort_RaisesPortError()
    {
        var port = new RS232 { Address = "/dev/ttyNONE9" };

        var ex = Assert.Throws<PortException>(() => port.Write(new MemoryStream([0x7b])));
        Assert.Equal(ErrorCode.PortError, ex.ResultCode);
    }
}
