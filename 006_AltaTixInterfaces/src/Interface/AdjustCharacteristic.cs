/*
 * Describes what an adjustment supports, using capability flags and numeric limits. Every flag
 * defaults to false except CanResetAdjust, which starts as true, and every float limit starts as
 * NaN.
 */
namespace AltaTix.Interfaces.Interface
{
    public class AdjustCharacteristic
    {
        /// <summary> Negativ Temperatur, relativer Wert<br/>
        /// Negative feuchte<br/>
        /// Negative pressure<br/>
        /// Negative diff pressure<br/>
        /// </summary>
        public bool CanNullAdjust { get; set; }
        public bool CanAdjust { get; set; }
        public bool CanAcquire { get; set; }
        public bool HasAdjustInfo { get; set; }
        public bool NeedsTemperature { get; set; }
        public bool HasCalibrationMode { get; set; }
        public bool NeedsManualInteraction { get; set; }
        public bool CanResetAdjust { get; set; } = true;

        /// <summary>
        /// NaN compares false with every number, so ordinary comparisons against an unset limit all
        /// return false. Use float.IsNaN to detect a limit that was never set.
        /// </summary>
        public float RefMaxValue { get; set; } = float.NaN;
        public float RefMinValue { get; set; } = float.NaN;
        public float DisallowedRangeMin { get; set; } = float.NaN;
        public float DisallowedRangeMax { get; set; } = float.NaN;
        public float MaxAdjustDiff { get; set; } = float.NaN;
    }
}
