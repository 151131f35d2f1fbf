/*
 * Converts between relative humidity, temperature and dew or frost point with a
 * saturation-pressure formula. f32Calc_PS gives saturation pressure from an absolute temperature,
 * and f32Partial_Pressure_E scales it by humidity. CalcDp iterates temperature until the
 * saturation pressure matches that partial pressure, and CalcHumi searches for the humidity by
 * calling CalcDp repeatedly. Temperatures enter and leave in degrees Celsius and humidity is in
 * percent; the frostPoint flag multiplies each saturation pressure by a temperature-dependent
 * factor of at most 1.
 */
using System;

namespace AltaTix.Device
{
    /// <summary>
    /// Dew point and humidity conversions for LDP (Low Dew Point)
    /// </summary>
    public class LdpCalculator
    {
        /// <summary>
        /// Celsius-to-Kelvin offset, added on entry to CalcDp and f32Saturation_Pressure_Ew and
        /// removed again before CalcDp returns.
        /// </summary>
        private static float KELVIN = 273.16f;
        private static float f32KC = -2892.3694f;
        private static float f32KD = -2.892736f;
        private static float f32KE = (float)-4.9369726E-03f;
        private static float f32KF = (float)5.606905E-06f;
        private static float f32KG = (float)-4.645869E-09f;
        private static float f32KH = (float)3.7874E-12f;
        private static float f32KI = 19.426044f;

        public static float CalcDp(float humi, float temp, bool frostPoint)
        {
            // it's a kind of a magic
            // taken from convert.pas in LOWDP.EXE
            // check magic formula entries
            float f32TI, f32TX, f32P, f32PC, f32FX, f32PS, f32PX;
            Int32 i32Loop = 0;
            // The search starts at the air temperature itself, in Kelvin; at 100 % humidity
            // without frost correction the first residual f32FX is zero, so f32PX is 0 and the
            // result equals temp.
            f32TX = temp + KELVIN;
            f32P = f32Partial_Pressure_E(humi, temp);
            do
            {
                f32PC = f32Calc_PS(f32TX);
                if (frostPoint)
                    f32PC *= 1 - 0.01154f * Convert.ToSingle(Math.Pow(Math.Abs(f32TX - KELVIN), 0.9f));
                f32FX = f32PC - f32P;
                f32TX += 0.05f; // damn magic 
                f32PS = f32Calc_PS(f32TX);
                if (frostPoint)
                    f32PS *= 1 - 0.01154f * Convert.ToSingle(Math.Pow(Math.Abs(f32TX - KELVIN), 0.9f));
                f32TI = f32PS - f32P;
                f32TX -= 0.05f;
                // Secant step: the residuals at T and at T + 0.05 give the slope, so the
                // correction is 0.05·f(T)/(f(T+0.05)−f(T)); the loop ends once a step is smaller
                // than 0.02 K.
                f32PX = 0.05f * f32FX / (f32TI - f32FX);
                f32TX -= f32PX;
            } while (Math.Abs(f32PX) >= 0.02f && i32Loop < 10);

            f32TX -= KELVIN;
            return f32TX; //DP achieved
        }

        /// <summary>
        /// Saturation pressure at the given temperature.
        /// </summary>
        private static float f32Saturation_Pressure_Ew(float f32Temp)
        {
            return f32Calc_PS(f32Temp + KELVIN);
        }
        private static float f32Partial_Pressure_E(float f32Humi, float f32Temp)
        {
            // Humidity is floored at 0.001 %, so the partial pressure never becomes zero or
            // negative.
            if (f32Humi < 0.001f)
            {
                f32Humi = 0.001f;
            }
            var f32PEW = f32Saturation_Pressure_Ew(f32Temp);
            return f32Humi * f32PEW / 100;
        }
        private static float f32Calc_PS(float f32TX)
        {
            //it's a kind of a magic
            //taken from convert.pas in LOWDP.EXE
            //check magic formula entries

            float f32PX;
            // Evaluates log10 of saturation pressure as KC/T + KD·log10 T + KE·T + KF·T² + KG·T³ +
            // KH·T⁴ + KI, with f32Temp accumulating the powers of T, then returns 10 raised to
            // that value.
            float f32Temp = f32TX;
            f32PX = f32KC / f32TX;
            f32PX += f32KD * Convert.ToSingle(Math.Log10(f32TX));
            f32PX += f32KE * f32TX;
            f32Temp *= f32TX;
            f32PX += f32KF * f32Temp;
            f32Temp *= f32TX;
            f32PX += f32KG * f32Temp;
            f32Temp *= f32TX;
            f32PX += f32KH * f32Temp;
            f32PX += f32KI;
            return Convert.ToSingle(Math.Pow(10.0, f32PX));
        }

        public static float CalcHumi(float TempValue, float DpValue, bool isFp)
        {
            try
            {
                var f32TempIn = TempValue;
                var f32DpIn = DpValue;
                var f32HumiSim = 0f;
                float f32DpSim;
                do
                {
                    // Coarse pass: humidity rises in whole-percent steps from 1 until the
                    // simulated dew point first exceeds the target.
                    f32HumiSim++;
                    f32DpSim = CalcDp(f32HumiSim, f32TempIn, isFp);
                } while (f32DpSim <= f32DpIn);

                // Fine pass: walks back down from that humidity until the simulated dew point is
                // at or below the target; the step shrinks tenfold as humidity falls below 0.1,
                // 0.01, 0.001, 0.0001 and 0.00001, so very dry targets still resolve.
                var f32Correction = 0.0001f;
                do
                {
                    f32HumiSim -= f32Correction;
                    f32DpSim = CalcDp(f32HumiSim, f32TempIn, isFp);

                    if (f32HumiSim < 0.1)
                    {
                        f32Correction = 0.00001f;
                    }

                    if (f32HumiSim < 0.01)
                    {
                        f32Correction = 0.000001f;
                    }

                    if (f32HumiSim < 0.001)
                    {
                        f32Correction = 0.0000001f;
                    }

                    if (f32HumiSim < 0.0001)
                    {
                        f32Correction = 0.00000001f;
                    }

                    if (f32HumiSim < 0.00001)
                    {
                        f32Correction = 0.000000001f;
                    }
                } while (f32DpIn <= f32DpSim);

                return f32HumiSim;

            }
            catch (Exception)
            {
                // Any exception in either search is reported as NaN rather than thrown.
                return float.NaN;
            }
        }




    }
}
