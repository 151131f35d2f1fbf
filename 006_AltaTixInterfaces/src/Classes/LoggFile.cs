/*
 * Describes one log file by name, index, start time and size.
 */
namespace AltaTix.Interfaces.Classes
{
    public class LoggFile
    {
        public string Name { get; set; } = "";
        public int Index { get; set; }
        public DateTime StartTime { get; set; }
        public int Size { get; set; }
    }
}
