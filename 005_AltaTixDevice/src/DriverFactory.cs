/*
 * Finds device drivers by reflection over the exported types of the executing assembly and wires
 * them up. A device type is matched on its static DeviceName and Version, or on FirmwareId and
 * Version, with an optional port-type filter, and is created through its parameterless
 * constructor. It is then given a protocol object and a port driver, each found by simple class
 * name. The public InitDeviceDriver overloads all lead to the private four-argument
 * InitDeviceDriver, which sets Protocol, then PortDriver, an optional default TCP port, and last
 * the address. Failed lookups throw ApplicationException, and the port-enumeration methods throw
 * NotSupportedException so that platform-specific subclasses override them.
 */
using System.Reflection;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;
using AltaTix.PortDriver;

namespace AltaTix.Device;

public class DriverFactory : IDriverFactory
{
    /// <summary>
    /// The port driver comes from the driver's own PortType, so only the device needs to be
    /// identified.
    /// </summary>
    public virtual IDevice InitDeviceDriver(string name, int version, string address)
    {
        var deviceDriver = SearchDeviceDriver(name, version);
        InitDeviceDriver(deviceDriver, address);
        return deviceDriver;
    }

    private const string TcpPortName = "TCP";
    private const string LanPortType = "LAN";
    /// <summary>
    /// portName plays two roles: after TCP is mapped to LAN it filters the driver's PortTypes, and
    /// unchanged it names the port-driver class, so "TCP" matches a LAN-capable device yet still
    /// gets the TCP port driver.
    /// </summary>
    public virtual IDevice InitDeviceDriver(string name, int version, string portName, string address)
    {
        var testPortName = EnsureLanAwareness(portName);
        var deviceDriver = SearchDeviceDriver(name, version, testPortName);
        InitDeviceDriver(deviceDriver, deviceDriver.ProtocolName, portName, address);
        return deviceDriver;
    }

    /// <summary>
    /// Maps "TCP" to "LAN" and returns any other name unchanged; the result is used only for the
    /// PortTypes test, never for the port-driver lookup.
    /// </summary>
    private static string EnsureLanAwareness(string portName)
    {
        var testPortName = portName;

        if (portName == TcpPortName)
        {
            testPortName = LanPortType;
        }

        return testPortName;
    }

    /// <summary>
    /// Uses the identity's PortTypes only to select the device type; the port driver itself is
    /// chosen from the driver's PortType.
    /// </summary>
    public virtual IDevice InitDeviceDriver(DeviceDriverIdentify deviceDriverIdentify)
    {
        var deviceDriver = SearchDeviceDriver(deviceDriverIdentify.Name, deviceDriverIdentify.Version, deviceDriverIdentify.PortTypes);
        InitDeviceDriver(deviceDriver, deviceDriverIdentify.Address);
        return deviceDriver;
    }
    public virtual IDevice InitDeviceDriver(int firmwareId, int version, string address)
    {
        var deviceDriver = SearchDeviceDriver(firmwareId, version);
        InitDeviceDriver(deviceDriver, address);
        return deviceDriver;
    }

    /// <summary>
    /// portType is not used to filter the firmware search here; it only picks the port-driver class
    /// by name.
    /// </summary>
    public virtual IDevice InitDeviceDriver(int firmwareId, int version, string portType, string address)
    {
        var deviceDriver = SearchDeviceDriver(firmwareId, version);
        InitDeviceDriver(deviceDriver, deviceDriver.ProtocolName, portType, address);
        return deviceDriver;
    }
    /// <summary>
    /// PortType.ToString() must equal the simple class name of an IPortDriver type in this
    /// assembly, or SearchPortDriver throws.
    /// </summary>
    public virtual void InitDeviceDriver(IDevice driver, string address)
    {
        InitDeviceDriver(driver, driver.ProtocolName, driver.PortType.ToString(), address);
    }

