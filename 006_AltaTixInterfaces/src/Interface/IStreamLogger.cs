/*
 * Logs a labelled memory stream, with an enable switch and a string Logging event.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IStreamLogger
    {
        event EventHandler<string> Logging;
        bool IsEnabled { get; set; }
        void Log(string label, MemoryStream stream);
    }
}
