/*
 * Checks the simulator's replies to RDD, EWR and ERD frames through one fixture shared by all
 * tests in the class, so bytes written by EWR stay in the simulator for later tests.
 */
namespace AltaTix.Tests;

public class SimulatorTests : IClassFixture<SimulatorFixture>
{
    private readonly SimulatorFixture _Sim;

    public SimulatorTests(SimulatorFixture sim) => _Sim = sim;

    [Fact]
    public void Rdd_ReturnsHumidityTemperatureAndSerial()
    {
        var reply = _Sim.Send("RDD");

        Assert.StartsWith("{F" + _Sim.Sim.BusAddressString + "rdd 001;", reply);
        Assert.Contains($";{_Sim.Sim.Humi:0.00};%rh;", reply);
        Assert.Contains($";{_Sim.Sim.Temp:0.00};°C;", reply);
        Assert.Contains($";{_Sim.Sim.Serial};HC2ASim;", reply);
    }

    [Fact]
    public void Ewr_IntoEachBlock_IsReadBackByWholeAndPartErd()
    {
        Assert.EndsWith("ewr OK}\r", _Sim.Send("EWR 0;0060;011;022;"));
        Assert.EndsWith("ewr OK}\r", _Sim.Send("EWR 0;0010;033;"));
        // Uses ';' as the checksum character instead of the default '}'; the write is still
        // accepted.
        Assert.EndsWith("ewr OK}\r", _Sim.Send("EWR 0;0062;044;", ';'));

        // The first split drops the reply header; reading from address 52, field 8 is address 60.
        var props = _Sim.Send("ERD 0;052;155;").Split(' ')[1].Split(';');
        Assert.Equal(["011", "022"], props[8..10]);
        // Reads 060 to 062, covering both earlier writes in one reply.
        Assert.Equal("erd 011;022;044;}\r", _Sim.Send("ERD 0;060;003;")[4..]);
        Assert.Contains("erd 033;", _Sim.Send("ERD 0;010;001;"));
        Assert.EndsWith("ewr OK}\r", _Sim.Send("EWR 0;1282;002;"));
        Assert.EndsWith("ewr OK}\r", _Sim.Send("EWR 0;0880;001;002;"));
        // Without a count, four fields come back from 878, so 880 and 881 follow two zeros.
        Assert.Equal("erd 000;000;001;002;}\r", _Sim.Send("ERD 0;878;")[4..]);
        Assert.EndsWith("ewr ERR}\r", _Sim.Send("EWR 0;3000;001;"));
        Assert.True(_Sim.Sim.Running);
    }

    [Fact]
    public void FdaBlock_HoldsTheOriginalAdjustPoints()
    {
        // Field 10 here is address 1708.
        var fda = _Sim.Send("ERD 0;1698;123;").Split(' ')[1].Split(';');
        // points are little-endian hundredths from byte 10: 10.00, 35.00, 80.00
        Assert.Equal(["232", "003", "172", "013", "064", "031"], fda[10..16]);
    }
}
