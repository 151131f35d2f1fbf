/*
 * Converts BL1 device settings between this editable property set and a BL1DeviceProperties
 * protocol object. DeSerializeProperties has _Properties parse a received string. It then copies
 * alarms 1 and 2 into the inherited properties, and alarms 3 and 4, the display period,
 * description, temperature unit and menu-key mode into this object. SerializeProperties copies the
 * same values back and returns the protocol object's string array. Both directions go through the
 * single _Properties instance created with the object.
 */
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia;
using IxlaVia.HL1;
using System.ComponentModel;

namespace AltaTix.Device
{
    /// <summary>
    /// Adds a calculated-value alarm, a pressure alarm and the display switch period to the
    /// inherited HL1 set; the Category attributes group them in a property grid.
    /// </summary>
    public class Bl1MultiProperties : Hl1MultiProperties
    {
        [Category("Alarm Calc")]
        public bool Alarm3Enable { get; set; }
        [Category("Alarm Calc")]
        public float Alarm3Hi { get; set; }
        [Category("Alarm Calc")]
        public float Alarm3Low { get; set; }
        [Category("Alarm Calc")]
        public float Alarm3Hysterese { get; set; }
        [Category("Alarm Pressure")]
        public bool Alarm4Enable { get; set; }
        [Category("Alarm Pressure")]
        public float Alarm4Hi { get; set; }
        [Category("Alarm Pressure")]
        public float Alarm4Low { get; set; }
        [Category("Alarm Pressure")]
        public float Alarm4Hysterese { get; set; }
        [Category("Device")]
        public uint AutoSwitchDisplayPeriod { get; set; }

        /// <summary>
        /// Shared by both directions and kept for the object's lifetime instead of being built per
        /// call.
        /// </summary>
        protected IxlaVia.HL1.BL1DeviceProperties _Properties = new BL1DeviceProperties();

        public Bl1MultiProperties()
        {

        }

        protected override void DeSerializeProperties(ref string rx)
        {
            // Parsing must come first, because every assignment below reads from _Properties; rx
            // is passed by reference so SetData can consume it.
            _Properties.SetData(ref rx);
            // Alarms 1 and 2 are declared in the base class; the protocol side names hysteresis
            // "Hy" while this class uses "Hysterese".
            base.Alarm1Enable = _Properties.Alarm1Enable;
            base.Alarm1Hi     = _Properties.Alarm1Hi;
            base.Alarm1Low    = _Properties.Alarm1Low;
            base.Alarm1Hysterese = _Properties.Alarm1Hy;

            base.Alarm2Enable = _Properties.Alarm2Enable;
            base.Alarm2Hi     = _Properties.Alarm2Hi;
            base.Alarm2Low = _Properties.Alarm2Low;
            base.Alarm2Hysterese = _Properties.Alarm2Hy;

            Alarm3Enable = _Properties.Alarm3Enable;
            Alarm3Hi     = _Properties.Alarm3Hi;
            Alarm3Low    = _Properties.Alarm3Low;
            Alarm3Hysterese = _Properties.Alarm3Hy;

            Alarm4Enable = _Properties.Alarm4Enable;
            Alarm4Hi     = _Properties.Alarm4Hi;
            Alarm4Low    = _Properties.Alarm4Low;
            Alarm4Hysterese = _Properties.Alarm4Hy;
            AutoSwitchDisplayPeriod = _Properties.AutoSwitchDisplayPeriod;
            Description   = _Properties.Description;
            UnitTemp      = _Properties.UnitTemp;

            MenuKeyOnlyMode = _Properties.MenuKeyOnlyMode;
        }

        protected override string[] SerializeProperties()
        {
            // All fields have to be assigned before GetData runs, since GetData builds its output
            // from the current state of _Properties.
            _Properties.Alarm1Enable = Alarm1Enable;
            _Properties.Alarm1Hi  = Alarm1Hi;
            _Properties.Alarm1Low = Alarm1Low;
            _Properties.Alarm1Hy  = Alarm1Hysterese;

            _Properties.Alarm2Enable = Alarm2Enable;
            _Properties.Alarm2Hi  = Alarm2Hi;
            _Properties.Alarm2Low = Alarm2Low;
            _Properties.Alarm2Hy  = Alarm2Hysterese;

            _Properties.Alarm3Enable = Alarm3Enable;
            _Properties.Alarm3Hi  = Alarm3Hi;
            _Properties.Alarm3Low = Alarm3Low;
            _Properties.Alarm3Hy  = Alarm3Hysterese;

            _Properties.Alarm4Enable = Alarm4Enable;
            _Properties.Alarm4Hi  = Alarm4Hi;
            _Properties.Alarm4Low = Alarm4Low;
            _Properties.Alarm4Hy = Alarm4Hysterese;
            _Properties.AutoSwitchDisplayPeriod = AutoSwitchDisplayPeriod;
            _Properties.Description = Description;
            _Properties.UnitTemp    = UnitTemp;

            _Properties.MenuKeyOnlyMode = MenuKeyOnlyMode;

            return _Properties.GetData();
        }
    }
}
