/*
 * Keeps a 635-byte block read from device address 270 and shows it as one count byte plus three
 * tables of 94 two-byte values. ReadCommand asks for the block, and SetData fills the buffer from
 * the semicolon-separated reply. The typed properties read and write slices of that same buffer.
 * Commands and Data split the buffer back into 25 write lines of up to 26 bytes each.
 */
using System;
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.A3000;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.LowDp
{
	[XmlRoot( "HumiAcquiredData" )]
	public class LowDpAcquiredData : IReadObject, IWriteObject
	{
		/// <summary>
		/// START is the device address of _Data[0]; each write line adds its buffer offset to it.
		/// </summary>
		private static readonly int START = 270;
		private static readonly int LENGTH = 635;
		private static readonly int LINELENGTH = 26;

		private byte[] _Data;


		public LowDpAcquiredData()
		{
			_Data = new byte[LENGTH];
		}

		public short[] RawValues
		{
			get
			{
				var values = new short[94];
				for( int i=0;i<values.Length;i++ )
				{
					// Value i sits at bytes 35+2i and 36+2i, so the 94 values span bytes 35..222
					// in the machine byte order of BitConverter. A new array is built on every
					// get, so editing it does not change _Data.
					values[i] = BitConverter.ToInt16( _Data, 35 + i*2 );
				}

				return values;
			}
			set
			{

				// Only the first 94 entries are written. A shorter array leaves the remaining
				// slots as they were, and a null array throws.
				for( int i=0;i<Math.Min( value.Length, 94 );i++ )
				{
					var buffer = BitConverter.GetBytes( value[i] );
					Array.Copy( buffer, 0, _Data, 35 + i*2, buffer.Length ); 
				}
			}
		}

		public ushort[] NominalValues
		{
			get
			{

				var values = new ushort[94];
				for( int i=0;i<values.Length;i++ )
				{
					values[i] = BitConverter.ToUInt16( _Data, 235 + i*2 );
				}

				return values;
			}
			set
			{

				for( int i=0;i<Math.Min( value.Length, 94 );i++ )
				{
					var buffer = BitConverter.GetBytes( value[i] );
					Array.Copy( buffer, 0, _Data, 235 + i*2, buffer.Length ); 
				}
			}
		}

		public short[] TemperatureValues
		{
			get
			{
				var values = new short[94];
				for( int i=0;i<values.Length;i++ )
				{
					// The third table spans bytes 435..622, which ends inside the 635-byte buffer.
					values[i] = BitConverter.ToInt16( _Data, 435 + i*2 );
				}

				return values;
			}
			set
			{
				for( int i=0;i<Math.Min( value.Length, 94 );i++ )
				{
					var buffer = BitConverter.GetBytes( value[i] );
					Array.Copy( buffer, 0, _Data, 435 + i*2, buffer.Length ); 
				}
			}
		}

		public byte AcquiredCount
		{
			get { return _Data[0]; }
			set { _Data[0] = value; }
		}

		public string ReadCommand
		{
	 		get { return string.Format( "ERD 0;{0:000};{1:000};", START, LENGTH ); }
		}

		public void SetData( string data )
		{
			// Empty fields are dropped, so "1;;2" fills bytes 0 and 1. Items past byte 634 are
			// ignored, and a short reply leaves the tail unchanged. byte.Parse throws on anything
			// outside 0..255, after the earlier bytes are already overwritten.
			string[] items = data.Split( new char[]{ ';' }, StringSplitOptions.RemoveEmptyEntries );
			for( int i=0;i<items.Length;i++ )
			{
				if( _Data.Length <= i )
					break;

				_Data[i] = byte.Parse( items[i] );
			}
		}


		public string[] Commands
		{
			get 
			{
				// ceil(635 / 26) = 25, so there is one EWR entry for each line that Data builds.
				int lineCount = (int)Math.Ceiling( (double)LENGTH / (double)LINELENGTH );
				string[] lines = new string[lineCount];

				for( int l=0;l<lines.Length;l++ )
					lines[l] = "EWR";

				return lines;
			}
		}

		public string[] Data
		{
			get 
			{
			 	int lineCount =  (int)Math.Ceiling( (double)LENGTH / (double)LINELENGTH );
				string[] lines = new string[lineCount];

				for( int l=0;l<lines.Length;l++ )
				{
					string line = string.Format( "0;{0:0000};", START + l*LINELENGTH );
					for( int i=0;i<LINELENGTH;i++ )
					{
						int idx = l*LINELENGTH + i;
						if( _Data.Length <= idx )
							break;

						line = string.Format( "{0}{1:000};", line, _Data[idx] );
					}

					lines[l] = line;
				}

				return lines;
			}
		}		
	}
}
