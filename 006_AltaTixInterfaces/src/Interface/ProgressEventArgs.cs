/*
 * Event data that reports progress as a count against a maximum, with a derived percentage.
 */
namespace AltaTix.Interfaces.Interface
{
    public class ProgressEventArgs : EventArgs
    {  
        public int ProgressPercent
        {
            get
            {
                // Uses integer division, so progress 3 of 8 gives 300 / 8 = 37, truncated. A
                // MaxValue of zero throws DivideByZeroException.
                return (this.Progress * 100 / this.MaxValue);
            }
        }
        public int Progress { get; set; }

        public int MaxValue { get; set; }

        public ProgressEventArgs(int progress, int maxValue)
        {
            Progress = progress;
            MaxValue = maxValue;
        }
    }
}
