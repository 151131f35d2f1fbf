/*
 * Works like the plain property adapter except that reads come in two parts. Part 0 loads the main
 * object. Part 1 loads the factory object and then asks the main object which properties to hide
 * based on the factory data, storing the answer in HiddenCategories. Writes take all their data
 * from the snapshot made at part 0.
 */
using System;
using IxlaVia;
using System.IO;
using System.Text;
using AltaTix.Interfaces.Interface;
using AltaTix.Interfaces.Classes;
namespace AltaTix.Device
{
	public class IxlaViaPropertyFactoryAdapter<T, F> : PropertyBase
		where T : IReadProperty, IWriteProperty, IHiddenProperties
		where F : IReadProperty
	{
		#region PRIVATE
		private T _IxlaViaObject;
		private F _FactoryObject;
		private byte[] _ReadCommand;
		private byte[] _WriteCommand;
		private Int32 _PartCount;
		private Int32 _PartIndex;
		private Int32 _ReadIndex;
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
		
		/// <summary>
		/// Always two reads: the main object first, then the factory object.
		/// </summary>
		public override Int32 ReadPartsCount
		{
			get { return 2; } 
		}
		#endregion
		
		#region PUBLIC
		public IxlaViaPropertyFactoryAdapter(T ixlaViaObject, F factoryObject)
		{
			_IxlaViaObject = ixlaViaObject;
			_FactoryObject = factoryObject;
			
			_ReadCommand = Encoding.UTF8.GetBytes(ixlaViaObject.ReadCommand);
			_PartCount = ixlaViaObject.WriteCommand.Length;
		}
		
		public override void SetReadPart(Int32 index)
		{
			_ReadIndex = index;
            // Index 0 selects the main object's command, and any other index selects the factory
            // object's.
            _ReadCommand =  index == 0 ? Encoding.UTF8.GetBytes(_IxlaViaObject.ReadCommand) : 
				Encoding.UTF8.GetBytes(_FactoryObject.ReadCommand);
		}
		
		public override void SetWritePart(Int32 index)
		{
			_PartIndex = index;
			_WriteCommand = Encoding.UTF8.GetBytes( _IxlaViaObject.WriteCommand[index] );
	
			if(index == 0)
			{
				_WriteData = _IxlaViaObject.GetData();
			}

		}
		
		public override void DeSerialize(MemoryStream data)
		{
			String s = "";
			s = data.ReadString((int)(data.Length - data.Position));

			// An empty or whitespace-only reply raises ProtocolException 302 instead of reaching
			// SetData.
			if(String.IsNullOrWhiteSpace(s))
			{
				throw new ProtocolException(302, "AsciiProtokoll: IxlaViaPropertyFactoryAdapter: No Data");
			}			
			
			if(_ReadIndex == 0)
			{
				_IxlaViaObject.SetData(ref s);
			}
			else
			{
				_FactoryObject.SetData(ref s);
				// Hidden categories are recomputed only after the factory part. When the parts are
				// read in order, this uses the main data just loaded by part 0.
				HiddenCategories =	_IxlaViaObject.GetHiddenProperties(_FactoryObject);
			}
		}

		public override void Serialize(MemoryStream data)
		{
			String s = _WriteData[_PartIndex];
			data.Write(s, (Int32)s.Length);
		}
		#endregion
	}
}
