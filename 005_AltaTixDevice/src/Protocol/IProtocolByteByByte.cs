/*
 * Lets a device send a writable item to the hardware one byte at a time.
 */
using System.Threading.Tasks;

namespace AltaTix.Device.Protocol
{
    public interface IProtocolByteByByte
    {
        Task TransceiveByteByByteAsync(AltaTix.Interfaces.Interface.IWriteable deviceData);
    }
}
