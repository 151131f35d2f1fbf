/*
 * An abstract base that only labels device information commands through ClassNiceName.
 */
using wDevicePortable.Attributes;
using AltaTix.Device;


namespace AltaTix.Device
{
    [ClassNiceName("Device information")]
    public abstract class NfcDeviceInformationBase : PropertyBase
    {
    }
}
