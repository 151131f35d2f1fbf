/*
 * Protocol layer over an IPortDriver. It builds a stream from a command and payload, extracts the
 * payload from port data, and runs read or write exchanges for readable and writeable objects,
 * either synchronously or asynchronously.
 */
namespace AltaTix.Interfaces.Interface
{
    public interface IProtocol
    {
        IPortDriver PortDriver { get; set; }
        string DeviceAddress { get; set; }

        MemoryStream GetProtocollStream(byte[] command, MemoryStream payload);

        MemoryStream GetPayload(MemoryStream portData);

        void Transceive(IReadable deviceData);
        void Transceive(IWriteable deviceData);
        Task TransceiveAsync(IReadable deviceData);
        Task TransceiveAsync(IWriteable deviceData);
    }
}
