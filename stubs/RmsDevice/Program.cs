// Starts the RMS stand-in on 127.0.0.1: Modbus RTU on one port (put it behind the FTDI or serial
// stand-in), Modbus TCP on the next.
// Usage: RmsDevice --port 13300 [--firmware-id 4] [--serial 40000001] [--discovery (answers on UDP 502)]
using IxlaViaDevice;
using RmsDevice;

string Option(string name, string fallback) => StandIn.Option(args, name, fallback);

var device = new Device
{
    FirmwareId = ushort.Parse(Option("--firmware-id", "4")),
    Serial = int.Parse(Option("--serial", "40000001")),
};
var port = int.Parse(Option("--port", "13300"));
using var rtu = new RtuListener(device, port);
using var tcp = new TcpModbusListener(device, port + 1);
using var discovery = args.Contains("--discovery") ? new DiscoveryResponder(device) : null;
StandIn.RunUntilCtrlC($"RMS device {device.FirmwareId}, serial {device.Serial}: Modbus RTU on 127.0.0.1:{rtu.Port}, Modbus TCP on 127.0.0.1:{tcp.Port}");
