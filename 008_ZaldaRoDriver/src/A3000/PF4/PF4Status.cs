/*
 * Stores up to eight text fields from the semicolon-separated reply to RDSX and parses each one
 * only when its getter is read.
 */
using System;
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.A3000;
using System.Xml.Serialization;
using ZaldaRo.Driver.LowLevel.Drv3000;

namespace ZaldaRo.Driver.A3000.PF4
{
	[XmlRoot( "DeviceStatusInfo" )]
	public class PF4Status: IReadObject
	{
		public enum eEndstufe
		{
			Undefined,
			Endstufe_1V,
			Endstufe_5V,
			Endstufe_10V,
			Endstufe0_20mA,
			Endstufe4_20mA,
		}


		private string[] _Data;


		public PF4Status()
		{
			// Every slot starts as "", so the getters never see null before SetData runs.
			_Data = new string[8];

			for( int i=0;i<_Data.Length;i++ )
				_Data[i] = "";
		}

		public Int32 EepromWriteProtection
		{
			get { return StringHelper.TryParseIntDef( _Data[0], 0 ); }
		}

		public bool Display
		{
			get { return StringHelper.TryParseIntDef( _Data[1], 0 ) != 0; }
		}

		public eEndstufe Endstufe
		{
			get 
			{
				// Enum.TryParse accepts a name or a number, so "3" gives Endstufe_10V. On failure
				// the out value becomes the default, which is Undefined.
				var result = eEndstufe.Undefined;
				Enum.TryParse( _Data[2], out result );

				return result; 
			}
		}

		public bool EndstufeEnable
		{
			get { return StringHelper.TryParseIntDef( _Data[3], 0 ) != 0; }
		}

		public string Language
		{
			get { return _Data[4].Trim(); }
		}

		public byte PowerupTime
		{
			get { return (byte)StringHelper.TryParseIntDef( _Data[5], 0 ); }
		}

		public bool WriteProtect
		{
			get { return StringHelper.TryParseIntDef( _Data[6], 0 ) != 0; }
		}

		public string Password
		{
			get { return _Data[7].Trim(); }
		}


		public string ReadCommand
		{
	 		get { return "RDSX"; }
		}

		public void SetData( string data )
		{
			// Empty fields are dropped, so "1;;0" puts "0" in slot 1 and not slot 2. Extra items
			// are ignored, and missing ones keep their earlier text.
			string[] items = data.Split( new char[]{ ';' }, StringSplitOptions.RemoveEmptyEntries );

			for( int i=0;i<Math.Min( items.Length, _Data.Length );i++ )
				_Data[i] = items[i];
		}
	}
}
