/*
 * Wraps device property objects so their requests travel inside a frame produced by an IProtocol.
 * For each request the wrapped object serializes into a fresh payload stream, the protocol
 * combines the object's command bytes with that payload, and the result is copied into the
 * outgoing stream. Replies go through the protocol's GetPayload first, so the object only sees the
 * unwrapped payload. Read commands are prepared in each constructor by calling
 * InitReadCommands(220) on the wrapped object.
 */
using System.IO;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class DeviceNfcWrapper<T, P> : PropertyBase
        where T : IReadable, IWriteable, ILimitedReadable
        where P : IProtocol
    {
        private readonly T _IxlaViaObject;
        private readonly IProtocol _Protocol;

        /// <summary>
        /// Captured right after InitReadCommands, so ReadPartsCount reports the count as of
        /// construction rather than asking the object each time.
        /// </summary>
        private int _ReadPartCount;

        public override object ReadObject { get => _IxlaViaObject; }
        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount
        {
            get
            {
                return _IxlaViaObject.WritePartsCount;
            }
        }

        public override int ReadPartsCount { get => _ReadPartCount; }

        public override byte[] ReadCommand => [0x1A, 0x01];
        public override byte[] WriteCommand => [0x1A, 0x01];

        public DeviceNfcWrapper(T ixlaViaObject, P protocol)
        {
            _IxlaViaObject = ixlaViaObject;
            _Protocol = protocol;
            // Has to run in the constructor, because the read part count is only known after the
            // wrapped object has prepared its read commands.
            InitReadCommands();
        }

        public override int GetTimeoutOffset()
        {
            return _IxlaViaObject.GetTimeoutOffset();
        }

        private void InitReadCommands()
        {
            _IxlaViaObject.InitReadCommands(220);
            _ReadPartCount = _IxlaViaObject.ReadPartsCount;
        }

        public override void SetReadPart(int index)
        {
            _IxlaViaObject.SetReadPart(index);
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            // The protocol frame gets the wrapped object's command, not this wrapper's fixed
            // ReadCommand.
            byte[] commandArray = _IxlaViaObject.ReadCommand;

            // Parameters go into a separate stream so the protocol can place them after the
            // command within its own framing.
            MemoryStream payload = new();
            _IxlaViaObject.SerializeReadParameter(payload);

            _Protocol.GetProtocollStream(commandArray, payload).WriteTo(data);
        }

        public override void SetWritePart(int index)
        {
            _IxlaViaObject.SetWritePart(index);
        }

        public override void DeSerialize(MemoryStream data)
        {
            // Protocol framing is removed before the wrapped object parses the reply.
            MemoryStream payload = _Protocol.GetPayload(data);

            _IxlaViaObject.DeSerialize(payload);
        }

        public override void Serialize(MemoryStream data)
        {
            byte[] commandArray = _IxlaViaObject.WriteCommand;

            MemoryStream payload = new();
            _IxlaViaObject.Serialize(payload);

            _Protocol.GetProtocollStream(commandArray, payload).WriteTo(data);
        }
    }

    /// <summary>
    /// Read-only form with the same framing. ReadPartsCount and SetReadPart are not overridden
    /// here.
    /// </summary>
    public class ReadOnlyNfcWrapper<T, P> : ReadOnlyPropertyBase where T : ILimitedReadable where P : IProtocol
    {
        private readonly T _IxlaViaObject;
        private readonly IProtocol _Protocol;

        public override object ReadObject { get => _IxlaViaObject; }

        public override byte[] ReadCommand => [0x1A, 0x01];

        public ReadOnlyNfcWrapper(T ixlaViaObject, P protocol)
        {
            _IxlaViaObject = ixlaViaObject;
            _Protocol = protocol;
            InitReadCommands();
        }

        private void InitReadCommands()
        {
            _IxlaViaObject.InitReadCommands(220);
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            byte[] commandArray = _IxlaViaObject.ReadCommand;

            MemoryStream payload = new();
            _IxlaViaObject.SerializeReadParameter(payload);

            _Protocol.GetProtocollStream(commandArray, payload).WriteTo(data);
        }

        public override void DeSerialize(MemoryStream data)
        {
            MemoryStream payload = _Protocol.GetPayload(data);

            _IxlaViaObject.DeSerialize(payload);
        }
    }
}
