/*
 * Gives the HF5A its own EEPROM data type; its behaviour comes from PowerlessEepromDataBase.
 */
using AltaTix.Devices.ZalroTro.CommandBase;

namespace AltaTix.Device
{
    public class HF5APowerlessEepromData : PowerlessEepromDataBase
    {
    }
}
