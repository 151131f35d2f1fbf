/*
 * Keeps a user-adjusted lookup table held as 8-byte entries in a 1024-byte region at address
 * 20480. SetData parses a read reply into the byte buffer and rebuilds Entries from it. Data
 * writes Entries back into that same buffer and cuts it into 32 write lines of 32 bytes, each
 * paired with one "EWR" from Commands.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace ZaldaRo.Driver.A3000.AF4
{
	[System.Xml.Serialization.XmlRoot("LookUpUserAdjust")]
	public class AF4LookUpUserAdjust : Model.IWriteObject, Model.IReadObject
	{
		private static readonly int START = 20480;		// 0x00005000
		private static readonly int LENGTH = 1024;		// 0x00000400
		private static readonly int LINELENGTH = 32;	// 0x00000020
		//=================================================================

		private byte[] _Data;
		public List<LutEntry> Entries { get; private set; }
		//..............................................

		public AF4LookUpUserAdjust()
		{
			_Data = new byte[LENGTH];
			Entries = new List<LutEntry>();
		}
		//----------------------------------------------

		#region IReadObject Members

		public string ReadCommand
		{
			get { return String.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); }
		}
		//----------------------------------------------

		public void SetData(string data)
		{
			string[] da = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			for (int i = 0; i < da.Length; i++)
			{
				// Values beyond the 1024-byte buffer are ignored, and a shorter reply leaves the
				// tail of the buffer as it was; Byte.Parse throws on any value that is not a
				// number from 0 to 255.
				if (_Data.Length <= i)
					break;

				_Data[i] = Byte.Parse(da[i]);
			}
			List<LutEntry> entries = new List<LutEntry>();
			// 1024 / 8 gives 128 slots; a slot whose Index is not below INVALID_VALUE counts as
			// empty and is dropped, so Entries holds only used slots, in address order.
			int count = _Data.Length / 8;
			for (int i = 0; i < count; i++)
			{
				byte[] sub = new byte[8];
				Array.Copy(_Data, (i * 8), sub, 0, sub.Length);
				LutEntry entry = new LutEntry(sub);
				if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
					entries.Add(entry);
			}
			// Entries is replaced only after the whole buffer has parsed, so a Byte.Parse failure
			// above leaves the previous list untouched.
			Entries.Clear();
			Entries.AddRange(entries);
		}
		//----------------------------------------------
		#endregion //IReadObject Members
		//==============================================

		#region IWriteObject Members

		public string[] Commands
		{
			get
			{
				int elen = (int)Math.Ceiling(((double)LENGTH / (double)LINELENGTH));
				string[] el = new string[elen];
				for (int i = 0; i < elen; i++)
				{
					el[i] = ("EWR");
				}
				return el;
			}
		}
		//----------------------------------------------

		public string[] Data
		{
			get
			{
				int count = _Data.Length / 8;
				for (int i = 0; i < count; i++)
				{
					// Entries past the 128th are not written; unused slots get INVALID_VALUE in
					// both 4-byte halves, so a later read drops them again.
					if (Entries.Count > i)
						Array.Copy(Entries[i].GetBytes(), 0, _Data, (i * 8), 8);
					else
					{
						byte[] val = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
						Array.Copy(val, 0, _Data, (i * 8), 4);
						Array.Copy(val, 0, _Data, (8 * i) + 4, 4);
					}
				}

				string[] el = new string[(int)Math.Ceiling((double)LENGTH / (double)LINELENGTH)];
				for (int i = 0; i < el.Length; i++)
				{
					string cmd = String.Format("0;{0:00000};", START + (i * LINELENGTH));
					for (int j = 0; j < LINELENGTH; j++)
					{
						int ad = (i * (LINELENGTH)) + j;
						if (ad >= _Data.Length)
							break;

						cmd = String.Format("{0}{1:000};", cmd, _Data[ad]);
					}
					el[i] = cmd;
				}
				return el;
			}
		}
		//----------------------------------------------
		#endregion //IWriteObject Members
	}
}
