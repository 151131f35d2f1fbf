/*
 * Two-point temperature adjustment: from two reference/nominal pairs in TempAquire it computes a
 * new Offset and CoefficientA in TempCoeff, keeping CoefficientB and Importance. Counts follow the
 * model 100·(1 + A·T + B·T²)·(Importance + Offset). Both properties must be set before
 * CalcTempCoeff, which also may swap the two points in TempAquire.
 */
using AltaTix.Interfaces.Classes;
using System;
using static IxlaVia.HygroClip;

namespace AltaTix.Device
{
    public class TempAdjust2Pt
    {
        // Input
        public DeviceTempAquire TempAquire { get; set; }

        // Output
        public DeviceTempCoefficients TempCoeff { get; set; } 
        
        public void CalcTempCoeff()
        {
            float fA;

            float fB = TempCoeff.CoefficientB;

            // Puts the reference with the smaller magnitude first: the offset is fitted at point 1
            // and A at point 2.
            if (Math.Abs(TempAquire.RefValue1) > Math.Abs(TempAquire.RefValue2))
            {
                ReorderValues();
            }
            float Offset1;
            // Counts come from the nominal values using the coefficients and Offset as they were
            // before adjustment.
            int Count1 = CalcCount(TempAquire.NominalValue1);
            int Count2 = CalcCount(TempAquire.NominalValue2);
            TempCoeff.Offset = 0;
            // Offset and A are refined alternately for 9 passes: offset from point 1 with the
            // current A, then A from point 2 with that offset.
            for (int i = 0; i <= 8; i++) // Loop 9 times
            {
                Offset1 = CalcOffset(TempAquire.RefValue1, Count1);
                TempCoeff.Offset = Offset1;
                float x = Count2 / (TempCoeff.Importance + TempCoeff.Offset);
                float T = TempAquire.RefValue2;
                // Avoids dividing by zero; after reordering, RefValue2 is 0 only if both
                // references are 0.
                if (T == 0)
                    T = 0.001f;
                // Solves x = 100·(1 + A·T + B·T²) for A.
                fA = (x - 100 - 100 * fB * (float)Math.Pow(T, 2)) / (100 * T);
                TempCoeff.CoefficientA = fA;

            }
        }

        private float CalcOffset(float Temp, int Count)
        {
            float A = TempCoeff.CoefficientA;
            float B = TempCoeff.CoefficientB;
            float x = 100 * (1 + A * Temp + B * Temp * Temp);
            // Inverts the count model: Offset = Count / (100·(1 + A·T + B·T²)) − Importance.
            return (Count / x - TempCoeff.Importance);
        }

        private void ReorderValues()
        {
            float t;
            t = TempAquire.RefValue1;
            TempAquire.RefValue1 = TempAquire.RefValue2;
            TempAquire.RefValue2 = t;
            t = TempAquire.NominalValue1;
            TempAquire.NominalValue1 = TempAquire.NominalValue2;
            TempAquire.NominalValue2 = t;
        }

        private int CalcCount(float Temp)
        {
            float A = TempCoeff.CoefficientA;
            float B = TempCoeff.CoefficientB;
            // The int cast truncates toward zero, dropping any fractional count.
            int x = (int)(100 * (1 + A * Temp + B * Temp * Temp) * (TempCoeff.Importance + TempCoeff.Offset));
            return x;
        }
    }
}
