/*
 * ApplicationException that pairs its message with a plain integer result code, which can be
 * changed after construction.
 */
namespace AltaTix.Interfaces.Classes
{
    public class ProtocolException : System.ApplicationException
    {
        public int ResultCode { get; set; }

        public ProtocolException(int resultCode, string message)
            : base(message)
        {
            ResultCode = resultCode;
        }
    }
}
