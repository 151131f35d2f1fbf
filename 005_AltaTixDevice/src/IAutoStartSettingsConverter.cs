/*
 * Converts auto-start settings to and from their string form for device transfer.
 */
namespace AltaTix.Device
{
    public interface IAutoStartSettingsConverter
    {
        void DeSerializeAutoStart(ref string rx);
        string[] SerializeAutoStart();
    }
}
