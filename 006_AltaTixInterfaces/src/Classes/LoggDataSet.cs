/*
 * Ties one measure point type to its alarm switch, its low and high alarm limits and a list of
 * timestamped values that starts empty.
 */
using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Classes
{
    public class LoggDataSet
    {
        public MeasurePointType Parameter { get; set; }
        public bool AlarmEnable { get; set; }
        public float AlarmLow { get; set; }
        public float AlarmHigh { get; set; }
        public List<DateValue> Values { get; set; } = new List<DateValue>();
    }
}
