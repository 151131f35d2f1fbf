/*
 * Low-power operating modes, stored as a single byte each.
 */
namespace AltaTix.Devices.Enums
{
    public enum LowPowerMode : byte
    {
        Off = 0,
        LowPower = 1,
        SingleShot = 2
    };
}
