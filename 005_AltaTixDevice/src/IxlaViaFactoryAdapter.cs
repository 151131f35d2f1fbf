/*
 * Adapts a factory read/write property object to a single-part ASCII exchange. The object's read
 * command and the first entry of its write commands are encoded as UTF-8 once, at construction.
 * Replies are read as text and handed to the object, and writes send only the first string the
 * object returns from GetData.
 */
using System.Text;
using System.IO;
using AltaTix.Interfaces.Classes;
using IxlaVia;

namespace AltaTix.Device
{
    public class IxlaViaFactoryAdapter<T> : PropertyBase where T : IReadProperty, IWriteProperty
    {
        private T _FactoryObject;
        private byte[] _ReadCommand;
        private byte[] _WriteCommand;

        private readonly int _PartCount;
        private int _PartIndex;
        private int _ReadIndex;

        string[] _WriteData;

        public override object ReadObject { get => _FactoryObject; }
        public override object WriteObject { get => _FactoryObject; }

        public override byte[] ReadCommand { get => _ReadCommand; }
        public override byte[] WriteCommand { get => _WriteCommand; }

        public override int WritePartsCount => 1;
        public override int ReadPartsCount => 1;

        public IxlaViaFactoryAdapter(T factoryObject) 
        { 
             _FactoryObject = factoryObject;
            _ReadCommand = Encoding.UTF8.GetBytes(factoryObject.ReadCommand);
            _WriteCommand = Encoding.UTF8.GetBytes(factoryObject.WriteCommand[0]);
        }

        public override void DeSerialize(MemoryStream data)
        {
            string str = data.ReadString((int)(data.Length - data.Position));
            if (string.IsNullOrWhiteSpace(str))
            {
                // A blank or whitespace-only reply is raised as a protocol error with code 302
                // instead of being passed to the object.
                throw new ProtocolException(302, "AsciiProtokoll: IxlaViaFactoryAdapter: No Data");
            }
            _FactoryObject.SetData(ref str);
        }

        public override void Serialize(MemoryStream data)
        {
            // Only element 0 is written, matching the single write part and the first write
            // command.
            _WriteData = _FactoryObject.GetData();
            string str = _WriteData[0];
            data.Write(str, str.Length);
        }
    }
}
