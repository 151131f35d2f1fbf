using AltaTix.Interfaces.Enums;
namespace AltaTix.Device
{
    /// <summary>LDP.FP adjustment class.</summary>
    public class LdpFpAdjust : LdpDpAdjust
    {

        /// <summary>Measure point value type.</summary>
        public override MeasurePointType ValueType => MeasurePointType.FrostPoint;

        protected override bool IsFrostPoint { get => true; }
    }
 }
