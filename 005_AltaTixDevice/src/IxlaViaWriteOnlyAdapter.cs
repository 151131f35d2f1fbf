/*
 * Sends an object in write parts. The driver reads WritePartsCount, selects each part with
 * SetWritePart and calls Serialize for it. Part 0 takes a snapshot from GetData, so all parts come
 * from the same data. Command bytes are UTF-8, while the payload is written as Latin-1.
 * ReceiveTimeout is reported as the timeout offset and is 0 unless the caller sets it.
 */
using System;
using System.IO;
using System.Text;
using IxlaVia;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device
{
    public class IxlaViaWriteOnlyAdapter<T> : WriteOnlyPropertyBase
        where T : IWriteProperty
    {
        #region PRIVATE
        private T _IxlaViaObject;
        private byte[] _WriteCommand;
        private Int32 _PartIndex;
        private String[] _WriteData;
        #endregion

        #region PROPERTIES
        public override Object WriteObject
        {
            get{ return _IxlaViaObject; }
        }
        public override Byte[] WriteCommand
        {
            get { return _WriteCommand; }
        }
        public override Int32 WritePartsCount
        {
            // Read from the object on each call, whereas the other adapters store the count when
            // they are constructed.
            get { return _IxlaViaObject.WriteCommand.Length; } 
        }
        public Int32 ReceiveTimeout {get;set;}
        #endregion
        
        #region PUBLIC
        public IxlaViaWriteOnlyAdapter(T ixlaViaObject)
        {
            _IxlaViaObject = ixlaViaObject;
        }
        
        public override int GetTimeoutOffset()
        {
            return ReceiveTimeout;
        }
        
        public override void SetWritePart(Int32 index)
        {
            _PartIndex = index;
            _WriteCommand = Encoding.UTF8.GetBytes( _IxlaViaObject.WriteCommand[index] );
    
            // Part 0 must be selected first. Until then _WriteData is null and Serialize cannot
            // index it.
            if(index == 0)
            {
                _WriteData = _IxlaViaObject.GetData();
            }
        }
        
        public override void Serialize(MemoryStream data)
        {
            String s = _WriteData[_PartIndex];
            // Latin-1 encodes each character as one byte, so the byte count matches the string
            // length passed here for characters in that range.
            data.Write(s, (Int32)s.Length, Encoding.Latin1);
        }

        #endregion
    }
}
