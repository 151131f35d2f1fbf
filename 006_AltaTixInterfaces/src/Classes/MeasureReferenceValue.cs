/*
 * Holds a float reference value with a name. The parameterless constructor leaves the name empty
 * and the value zero, and ToString returns only the name, without the value.
 */
namespace AltaTix.Interfaces.Classes
{
    public class MeasureReferenceValue
    {
        public string ReferenceName { get; set; } = "";

        public MeasureReferenceValue() { }

        public MeasureReferenceValue(string referenceName, float value)
        {
            ReferenceName = referenceName;
            Value = value;
        }

        public float Value { get; set; }

        public override string ToString()
        {
            return ReferenceName;
        }
    }
}
