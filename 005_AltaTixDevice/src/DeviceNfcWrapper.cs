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

        private int _ReadPartCount;

        public override object ReadObject { get => _IxlaViaObject; }
        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount
        {
            get
            {
                T VARIABLE = _IxlaViaObject;
                return VARIABLE.WritePartsCount;
            }
        }

        public override int ReadPartsCount { get => _ReadPartCount; }

        public override byte[] ReadCommand => [0x1A, 0x01];
        public override byte[] WriteCommand => [0x1A, 0x01];

        public DeviceNfcWrapper(T ixlaViaObject, P protocol)
        {
            _IxlaViaObject = ixlaViaObject;
            _Protocol = protocol;
            InitReadCommands();
        }

        public override int GetTimeoutOffset()
        {
            T VARIABLE = _IxlaViaObject;
            return VARIABLE.GetTimeoutOffset();
        }

        private void InitReadCommands()
        {
            T VARIABLE = _IxlaViaObject;
            VARIABLE.InitReadCommands(220);
            _ReadPartCount = VARIABLE.ReadPartsCount;
        }

        public override void SetReadPart(int index)
        {
            T VARIABLE = _IxlaViaObject;
            VARIABLE.SetReadPart(index);
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            T VARIABLE = _IxlaViaObject;
            byte[] COMMAND_ARRAY = VARIABLE.ReadCommand;

            MemoryStream PAYLOAD = new();
            VARIABLE = _IxlaViaObject;
            VARIABLE.SerializeReadParameter(PAYLOAD);

            _Protocol.GetProtocollStream(COMMAND_ARRAY, PAYLOAD).WriteTo(data);
        }

        public override void SetWritePart(int index)
        {
            T VARIABLE = _IxlaViaObject;
            VARIABLE.SetWritePart(index);
        }

        public override void DeSerialize(MemoryStream data)
        {
            MemoryStream PAYLOAD = _Protocol.GetPayload(data);

            T VARIABLE = _IxlaViaObject;
            VARIABLE.DeSerialize(PAYLOAD);
        }

        public override void Serialize(MemoryStream data)
        {
            T VARIABLE = _IxlaViaObject;
            byte[] COMMAND_ARRAY = VARIABLE.WriteCommand;

            MemoryStream PAYLOAD = new();
            VARIABLE = _IxlaViaObject;
            VARIABLE.Serialize(PAYLOAD);

            _Protocol.GetProtocollStream(COMMAND_ARRAY, PAYLOAD).WriteTo(data);
        }
    }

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
            T VARIABLE = _IxlaViaObject;
            VARIABLE.InitReadCommands(220);
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            T VARIABLE = _IxlaViaObject;
            byte[] COMMAND_ARRAY = VARIABLE.ReadCommand;

            MemoryStream PAYLOAD = new();
            VARIABLE.SerializeReadParameter(PAYLOAD);

            _Protocol.GetProtocollStream(COMMAND_ARRAY, PAYLOAD).WriteTo(data);
        }

        public override void DeSerialize(MemoryStream data)
        {
            MemoryStream PAYLOAD = _Protocol.GetPayload(data);

            T VARIABLE = _IxlaViaObject;
            VARIABLE.DeSerialize(PAYLOAD);
        }
    }
}
