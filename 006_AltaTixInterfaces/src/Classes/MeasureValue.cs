/*
 * Holds one reading: its measure point type, float value, flag byte and sensor. The four-argument
 * constructor sets all of these, while the parameterless one leaves them at their defaults, so
 * Sensor stays null until it is assigned.
 */
using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Classes
{
    public class MeasureValue
    {
        public MeasureValue()
        {
        }

        public MeasureValue(byte flag,
                    MeasurePointType measurePointType,
                    MeasureSensor sensor, float value)
        {
            Flag = flag;
            MeasurePointType = measurePointType;
            Sensor = sensor;
            Value = value;
        }


        public MeasurePointType MeasurePointType { get; set; }
        public float Value { get; set; }
        public byte Flag { get; set; }
        public MeasureSensor Sensor { get; set; }
    }
}
