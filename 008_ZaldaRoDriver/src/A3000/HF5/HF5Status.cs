/*
 * Holds the device's status reply, fetched with "RDSX", as up to eight raw text fields and parses
 * each field only when its property is read; the class has no write path.
 */
using System;
using System.Linq;

using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Serialization;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HF5
{
	[XmlRoot("DeviceStatusInfo")]
	public class HF5Status : IReadObject
	{
		/// <summary>
		/// Numbered one higher than HF5Properties.eEndstufe; 0 means no valid value was read.
		/// </summary>
		public enum eEndstufe
		{
			Undefined = 0,
			Endstufe_1V,
			Endstufe_5V,
			Endstufe_10V,
			Endstufe0_20mA,
			Endstufe4_20mA
		};


		private string[] _Data;

		public HF5Status()
		{
			_Data = new string[8];
			for (int i = 0; i < _Data.Length; i++)
				_Data[i] = "";
		}

		public int BattVoltage
		{
			get { return StringHelper.TryParseIntDef(_Data[0], 0); }
		}

		public bool Display
		{
			get { return StringHelper.TryParseIntDef(_Data[1], 0) != 0; }
		}

		public eEndstufe Endstufe
		{
			get
			{
				eEndstufe result = eEndstufe.Undefined;
				// Enum.TryParse accepts a name or a number, so "3" gives Endstufe_10V; on failure
				// the result is the default, Undefined.
				Enum.TryParse<eEndstufe>(_Data[2], out result);
				return result;
			}
		}

		public string Language
		{
			// Field 3 is not exposed by any property.
			get { return _Data[4].Trim(); }
		}

		public byte PowerupTime
		{
			// The cast keeps only the low byte, so 300 would become 44.
			get { return (byte)StringHelper.TryParseIntDef(_Data[5], 0); }
		}

		public bool WriteProtect
		{
			get { return StringHelper.TryParseIntDef(_Data[6], 0) != 0; }
		}

		public string Password
		{
			get { return (_Data[7]).Trim(); }
		}


		public string ReadCommand
		{
			get { return "RDSX"; }
		}

		public void SetData(string data)
		{
			//2020 1 2 0 0 0 0 0
			string[] s = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			// At most eight tokens are stored; if fewer arrive, the later fields keep their
			// previous text, which starts out empty.
			for (int i = 0; i < Math.Min(s.Length, _Data.Length); i++)
			{
				_Data[i] = s[i];
			}
		}
	}
}
