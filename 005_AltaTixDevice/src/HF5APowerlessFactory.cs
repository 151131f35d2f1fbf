/*
 * HF5A-specific powerless factory properties; everything is inherited from
 * PowerlessFactoryPropertyBase.
 */
using AltaTix.Device;
using AltaTix.Devices.CommandBase;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class HF5APowerlessFactory:PowerlessFactoryPropertyBase
    {
    }
}
