/*
 * Reuses the PF5 drivers under the PF4 name and IxlaVia id. It replaces their adjust list with one
 * differential-pressure adjust, and PF4_V2 also reports version 2. The static members are hidden
 * with new, so a lookup through the PF5 type still returns the PF5 values.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using IxlaVia;
using IxlaVia.PF5;

namespace AltaTix.Device
{
    public class PF4 : PF5
    {
        public new static string DeviceName { get { return "PF4"; } } 
        public new static string IxlaViaId { get { return "C20";} }
        
        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
        }
    }

    public class PF4_V2 : PF5_V2
    {
        public new static string DeviceName { get { return "PF4"; } }
        public new static string IxlaViaId { get { return "C20"; } }
        public new static int Version { get { return 2; } }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
        }
    }
}