    /// <summary>
    /// Each call creates fresh protocol and port-driver instances and replaces any the driver
    /// already held.
    /// </summary>
    private void InitDeviceDriver(IDevice driver, string protocolName, string portName, string address)
    {
        driver.Protocol = SearchProtocolDriver(protocolName);
        driver.PortDriver = SearchPortDriver(portName);
        // DefaultTcpPort is applied only when it is positive; at zero or below the TCP driver
        // keeps its own port setting.
        if (driver.PortDriver is TCP)
        {
            if (driver.DefaultTcpPort > 0)
            {
                ((TCP)driver.PortDriver).TcpPort = driver.DefaultTcpPort;
            }
        }

        // The address is set last, after any TCP port change, so it is never assigned to a port
        // driver that is later replaced.
        driver.PortDriver.Address = address;
    }
    /// <summary>
    /// Returns the first non-abstract exported IDevice type whose static DeviceName and Version
    /// match and whose PortTypes pass HasPortType; a null or blank portTypes skips the port check.
    /// </summary>
    public virtual IDevice SearchDeviceDriver(string name, int version, string? portTypes = null)
    {
        var assembly = Assembly.GetExecutingAssembly();
        var allDriverTypes = assembly.GetExportedTypes()
                                     .Where(
                                             x => !x.IsAbstract &&
                                                  x.GetInterfaces().Contains(typeof(IDevice)));

        foreach (var item in allDriverTypes)
        {
            if (item.FullName is null)
            {
                continue;
            }

            // Reads static properties on the type, so matching works without creating an instance
            // of each candidate.
            var deviceName = item.GetStaticProperty<string>(nameof(IDevice.DeviceName));
            var deviceVersion = item.GetStaticProperty<int>(nameof(Version));
            var hasPortType = HasPortType(item, portTypes);

            if (deviceName == name && deviceVersion == version && hasPortType)
            {
                // If creating the matching type fails to give an IDevice, the scan moves on to
                // later types rather than stopping.
                if (assembly.CreateInstance(item.FullName) is IDevice deviceDriver)
                {
                    return deviceDriver;
                }
            }
        }

        // SearchDeviceDriver(DeviceDriverIdentify) checks for the text of this message, so
        // changing it changes how that method reports a miss.
        throw new ApplicationException($"Driver not found for device {name}, version {version}");
    }
    /// <summary>
    /// Returns (driver, true) on a match. Any ApplicationException from the search gives (null,
    /// false), and other exception types propagate.
    /// </summary>
    public virtual SearchDriverResult SearchDeviceDriver(DeviceDriverIdentify deviceDriverIdentify)
    {
        var isFound = false;
        IDevice? deviceDriver = null;

        try
        {
            deviceDriver = SearchDeviceDriver(deviceDriverIdentify.Name, deviceDriverIdentify.Version, deviceDriverIdentify.PortTypes);
            isFound = true;
        }
        catch (ApplicationException appException)
        {
            if (appException.Message.Contains("Driver not found for device"))
            {
                isFound = false;
            }
        }

        return new SearchDriverResult(deviceDriver, isFound);
    }

    /// <summary>
    /// Finds the type with GetDeviceDriver and then creates it, so both lookup and creation
    /// failures surface as ApplicationException.
    /// </summary>
    public virtual IDevice SearchDeviceDriver(int firmwareId, int version, string? portTypes = null)
    {
        var driver = GetDeviceDriver(firmwareId, version, portTypes);
        return CreateDeviceDriver(driver);
    }

    /// <summary>
    /// The type is created from the executing assembly by full name, so a type from another
    /// assembly cannot be found here and leads to the exception.
    /// </summary>
    public virtual IDevice CreateDeviceDriver(Type driverTyp)
    {
        IDevice? driver = null;
        if (driverTyp.FullName is not null)
        {
            driver = (IDevice?) Assembly.GetExecutingAssembly().CreateInstance(driverTyp.FullName);
        }

        if (driver is not null)
        {
            return driver;
        }

        throw new ApplicationException("Driver could not instantiate: " + driverTyp.Name);
    }

    /// <summary>
    /// Returns the first exported IDevice type, in reflection order, whose static FirmwareId,
    /// Version and port filter match; it returns the Type without creating it.
    /// </summary>
    public virtual Type GetDeviceDriver(int firmwareId, int version, string? portType = null)
    {
        var allDriverTypes = Assembly.GetExecutingAssembly()
                                     .GetExportedTypes()
                                     .Where(x => x.GetInterfaces().Contains(typeof(IDevice)));

        foreach (var item in allDriverTypes)
        {
            if (item.FullName is null)
            {
                continue;
            }

            var devicefirmwareId = item.GetStaticProperty<int>(nameof(IDevice.FirmwareId));
            var deviceVersion = item.GetStaticProperty<int>(nameof(IDevice.Version));
            var hasPortType = HasPortType(item, portType);


            if (devicefirmwareId == firmwareId && deviceVersion == version && hasPortType)
            {
                return item;
            }
        }

        throw new ApplicationException($"Driver not found for firmwareId {firmwareId}, version {version}, portType {portType}");
    }

    /// <summary>
    /// An empty, null or whitespace port type matches every driver. Otherwise the test is a plain
    /// substring search in the driver's static PortTypes string, so "LAN" matches any PortTypes
    /// value that contains those three letters.
    /// </summary>
    private static bool HasPortType(Type item, string? portType)
    {
        var hasPortType = true;
        if (!string.IsNullOrWhiteSpace(portType))
        {
            hasPortType = item.GetStaticProperty<string>(nameof(IDevice.PortTypes)).Contains(portType);
        }

        return hasPortType;
    }

