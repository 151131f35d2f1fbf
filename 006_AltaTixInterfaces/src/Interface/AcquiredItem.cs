/*
 * One acquired point: its timestamp, reference value and measured value.
 */
namespace AltaTix.Interfaces.Interface
{
    public class AcquiredItem 
    {
        public DateTime Time { get; set; }
        public float Reference { get; set; }
        public float Measured { get; set; }
    }
}
