/*
 * An abstract, write-only base that only labels password set commands.
 */
using wDevicePortable.Attributes;
using AltaTix.Device;

namespace AltaTix.Device
{
    [ClassNiceName("Password set")]
    public abstract class NfcPasswordSetBase : WriteOnlyPropertyBase
    {
    }
}
