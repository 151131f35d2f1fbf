/*
 * Reuses the PF5-HC2 drivers under the PF4-HC2 name and IxlaVia id. Each variant's adjust list
 * holds HC2 humidity and temperature adjusts with Index 1, plus the differential-pressure adjust.
 * PF4HC2_V2 also reports version 2. Because the statics are hidden with new, a lookup through the
 * PF5-HC2 type still returns the PF5 values.
 */
using AltaTix.Device;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class PF4HC2 : PF5HC2
    {
        public new static string DeviceName { get { return "PF4-HC2"; } }
        public new static string IxlaViaId { get { return "C26"; } }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new Hc2HumiAdjustHcc() { Driver = this, Index = 1 });
            Adjust.Add(new Hc2TempAdjustHcc() { Driver = this, Index = 1 });
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
        }
    }

    public class PF4HC2_V2 : PF5HC2_V2
    {
        public new static string DeviceName { get { return "PF4-HC2"; } }
        public new static string IxlaViaId { get { return "C26"; } }
        public new static int Version { get { return 2; } }

        public override void InitAdjust()
        {
            Adjust = new List<IAdjust>();
            Adjust.Add(new Hc2HumiAdjustHcc() { Driver = this, Index = 1 });
            Adjust.Add(new Hc2TempAdjustHcc() { Driver = this, Index = 1 });
            Adjust.Add(new Pf4DiffPressureAdjust() { Driver = this });
        }
    }
}
