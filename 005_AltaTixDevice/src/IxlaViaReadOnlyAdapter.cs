/*
 * Handles a read that can be split into several commands when the object implements
 * ILimitedReadLength. InitReadCommands lets the object build commands that fit a maximum length
 * and records how many there are. SetReadPart then selects the command for each part, and
 * DeSerialize passes the part index along with each reply. Without that call, or for objects
 * lacking the interface, it performs a single read with the constructor's command.
 */
using System;
using System.IO;
using System.Text;
using IxlaVia;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Classes;
namespace AltaTix.Device
{
    public class IxlaViaReadOnlyAdapter<T> : ReadOnlyPropertyBase, ILimitedReadable
        where T : IReadProperty
    {
        #region PRIVATE
        private T _IxlaViaObject;
        private byte[] _ReadCommand;
        /// <summary>
        /// Starts at 1, so one read is made when splitting has not been set up.
        /// </summary>
        private Int32 _ReadPartCount = 1;
        private Int32 _ReadPartIndex;
        /// <summary>
        /// Set only by InitReadCommands. SetReadPart and DeSerialize use it to decide between the
        /// split and single-read paths.
        /// </summary>
        bool _HasReadPart;
        #endregion

        #region PRESERVED
        public override Object ReadObject
        {
            get{ return _IxlaViaObject; }
        }
        
        public override Byte[] ReadCommand
        {
            get { return _ReadCommand; }
        }
        public override Int32 ReadPartsCount
        {
            get{ return _ReadPartCount; }
        }
        #endregion

        #region PUBLIC
        public IxlaViaReadOnlyAdapter(T ixlaViaObject)
        {
            _IxlaViaObject = ixlaViaObject;
            _ReadCommand = Encoding.UTF8.GetBytes(ixlaViaObject.ReadCommand);
        }

        #region ILimitedReadable Members
        public void InitReadCommands(int maxLength)
        {
            if(_IxlaViaObject is ILimitedReadLength)
            {
                ILimitedReadLength limitedReadObject = (ILimitedReadLength)_IxlaViaObject;
                limitedReadObject.InitReadCommands(maxLength);
                _ReadPartCount = limitedReadObject.ReadCommands.Count;
                _HasReadPart = true;
            }
        }
        #endregion

        public override void SetReadPart(Int32 index)
        {
            // When the read is not split, the index is ignored and the constructor's command stays
            // in use.
            if(_IxlaViaObject is ILimitedReadLength && _HasReadPart)
            {
                _ReadPartIndex = index;
                ILimitedReadLength limitedReadObject = (ILimitedReadLength)_IxlaViaObject;
                _ReadCommand = Encoding.UTF8.GetBytes(limitedReadObject.ReadCommands[index]);
            }
        }

        public override void DeSerialize(MemoryStream data)
        {
            String s = "";
            s = data.ReadString((int)(data.Length - data.Position));

            // Passes the part index so the object can place each reply in the right section.
            if(_IxlaViaObject is ILimitedReadLength && _HasReadPart)
            {
                ((ILimitedReadLength)_IxlaViaObject).SetData(ref s, _ReadPartIndex);
            }
            else
            {
                _IxlaViaObject.SetData(ref s);
            }
        }

        #endregion
    }
}
