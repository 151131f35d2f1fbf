using System.IO;
using System.Text;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Interface;

using IxlaVia;

namespace AltaTix.Device
{
    public class IxlaViaNfcWrapper<T, P> : PropertyBase
        where T : IReadProperty, IWriteProperty, ILimitedReadLength
        where P : IProtocol
    {
        private readonly T _IxlaViaObject;
        private readonly IProtocol _Protocol;
        private readonly StringBuilder _ReceiveData = new();

        private int _ReadPartCount;
        private int _ReadPartIndex;

        private int _WritePartCount;
        private int _WritePartIndex;
        private string[] _WriteData;

        public override object ReadObject { get => _IxlaViaObject; }
        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount { get => _WritePartCount; }
        public override int ReadPartsCount { get => _ReadPartCount; }

        public override byte[] ReadCommand => [0x1A, 0x01];
        public override byte[] WriteCommand => [0x1A, 0x01];

        public IxlaViaNfcWrapper(T ixlaViaObject, P protocol)
        {
            _IxlaViaObject = ixlaViaObject;
            _Protocol = protocol;

            _WritePartCount = ixlaViaObject.WriteCommand.Length;
            
            InitReadCommands();
        }

        private void InitReadCommands()
        {
            T VARIABLE = _IxlaViaObject;
            VARIABLE.InitReadCommands(220);

            _ReadPartCount = VARIABLE.ReadCommands.Count;
        }

        public override void SetReadPart(int index)
        {
            _ReadPartIndex = index;
            if (index == 0)
            {
                _ReceiveData.Clear();
            }
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            T VARIABLE = _IxlaViaObject;
            string readCommand = VARIABLE.ReadCommands[_ReadPartIndex];

            byte[] commandArray = Encoding.UTF8.GetBytes(readCommand);

            _Protocol.GetProtocollStream(commandArray, new MemoryStream()).WriteTo(data);
        }

        public override void SetWritePart(int index)
        {
            _WritePartIndex = index;
            if (index == 0)
            {
                T VARIABLE = _IxlaViaObject;
                _WriteData = VARIABLE.GetData();
                _WritePartCount = _WriteData.Length;

            }
        }

        public override void DeSerialize(MemoryStream data)
        {
            MemoryStream PAYLOAD = _Protocol.GetPayload(data);

            string rawData = Encoding.UTF8.GetString(PAYLOAD.ToArray());

            T VARIABLE = _IxlaViaObject;
            VARIABLE.SetData(ref rawData, _ReadPartIndex);
        }

        public override void Serialize(MemoryStream data)
        {
            T VARIABLE = _IxlaViaObject;
            string writeCommand = VARIABLE.WriteCommand[_WritePartIndex];
            string writeData = _WriteData[_WritePartIndex];

            byte[] commandArray = Encoding.UTF8.GetBytes(writeCommand);
            byte[] dataArray = Encoding.UTF8.GetBytes(writeData);

            _Protocol.GetProtocollStream(commandArray, new MemoryStream(dataArray)).WriteTo(data);
        }
    }

    public class WriteOnlyNfcWrapper<T, P> : WriteOnlyPropertyBase
        where T : IWriteable
        where P : IProtocol
    {
        private readonly T _IxlaViaObject;
        private readonly IProtocol _Protocol;

        public override object WriteObject { get => _IxlaViaObject; }

        public override int WritePartsCount
        {
            get
            {
                T VARIABLE = _IxlaViaObject;
                return VARIABLE.WritePartsCount;
            }
        }

        public override byte[] WriteCommand => [0x1A, 0x01];

        public WriteOnlyNfcWrapper(T ixlaViaObject, P protocol)
        {
            _IxlaViaObject = ixlaViaObject;
            _Protocol = protocol;
        }

        public override int GetTimeoutOffset()
        {
            T VARIABLE = _IxlaViaObject;
            return VARIABLE.GetTimeoutOffset();
        }

        public override void SetWritePart(int index)
        {
            T VARIABLE = _IxlaViaObject;
            VARIABLE.SetWritePart(index);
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
}
