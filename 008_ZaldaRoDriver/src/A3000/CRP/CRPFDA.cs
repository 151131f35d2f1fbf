/*
 * Maps the dates and IDs of update and pressure-adjust records onto a 256-byte device range
 * starting at 0x200. It uses the same read and write flow as CRPDACAdjust: ReadCommand and SetData
 * fill _Data and then the properties, while Data and Commands turn them back into eight 32-byte
 * "EWR" lines.
 */
using System;

using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Serialization;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.CRP
{
	[XmlRoot("DeviceFDAInfo")]
	public class CRPFDA : IReadObject, IWriteObject
	{
		/// <summary>
		/// Six 4-byte fields occupy buffer offsets 0x00 to 0x17; the remaining bytes of the
		/// 256-byte range have no property.
		/// </summary>
		enum eAdr : int
		{
			FDA_UpdateDate = 0x00,			//4 Bytes 
			FDA_UpdateID = 0x04,			//4 Bytes 
			FDA_OriginalPressDate = 0x08,	//4 Bytes 
			FDA_OriginalPressID = 0x0C,		//4 Bytes 
			FDA_UserPressDate = 0x10,		//4 Bytes 
			FDA_UserPressID = 0x14,			//4 Bytes 
			
		}

		/// <summary>
		/// 0x200 = 512 and 0x100 = 256 bytes, so ReadCommand yields "ERD 0;00512;256;" and Data has
		/// 256 / 32 = 8 lines, at addresses 512 to 736.
		/// </summary>
		private static readonly int START = 0x200;
		private static readonly int LENGTH = 0x100;
		private static readonly int LINELENGTH = 0x20;

		private byte[] _Data;

		public CRPFDA()
		{
			_Data = new byte[LENGTH];
		}

		//FDA Values
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UpdateDate)]
		public DateTime UpdateDate { get; set; }

		[ERDInt((int)eAdr.FDA_UpdateID)]
		public int UpdateID { get; set; }

		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPressDate)]
		public DateTime OriginalPressureAdjustDate { get; set; }

		[ERDInt((int)eAdr.FDA_OriginalPressID)]
		public int OriginalPressureAdjustID { get; set; }

		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UserPressDate)]
		public DateTime PressureAdjustDate { get; set; }

		[ERDInt((int)eAdr.FDA_UserPressID)]
		public int PressureAdjustID { get; set; }


		public string ReadCommand
		{
			get
			{
				return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
			}
		}

		public void SetData(string data)
		{
			string[] s = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

			for (int i = 0; i < s.Length; i++)
			{
				if (_Data.Length <= i) break;
				_Data[i] = byte.Parse(s[i]);
			}

			ERDSerializer.TakeData(this, _Data);
		}

		public string[] Commands
		{
			get
			{
				int lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

				string[] cmds = new string[lines];
				for (int i = 0; i < lines; i++)
					cmds[i] = "EWR";
				return cmds;
			}
		}

		public string[] Data
		{
			get
			{
				// _Data is kept between SetData and this getter, so a read followed by a write
				// starts from the bytes last read.
				ERDSerializer.PutData(this, _Data);

				int lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
				string[] lst = new string[lines];

				for (int i = 0; i < lst.Length; i++)
				{
					string s = string.Format("0;{0:00000};", START + i * LINELENGTH);
					for (int p = 0; p < LINELENGTH; p++)
					{
						int index = i * LINELENGTH + p;
						if (index >= _Data.Length) break;
						s = string.Format("{0}{1:000};", s, _Data[index]);
					}
					lst[i] = s;
				}
				return lst;

			}
		}
	}
}
