/*
 * IReadable variant whose read commands are prepared for a given maximum length.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface ILimitedReadable : IReadable
    {
        void InitReadCommands(int maxLength);
    }

}
