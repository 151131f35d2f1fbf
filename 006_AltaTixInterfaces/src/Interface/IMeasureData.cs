/*
 * Result of a measurement read: a list of values, the device serial and a status text.
 */
using AltaTix.Interfaces.Classes;

namespace AltaTix.Interfaces.Interface
{
    public interface IMeasureData
    {
        List<MeasureValue> MeasureValues { get; set; }
        int Serial { get; set; }
        string Status { get; set; }
    }
}
