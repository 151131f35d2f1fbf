/*
 * Sends a device test as a read. The fixed "TST" command is followed by parameter text built from
 * the test number and the parameter string. The reply is split at semicolons into the object's
 * Result.
 */
using System;
using IxlaVia;
using System.IO;
using System.Text;
using AltaTix.Interfaces.Interface;
namespace AltaTix.Device
{
	public class IxlaViaTestAdapter<T> : ReadOnlyPropertyBase
		where T : ITestCommand
	{
		#region PRIVATE
		private T _IxlaViaObject;
		#endregion

		#region PROPERTIES
		public override Object ReadObject
		{
			get{ return _IxlaViaObject; }
		}
		
			
		public override Byte[] ReadCommand
		{
			get;
		}
		#endregion
		
		#region PUBLIC
		public IxlaViaTestAdapter(T ixlaViaObject)
		{
			_IxlaViaObject = ixlaViaObject;
			ReadCommand = Encoding.UTF8.GetBytes("TST");
		}
		
		public override void SerializeReadParameter(MemoryStream ms)
		{
			// For example, TestNumber 6 with Parameter "1;0;" produces "06;1;0;;".
			String sNumber = _IxlaViaObject.TestNumber.ToString("D2");
			String sParams = _IxlaViaObject.Parameter;
			String s = sNumber + ";" + sParams + ";";
			
			ms.Write(s, (Int32)s.Length);
		}
		
		public override void DeSerialize(MemoryStream data)
		{
			String s = "";
			s = data.ReadString((int)(data.Length - data.Position));
			// An empty reply gives a Result with one empty element.
			_IxlaViaObject.Result = s.Split(';');			
		}
		#endregion
	}	
}
