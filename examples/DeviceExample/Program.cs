// Opens a device through the driver factory and prints its identify and measurements.
// Usage: DeviceExample <driver name> <port type> <address> [version]
//   e.g. DeviceExample HC2ASim TCP 127.0.0.1:13000, or DeviceExample HC2A USB 4660
using AltaTix.Device;

var factory = new PlatformDriverFactory();
var version = args.Length > 3 ? int.Parse(args[3]) : 1;
var device = factory.InitDeviceDriver(args[0], version, args[1], args[2]);

var identify = await device.ReadIdentifyAsync();
Console.WriteLine($"Identify: {identify}");
if (identify != "OK")
{
    return 1;
}
Console.WriteLine($"Name {device.Identify.Name}, serial {device.Identify.Serial}, firmware {device.Identify.FirmwareVersion}");
foreach (var value in (await device.ReadMeasureDataAsync()).MeasureValues)
{
    Console.WriteLine($"{value.MeasurePointType}: {value.Value}");
}

return 0;
