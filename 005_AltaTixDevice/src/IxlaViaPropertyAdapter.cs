/*
 * Connects a readable and writable IxlaVia object to the driver's protocol. Command strings are
 * encoded as UTF-8, each response is passed to the object's SetData, and writes are sent in as
 * many parts as the object has write commands. SetWritePart(0) must come before the other parts.
 * That call stores the output of GetData in _WriteData, which Serialize then indexes by the
 * current part.
 */
using System;
using IxlaVia;
using System.IO;	
using System.Text;
using AltaTix.Interfaces.Interface;
namespace AltaTix.Device
{
	public class IxlaViaPropertyAdapter<T> : PropertyBase
		where T : IReadProperty, IWriteProperty
	{
		#region PRIVATE
		private T _IxlaViaObject;
		private byte[] _ReadCommand;
		private byte[] _WriteCommand;
		private Int32 _PartCount;
		private Int32 _PartIndex;
		private String[] _WriteData;
		
		#endregion
		
		#region PRESERVED
		public override Object ReadObject
		{
			get{ return _IxlaViaObject; }
		}
		
		public override Object WriteObject
		{
			get{ return _IxlaViaObject; }
		}
		
			
		public override Byte[] ReadCommand
		{
			get { return _ReadCommand; }
		}
		
		public override Byte[] WriteCommand 
		{
			get { return _WriteCommand; }
		}
		
		public override Int32 WritePartsCount
		{
			get { return _PartCount; } 
		}
		#endregion
		
		#region PUBLIC
		public IxlaViaPropertyAdapter(T ixlaViaObject)
		{
			_IxlaViaObject = ixlaViaObject;
			// The read command is encoded once here. This adapter never changes it.
			_ReadCommand = Encoding.UTF8.GetBytes(ixlaViaObject.ReadCommand);
			_PartCount = ixlaViaObject.WriteCommand.Length;
		}
		
		public override void SetWritePart(Int32 index)
		{
			_PartIndex = index;
			_WriteCommand = Encoding.UTF8.GetBytes( _IxlaViaObject.WriteCommand[index] );
	
			if(index == 0)
			{
				// Taking the data once at part 0 means every part is serialized from the same
				// snapshot.
				_WriteData = _IxlaViaObject.GetData();
			}

		}
		
		/// <summary>
		/// The whole rest of the stream goes to SetData as one string.
		/// </summary>
		public override void DeSerialize(MemoryStream data)
		{
            String s = "";
			s = data.ReadString((int)(data.Length - data.Position));
			_IxlaViaObject.SetData(ref s);
		}
		
		public override void Serialize(MemoryStream data)
		{
			String s = _WriteData[_PartIndex];
			data.Write(s, (Int32)s.Length);
		}
		#endregion
	}
}
