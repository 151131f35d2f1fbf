// Starts the NFC reader stand-in on 127.0.0.1 (put it behind a serial port with socat, see README).
// Usage: NfcReader --port 13200 [--powerless] [--firmware-id 32] [--serial 20000001] [--version 0x0104]
using IxlaViaDevice;
using NfcReader;

string Option(string name, string fallback) => StandIn.Option(args, name, fallback);

var reader = new Reader();
if (args.Contains("--powerless"))
{
    var version = Convert.ToUInt16(Option("--version", "0x0104"), 16);
    reader.SetFactory(ushort.Parse(Option("--firmware-id", "33")), (byte)(version >> 8), (byte)version, 1, uint.Parse(Option("--serial", "20000001")));
}
else
{
    reader.Device = new NfcDevice
    {
        FirmwareId = ushort.Parse(Option("--firmware-id", "32")),
        Serial = int.Parse(Option("--serial", "20000001")),
        FirmwareVersion = Convert.ToUInt16(Option("--version", "0x0104"), 16),
    };
}

using var listener = new ReaderListener(reader, int.Parse(Option("--port", "13200")));
StandIn.RunUntilCtrlC($"NFC reader with a {(reader.Device is null ? "powerless" : "powered")} device on 127.0.0.1:{listener.Port}");
