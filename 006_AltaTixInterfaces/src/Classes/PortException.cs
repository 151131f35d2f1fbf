/*
 * Exception that carries an ErrorCode next to its message, so handlers can branch on the code
 * instead of the text.
 */
using AltaTix.Interfaces.Enums;

namespace AltaTix.Interfaces.Classes
{
    public class PortException : Exception
    {
        public ErrorCode ResultCode { get; set; }

        public PortException(ErrorCode resultCode, string message)
            : base(message)
        {
            ResultCode = resultCode;
        }
    }
}
