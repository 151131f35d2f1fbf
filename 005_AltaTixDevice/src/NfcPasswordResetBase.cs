/*
 * An abstract, write-only base that only labels password reset commands.
 */
using wDevicePortable.Attributes;
using AltaTix.Device;

namespace AltaTix.Device
{
    [ClassNiceName("Password reset")]
    public abstract class NfcPasswordResetBase : WriteOnlyPropertyBase
    {
    }
}
