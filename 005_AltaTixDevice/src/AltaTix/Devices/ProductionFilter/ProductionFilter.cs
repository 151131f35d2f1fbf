/*
 * Decides whether a device type counts as in production by reading its static FirmwareId property
 * and looking it up in a fixed exclusion set, which holds only the id 4.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ProductionFilter;

public static class ProductionFilter
{
    private static readonly HashSet<ushort> _ProductionFilter = new HashSet<ushort>
    {
        4
    };

    /// <summary>
    /// Prüft den produktiven Status eines Device.
    /// </summary>
    /// <param name="device"></param>
    /// <returns></returns>
    public static bool IsInProduction(this IDevice? device) =>  IsInProduction(device.GetType());

    public static bool IsInProduction(Type? deviceType)
    {
        var firmwareId = TypeExtensions.GetStaticProperty<int>(deviceType, nameof(IDevice.FirmwareId));
        // The id is cast to ushort before the lookup. A listed id returns false; any other id
        // returns true.
        return !_ProductionFilter.Contains((ushort)firmwareId);
    }

    
}
