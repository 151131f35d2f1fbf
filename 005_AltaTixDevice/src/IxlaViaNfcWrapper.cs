/*
 * Wraps property objects for a protocol where each read and write is split into parts selected by
 * command strings. IxlaViaNfcWrapper keeps its own part indexes. The caller selects a part with
 * SetReadPart or SetWritePart, then serializes, and the wrapper picks the matching command string,
 * encodes it as UTF-8 and lets the protocol frame it. Replies are unwrapped by the protocol,
 * decoded as UTF-8 and passed to the object together with the current read part index.
 * WriteOnlyNfcWrapper instead leaves part handling and serialization to an IWriteable object and
 * only adds the protocol framing.
 */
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
        /// <summary>
        /// Cleared whenever read part 0 is selected.
        /// </summary>
        private readonly StringBuilder _ReceiveData = new();

        private int _ReadPartCount;
        private int _ReadPartIndex;

        /// <summary>
        /// Starts as the number of write command strings, and becomes the length of the data array
        /// once write part 0 is selected.
        /// </summary>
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
            // After this call the object's ReadCommands list decides how many read parts there
            // are; the count is taken once, here.
            _IxlaViaObject.InitReadCommands(220);

            _ReadPartCount = _IxlaViaObject.ReadCommands.Count;
        }

        public override void SetReadPart(int index)
        {
            _ReadPartIndex = index;
            // Part 0 marks the start of a new multi-part read.
            if (index == 0)
            {
                _ReceiveData.Clear();
            }
        }

        public override void SerializeReadParameter(MemoryStream data)
        {
            string readCommand = _IxlaViaObject.ReadCommands[_ReadPartIndex];

            byte[] commandArray = Encoding.UTF8.GetBytes(readCommand);

            // Read requests carry an empty payload; the command string alone selects the part.
            _Protocol.GetProtocollStream(commandArray, new MemoryStream()).WriteTo(data);
        }

        public override void SetWritePart(int index)
        {
            _WritePartIndex = index;
            // Selecting part 0 takes one snapshot of the data to write, and later parts reuse it.
            // SetWritePart(0) must therefore come before any Serialize call, and the data stays
            // fixed for the rest of the sequence.
            if (index == 0)
            {
                _WriteData = _IxlaViaObject.GetData();
                _WritePartCount = _WriteData.Length;

            }
        }

        public override void DeSerialize(MemoryStream data)
        {
            MemoryStream payload = _Protocol.GetPayload(data);

            string rawData = Encoding.UTF8.GetString(payload.ToArray());

            // The part index, last set by SetReadPart, tells the object which fragment of the
            // reply this is.
            _IxlaViaObject.SetData(ref rawData, _ReadPartIndex);
        }

        public override void Serialize(MemoryStream data)
        {
            // Command and data share one index, so the object's WriteCommand array needs an entry
            // for every element that GetData returned.
            string writeCommand = _IxlaViaObject.WriteCommand[_WritePartIndex];
            string writeData = _WriteData[_WritePartIndex];

            byte[] commandArray = Encoding.UTF8.GetBytes(writeCommand);
            byte[] dataArray = Encoding.UTF8.GetBytes(writeData);

            _Protocol.GetProtocollStream(commandArray, new MemoryStream(dataArray)).WriteTo(data);
        }
    }

    /// <summary>
    /// Write-only form: part selection and payload come from the wrapped object. This class only
    /// adds the protocol framing and forwards the timeout offset.
    /// </summary>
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
                return _IxlaViaObject.WritePartsCount;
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
            return _IxlaViaObject.GetTimeoutOffset();
        }

        public override void SetWritePart(int index)
        {
            _IxlaViaObject.SetWritePart(index);
        }

        public override void Serialize(MemoryStream data)
        {
            byte[] commandArray = _IxlaViaObject.WriteCommand;

            MemoryStream payload = new();
            _IxlaViaObject.Serialize(payload);

            _Protocol.GetProtocollStream(commandArray, payload).WriteTo(data);
        }
    }
}
