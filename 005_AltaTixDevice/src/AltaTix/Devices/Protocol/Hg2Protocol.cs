/*
 * Frames read and write requests and runs one request/response exchange per call through the
 * assigned PortDriver, which must be set before any call. Each exchange first sets the receive
 * terminator to 0x0D so the driver's read ends there. It then builds a frame of command bytes,
 * payload and the 0x0D, 0x0A ending, writes it, and reads the reply. Read replies pass through the
 * overridable ReceiveProtocollStream hook and then go unchanged to the object's DeSerialize. A
 * write reply only has to be non-empty.
 */
using AltaTix.Device;
using System.IO;
using System.Threading.Tasks;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.Protocol
{
    public class Hg2Protocol : IProtocol
    {
        public IPortDriver PortDriver { get; set; }
        public int ReveiveAddress => 0;
        public string DeviceAddress { get; set; } = "";
        
        public void Transceive(IReadable deviceData)
        {
            // Set on every exchange, not once, so each read below stops at the terminator
            // regardless of what the driver was set to before.
            PortDriver.ReceiveTerminator = 0x0D;

            var txStream = GetTransmitReadStream(deviceData);
            PortDriver.Write(txStream);

            var rxStream = PortDriver.Read();
            ReceiveProtocollStream(rxStream);
            // The reply is handed over as read, with no framing bytes removed.
            deviceData.DeSerialize(rxStream);
        }

        public async Task TransceiveAsync(IReadable deviceData)
        {
            PortDriver.ReceiveTerminator = 0x0D;

            var txStream = GetTransmitReadStream(deviceData);
            await PortDriver.WriteAsync(txStream);

            var rxStream = await PortDriver.ReadAsync();
            ReceiveProtocollStream(rxStream);
            deviceData.DeSerialize(rxStream);
        }

        public void Transceive(IWriteable deviceData)
        {
            PortDriver.ReceiveTerminator = 0x0D;

            var txStream = GetTransmitWriteStream(deviceData);

            PortDriver.Write(txStream);

            var rxStream = PortDriver.Read();
            // A write reply is checked only for being empty; its contents are not parsed.
            ReceiveWriteStatus(rxStream);
        }

        public async Task TransceiveAsync(IWriteable deviceData)
        {
            PortDriver.ReceiveTerminator = 0x0D;


            var txStream = GetTransmitWriteStream(deviceData);

            await PortDriver.WriteAsync(txStream);

            var rxStream = await PortDriver.ReadAsync();
            ReceiveWriteStatus(rxStream);
        }

        private MemoryStream GetTransmitReadStream(IReadable deviceData)
        {
            var payload = new MemoryStream();
            deviceData.SerializeReadParameter(payload);
            return GetProtocollStream(deviceData.ReadCommand, payload);
        }

        private MemoryStream GetTransmitWriteStream(IWriteable deviceData)
        {
            var payload = new MemoryStream();
            deviceData.Serialize(payload);
            return GetProtocollStream(deviceData.WriteCommand, payload);
        }

        /// <summary>
        /// The frame is the command bytes in order, then the payload if there is one, then the
        /// ending values 0x0D and 0x0A. Subclasses can override this to change the framing for both
        /// reads and writes.
        /// </summary>
        public virtual MemoryStream GetProtocollStream(byte[] command, MemoryStream payload)
        {
            var outStream = new MemoryStream();

            foreach (var data in command) outStream.WriteByte(data);

            // WriteTo copies the whole payload buffer, whatever its current position.
            if (payload.Length > 0) payload.WriteTo(outStream);

            outStream.Write(0x0D);
            outStream.Write(0x0A);

            return outStream;
        }

        /// <summary>
        /// An empty reply throws ProtocolException with code 302. Any non-empty reply counts as
        /// success.
        /// </summary>
        protected virtual void ReceiveWriteStatus(MemoryStream portData)
        {
            if (portData.Length == 0) throw new ProtocolException(302, "Hg2Protokoll: Write Status error");
        }

        /// <summary>
        /// Returns the same stream instance, so the caller and DeSerialize share its position.
        /// </summary>
        public MemoryStream GetPayload(MemoryStream portData)
        {
            return portData;
        }

        /// <summary>
        /// Empty hook that runs before DeSerialize. Subclasses can check or consume the start of
        /// the reply here.
        /// </summary>
        protected virtual void ReceiveProtocollStream(MemoryStream portData)
        {

        }

    }
}
