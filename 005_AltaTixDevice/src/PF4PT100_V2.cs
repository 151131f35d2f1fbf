/*
 * Version 2 driver for the PF4-PT100, built on the PF5-PT100 version 2 driver with the PF4
 * differential-pressure adjustment.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia;

namespace AltaTix.Device
{
    public class PF4PT100_V2: PF5PT100_V2
    {
        public static string DeviceName => "PF4-PT100";
        public static string IxlaViaId => "C23";
        /// <summary>
        /// Hides the inherited static Version so this type reports 2.
        /// </summary>
        public static new int Version => 2;

        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
            Adjust.Add(new PF5TempAdjust() { Driver = this });
        }
    }
}
