using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using NfcDriverNeo2;
using WinUsbFtdi;

namespace AltaTix.Device;

/// <summary>
/// Driver factory of a platform with FTDI USB adapters, serial ports and NFC readers on serial
/// ports: it lists those ports and hands their port drivers (009, 007) to the devices.
/// </summary>
public class PlatformDriverFactory : DriverFactory
{
    private const int ReaderLockTimeout = 1500;
    private readonly List<string> _KnownNfcReader = new();

    public override List<string> GetUsbPorts() => USB.GetPortNames();

    public override List<string> GetComPorts() => RS232.GetPortNames();

    public override List<string> GetNfcReader(IResourceLocker Lock, List<string> ignorePorts)
    {
        var readers = new List<string>();
        foreach (var port in GetComPorts().Except(ignorePorts))
        {
            var reader = new NFC_Neo2 { Address = port };
            if (!Lock.RequestResource(reader.PortName, ReaderLockTimeout))
            {
                continue;
            }

            try
            {
                if (reader.ReaderAvailable())
                {
                    readers.Add(port);
                }
            }
            finally
            {
                Lock.ReleaseResource(reader.PortName);
            }
        }

        lock (_KnownNfcReader)
        {
            _KnownNfcReader.AddRange(readers.Except(_KnownNfcReader));
        }

        return readers;
    }

    public override List<string> GetKnownNfcReader()
    {
        lock (_KnownNfcReader)
        {
            return _KnownNfcReader.ToList();
        }
    }

    /// <summary>
    /// Port drivers by the port-type names the drivers use (<see cref="InterfaceTyp"/>); the RMS
    /// probes (RS485) are reached through the FTDI adapter.
    /// </summary>
    public override IPortDriver SearchPortDriver(string name) => name switch
    {
        nameof(InterfaceTyp.USB) or nameof(InterfaceTyp.RS485) => new USB(),
        nameof(InterfaceTyp.RS232) => new RS232(),
        nameof(InterfaceTyp.NFC) => new NFC_Neo2(),
        nameof(InterfaceTyp.NfcPowerless) => new NFC_Neo2_Powerless(),
        _ => base.SearchPortDriver(name),
    };
}
