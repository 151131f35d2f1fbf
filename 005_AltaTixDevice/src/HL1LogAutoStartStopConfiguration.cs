/*
 * Converts between device-neutral AutoStartSettings and the HL1 logging auto-start and auto-stop
 * configuration, and passes through its read and write commands. One wrapped configuration object
 * holds the state for both directions, so the last parsed or serialized values remain in it.
 */
using AltaTix.Interfaces.Interface;
using IxlaVia.HL1;

namespace AltaTix.Device
{
    public class HL1LogAutoStartStopConfiguration
    {
        HL1DeviceLogAutoStartStopConfig _LoggSettings = new();

        public HL1LogAutoStartStopConfiguration()
        {
        }

        public string[] WriteCommand => _LoggSettings.WriteCommand;
        public string ReadCommand => _LoggSettings.ReadCommand;

        /// <summary>
        /// Parses the received text into the wrapped configuration, then copies its four start and
        /// stop fields into a new settings object.
        /// </summary>
        public AutoStartSettings DeSerialize(ref string rx)
        {
            _LoggSettings.SetData(ref rx);
            return new AutoStartSettings()
            {
                AutoStartEnable = _LoggSettings.AutoStartEnable,
                AutoStartTime = _LoggSettings.AutoStartTime,
                AutoStopEnable = _LoggSettings.AutoStopEnable,
                AutoStopTime = _LoggSettings.AutoStopTime
            };
        }
        /// <summary>
        /// Copies the four fields into the wrapped configuration, then returns the data it produces
        /// from them for sending.
        /// </summary>
        public string[] Serialize(AutoStartSettings autoStartSettings)
        {
            _LoggSettings.AutoStartEnable = autoStartSettings.AutoStartEnable;
            _LoggSettings.AutoStartTime = autoStartSettings.AutoStartTime;
            _LoggSettings.AutoStopEnable = autoStartSettings.AutoStopEnable;
            _LoggSettings.AutoStopTime = autoStartSettings.AutoStopTime;

            return _LoggSettings.GetData();
        }        

    }
}
