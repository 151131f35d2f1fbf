/*
 * Read-only measurement record that adds a serial number, the measured values and a status text to
 * readable properties.
 */
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public abstract class MeasureDataBase : ReadOnlyPropertyBase, IMeasureData
    {
        public int Serial { get; set; }
        public List<MeasureValue> MeasureValues { get; set; } = [];
        public string Status { get; set; } = "";
    }
}
