/*
 * NFC port driver interface. Its two constants name the values for TransceiveDirection, and
 * CheckPowerAsync asynchronously returns a Boolean.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface INfcPortDriver : IPortDriver
    {
        public const byte ReadDirection = 1;
        public const byte WriteDirection = 2;

        public byte TransceiveDirection { get; set; }

        Task<Boolean> CheckPowerAsync();
    }
}
