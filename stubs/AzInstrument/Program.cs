// Starts the AZ instrument stand-in on 127.0.0.1 (put it behind a serial port with socat, see README).
// Usage: AzInstrument --port 13400 --kind cf1|hf1|cl11|cp11 [--temp 22.5] [--humi 41] [--co2 650] [--records 45]
using System.Globalization;
using AzInstrument;
using IxlaViaDevice;

string Option(string name, string fallback) => StandIn.Option(args, name, fallback);
float Number(string name, string fallback) => float.Parse(Option(name, fallback), CultureInfo.InvariantCulture);

var instrument = new Instrument
{
    Kind = Option("--kind", "cf1"),
    Temp = Number("--temp", "22.5"),
    Humi = Number("--humi", "41"),
    CO2 = Number("--co2", "650"),
};
var start = DateTime.Now.AddHours(-1);
for (int i = 0; i < int.Parse(Option("--records", "0")); i++)
    instrument.Log.Add((start.AddMinutes(i), instrument.Humi, instrument.Temp, instrument.CO2));

using var listener = new Listener(instrument.Handle, int.Parse(Option("--port", "13400")));
StandIn.RunUntilCtrlC($"AZ {instrument.Kind} on 127.0.0.1:{listener.Port}");
