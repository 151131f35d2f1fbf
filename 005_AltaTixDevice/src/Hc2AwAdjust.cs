/*
 * Turns the Hc2HumiAdjust logic into Aw adjustment by scaling reference arrays and raw acquired
 * values.
 */
using System;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

namespace AltaTix.Device
{
    public class Hc2AwAdjust:Hc2HumiAdjust
    {
        public override MeasurePointType ValueType {   get { return MeasurePointType.Aw; } }
        public Hc2AwAdjust()
        {
            _Adjust.RefValueResolution = 4;
        }

        /// <summary>
        /// Multiplies by 0.01, while SetFloatArray multiplies by 100, so each undoes the other. For
        /// example, 45 becomes 0.45 and 0.45 becomes 45.
        /// </summary>
        protected override float[] GetFloatArray(float[] values, int length)
        {
            return SetFloatArray(values, length, .01F);
        }

        protected override float[] SetFloatArray(float[] values, int length)
        {
            return SetFloatArray(values, length, 100f);
        }

        /// <summary>
        /// Copies only the first length entries. If values is shorter than length, it throws
        /// IndexOutOfRangeException.
        /// </summary>
        private float[] SetFloatArray(float[] values, int length, float factor)
        {
            var refs = new float[length];
            for (int i = 0; i < length; i++)
            {
                refs[i] = values[i]* factor;
            }
            return refs;
        }

        /// <summary>
        /// Divides the raw value by 10000. For example, 4500 becomes 0.45.
        /// </summary>
        protected override float GetAcquiredFloat(ushort value)
        {
            return value/10000f;
        }
    }
}
