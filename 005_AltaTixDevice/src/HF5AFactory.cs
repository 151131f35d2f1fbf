/*
 * Names the HF5A factory data; all its behaviour comes from FactoryPropertyBase.
 */
using System.ComponentModel;
using AltaTix.Device.CommandBase;

namespace AltaTix.Device
{
    [DisplayName("HF5A Factory Data")]
    public class HF5AFactory : FactoryPropertyBase
    {
    }
}
