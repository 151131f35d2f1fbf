/*
 * Narrows the HC2A device model to the HC2A-B probe by turning features off rather than adding
 * any. Its characteristic object reports no write protection, RS485 addressing, calibration or
 * adjustment. Its overrides filter calculation choices, answer protection and address requests
 * with "NotSupported", and bound temperature-driven analog output limits by the selected
 * temperature unit.
 */
using AltaTix.Interfaces.Interface;
using static IxlaVia.HygroClip;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Threading.Tasks;

namespace AltaTix.Device
{
    /// <summary>
    /// Capabilities supported by the HC2A-B probe.
    /// </summary>
    public class HC2A_B_Characteristic : HC2Characteristic
    {
        /// <summary>
        /// HC2A-B does not support write protection.
        /// </summary>
	    public override bool WriteProtection => false;

        /// <summary>
        /// HC2A-B does not support RS485 addressing.
        /// </summary>
	    public override bool Rs485Address => false;

        /// <summary>
        /// HC2A-B does not support calibration.
        /// </summary>
	    public override bool Calibrate => false;

        /// <summary>
        /// HC2A-B does not support adjustment.
        /// </summary>
	    public override bool Adjust => false;
    }

    /// <summary>
    /// Implementation of the HC2A-B.
    /// This variant does not support Display, Relais, or Write Protection.
    /// </summary>
    public class HC2A_B : HC2A
    {
        public static string DeviceName => "HC2A-B";
        public static string IxlaViaId => "F27";

        public override IDeviceCharacteristic Characteristic { get; }

        /// <summary>
        /// Comma-separated list with a trailing comma; the entries are property names to hide, some
        /// of them containing spaces.
        /// </summary>
        public override string HiddenProperties { get; } = "Display,Relais,EnableHumiLimit,UserProtocol,Endstufe,FixValueHumi,FixValueTemp,Alarm Humi,Alarm Temp,Alarm Calc,";

        /// <summary>
        /// Calculations supported by HC2A-B.
        /// </summary>
        private static readonly HashSet<string> _SupportedCalculations = new()
        {
            "CALC_NONE",
            "CALC_DEWPOINT_DP"
        };

        /// <summary>
        /// Default constructor for HC2A-B.
        /// </summary>
        public HC2A_B()
        {
            // Assigned here because the getter-only property can be set only during construction.
            Characteristic = new HC2A_B_Characteristic();
        }

        public override bool IsEnumValueSupported(Type enumType, string enumValueName)
        {
            // Matches on the type's simple name, so any enum named eCalculation is filtered,
            // whatever its namespace.
            if (enumType.Name == "eCalculation")
            {
                // Only the two listed names pass; for example, a value named CALC_NONE is accepted
                // and any other calculation is rejected without asking the base class.
                return _SupportedCalculations.Contains(enumValueName);
            }

            return base.IsEnumValueSupported(enumType, enumValueName);
        }

        /// <summary>
        /// Completes at once with "NotSupported" and never contacts the device; callers must check
        /// the returned string.
        /// </summary>
        public override Task<string> SetDeviceProtectionAsync(bool status, string password)
        {
            return Task.FromResult("NotSupported");
        }

        public override Task<string> SetRs485AddressAsync(int address)
        {
            return Task.FromResult("NotSupported");
        }

        public override IEnumerable<Attribute> GetAdditionalPropertyAttributes(string propertyName, object? propertyData = null)
        {
            if (propertyData is DeviceProperties props)
            {
                // The limit properties of output 1 count only while output 1 is set to
                // temperature, and the same holds for output 2 below.
                bool isTempOutput = (propertyName == nameof(DeviceProperties.Out1Low) || propertyName == nameof(DeviceProperties.Out1Hi))
                    && props.Out1Select == DeviceProperties.eDataSelect.Temp;
                
                if (!isTempOutput)
                {
                    isTempOutput = (propertyName == nameof(DeviceProperties.Out2Low) || propertyName == nameof(DeviceProperties.Out2Hi))
                        && props.Out2Select == DeviceProperties.eDataSelect.Temp;
                }

                if (isTempOutput)
                {
                    const int minCelsius = -40;
                    const int maxCelsius = 80;
                    const int maxFahrenheit = 176;

                    // 80 °C equals 176 °F, and -40 is the same in both scales, so one lower bound
                    // serves both units.
                    int max = props.UnitTemp == DeviceProperties.eTempUnit.Farenheit ? maxFahrenheit : maxCelsius;

                    return new[] { new RangeAttribute(minCelsius, max) };
                }
            }

            // Non-temperature outputs, or property data that is not DeviceProperties, fall back to
            // the base rules.
            return base.GetAdditionalPropertyAttributes(propertyName, propertyData);
        }

        public override void InitAdjust()
        {
            // Replaces any adjustment data with an empty collection, matching the Adjust
            // capability reported as false.
            Adjust = [];
        }
    }
}
