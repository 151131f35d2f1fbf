/*
 * Intermediate base for the Hc2 adjust classes. Its only addition is a reset timeout that returns
 * DefaultResetAdjustTimeout unless a subclass overrides it.
 */
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

namespace AltaTix.Device
{
    public abstract class Hc2AdjustBase: AdjustBase
    {
        protected virtual int ResetAdjustTimeout { get { return DefaultResetAdjustTimeout; } }
        protected Hc2AdjustBase()
            : base()
        {
        }
    }
}