    /// <summary>
    /// Returns the matching type with the highest IxlaViaMinVersion that does not exceed fwVersion.
    /// With candidates at minimum 0, 3 and 5 and fwVersion 4, the scan keeps 0, replaces it with 3,
    /// and rejects 5 because 4 &lt; 5. Because the comparison is &gt;=, a later type with an equal
    /// minimum replaces an earlier one.
    /// </summary>
    public Type GetIxlaViaDriver(string ixlaViaId, int fwVersion)
    {
        var ixlaViaTypes = Assembly.GetExecutingAssembly()
                                    .GetExportedTypes()
                                    .Where(x => x.IsAssignableTo(typeof(HL1Base)) || x.IsAssignableTo(typeof(IxlaViaBase)))
                                    .ToList();

        Type? result = null;

        // Starts at 0, so candidates with a negative minimum version are never chosen.
        var foundMinVersion = 0;

        foreach (var item in ixlaViaTypes)
        {
            var driverRoDevideId = item.GetStaticProperty<string>(nameof(IDevice.IxlaViaId));
            var driverMinVersion = item.GetStaticProperty<int>(nameof(IDevice.IxlaViaMinVersion));

            if (driverRoDevideId == ixlaViaId && fwVersion >= driverMinVersion && driverMinVersion >= foundMinVersion)
            {
                foundMinVersion = driverMinVersion;
                result = item;
            }
        }

        if (result == null)
        {
            throw new ApplicationException("Driver not found for device " + ixlaViaId);
        }

        return result;
    }
    /// <summary>
    /// Matches on the simple class Name, case-sensitively, and returns a new instance of the first
    /// match.
    /// </summary>
    public virtual IProtocol SearchProtocolDriver(string name)
    {
        var assembly = Assembly.GetExecutingAssembly();
        var allDriverTypes = assembly.GetExportedTypes()
                                     .Where(
                                             x => x.GetInterfaces()
                                                   .Contains(typeof(IProtocol)));

        foreach (var item in allDriverTypes)
        {
            if (item.Name != name || item.FullName is null)
            {
                continue;
            }

            if (assembly.CreateInstance(item.FullName) is IProtocol protocolDriver)
            {
                return protocolDriver;
            }
        }

        throw new ApplicationException("Protocoll driver not found: " + name);
    }
    /// <summary>
    /// Same lookup as SearchProtocolDriver but for IPortDriver types; InitDeviceDriver passes names
    /// such as "TCP" here.
    /// </summary>
    public virtual IPortDriver SearchPortDriver(string name)
    {
        var assembly = Assembly.GetExecutingAssembly();
        var allDriverTypes = assembly.GetExportedTypes()
                                     .Where(
                                             x => x.GetInterfaces()
                                                   .Contains(typeof(IPortDriver)));

        foreach (var item in allDriverTypes)
        {
            if (item.Name != name || item.FullName is null)
            {
                continue;
            }

            if (assembly.CreateInstance(item.FullName) is IPortDriver portDriver)
            {
                return portDriver;
            }
        }

        throw new ApplicationException("Port driver not found: " + name);
    }

    /// <summary>
    /// Lists the DeviceName of production-filtered IDevice types that expose a static PortTypes and
    /// have a positive FirmwareId.
    /// </summary>
    public virtual List<string> GetDevices(string portName)
    {
        var devices = new List<string>();
        var assembly = Assembly.GetExecutingAssembly();

        var allDriverTypes = assembly.GetExportedTypes()
                                     .Where(
                                             x => x.GetInterfaces()
                                                   .Contains(typeof(IDevice)))
                                     .Where(Devices.ProductionFilter.ProductionFilter.IsInProduction);

        var driverTypes = allDriverTypes;
        foreach (var item in driverTypes)
        {
            // Types without a static PortTypes property are skipped before GetStaticProperty is
            // called on them.
            if (!item.HasStaticProperty(nameof(IDevice.PortTypes)))
            {
                continue;
            }

            var portTypes = item.GetStaticProperty<string>(nameof(IDevice.PortTypes));
            var firmwareId = item.GetStaticProperty<int>(nameof(IDevice.FirmwareId));
            if (firmwareId > 0)
            {
                // The match works in both directions: PortTypes may contain portName, or portName
                // may contain the whole PortTypes string.
                if (portTypes.Contains(portName) || portName.Contains(portTypes))
                {
                    var name = item.GetStaticProperty<string>(nameof(IDevice.DeviceName));
                    devices.Add(name);
                }
            }
        }

        return devices;
    }

    /// <summary>
    /// Each of these four members is a hook for platform-specific factories and always throws here.
    /// </summary>
    public virtual List<string> GetUsbPorts()
    {
        throw new NotSupportedException("GetUsbPorts must be used in a platform dependent factory class");
    }

    public virtual List<string> GetComPorts()
    {
        throw new NotSupportedException("GetComPorts must be used in a platform dependent factory class");
    }

    public virtual List<string> GetNfcReader(IResourceLocker Lock, List<string> ignorePorts)
    {
        throw new NotSupportedException("GetNfcReader must be used in a platform dependent factory class");
    }

    public virtual List<string> GetKnownNfcReader()
    {
        throw new NotSupportedException("GetKnownNfcReader must be used in a platform dependent factory class");
    }
}
