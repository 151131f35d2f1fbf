/*
 * Driver for the PF4-PT100, reusing the PF5-PT100 driver but with its own name and IxlaVia id, and
 * a PF4 differential-pressure adjustment in place of the PF5 one.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia;

namespace AltaTix.Device
{
    public class PF4PT100: PF5PT100
    {
        public static string DeviceName => "PF4-PT100";
        public static string IxlaViaId => "C23";

        public override void InitAdjust()
        {
            Adjust = new();
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
            Adjust.Add(new PF5TempAdjust() { Driver = this });
        }
    }
}
