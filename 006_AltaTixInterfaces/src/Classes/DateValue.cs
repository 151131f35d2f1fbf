/*
 * Pairs a timestamp with a float; both members are required.
 */
namespace AltaTix.Interfaces.Classes
{
    public class DateValue
    {
        public required DateTime Date { get; set; }
        public required float Value { get; set; }
    }
}
