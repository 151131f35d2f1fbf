/*
 * Extends the BL1 property set with an autostart and autostop schedule for logging, and reports
 * three parts for reading and writing. Both directions for the schedule go through the inherited
 * _LoggAutoStartStopConfig converter, using AutoStartSettings as the exchange object.
 */
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia;
using System;
using System.ComponentModel;

namespace AltaTix.Device
{
    public class Bl1MultiPropertiesV2 : Bl1MultiProperties , IAzAutoStartLoggingProperties
    {
        [Category("Autostart")]
        public bool AutoStartEnable { get; set; }
        [Category("Autostart")]
        public bool AutoStopEnable { get; set; }
        [Category("Autostart")]
        public DateTime AutoStartTime { get; set; }
        [Category("Autostart")]
        public DateTime AutoStopTime { get; set; }

        /// <summary>
        /// Browsable(false) keeps these counts out of a property grid.
        /// </summary>
        [Browsable(false)]
        public override int ReadPartsCount => 3;
        [Browsable(false)]
        public override int WritePartsCount => 3;

        public override void DeSerializeAutoStart(ref string rx)
        {
            // The converter consumes rx by reference and returns the four schedule values, which
            // ApplyAutoStartSettings then copies into the properties.
            AutoStartSettings config = _LoggAutoStartStopConfig.DeSerialize(ref rx);
            ApplyAutoStartSettings(config);
        }

        public override string[] SerializeAutoStart()
        {
            // Packs the four properties into an AutoStartSettings for the converter, the reverse
            // of ApplyAutoStartSettings.
            AutoStartSettings Settings = new AutoStartSettings()
            {
                AutoStartEnable = AutoStartEnable,
                AutoStartTime = AutoStartTime,
                AutoStopEnable = AutoStopEnable,
                AutoStopTime = AutoStopTime
            };

            return _LoggAutoStartStopConfig.Serialize(Settings);
        }

        private void ApplyAutoStartSettings(AutoStartSettings autoStartSettings)
        {
            AutoStartEnable = autoStartSettings.AutoStartEnable;
            AutoStartTime = autoStartSettings.AutoStartTime;
            AutoStopEnable = autoStartSettings.AutoStopEnable;
            AutoStopTime = autoStartSettings.AutoStopTime;
        }
    }
}
