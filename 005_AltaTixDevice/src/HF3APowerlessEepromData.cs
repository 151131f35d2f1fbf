/*
 * Adds no members to its powerless EEPROM data base.
 */
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    public class HF3APowerlessEepromData : PowerlessEepromDataBase
    {
    }
}
