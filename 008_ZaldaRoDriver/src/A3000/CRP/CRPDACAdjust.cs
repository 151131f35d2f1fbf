/*
 * Holds calibration gain and offset words for four analog outputs and moves them between
 * properties and the device's semicolon-separated ERD/EWR text. To read, a caller sends
 * ReadCommand and passes the reply to SetData. SetData parses the reply into the byte buffer _Data
 * and then has ERDSerializer.TakeData fill the attributed properties from it. To write, Data first
 * has ERDSerializer.PutData copy the properties into _Data and then cuts the buffer into 32-byte
 * lines, while Commands supplies one "EWR" per line, so both arrays have the same length. _Data is
 * shared by both directions and keeps its bytes between calls.
 */
using System;

using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Serialization;
using System.Xml.Serialization;


//Set DAC1 x
//                   1 --> x=1
//                   2 --> X=0 ==> X=0.1V 364 0.5 367 10V 283 0.5 296
//                   3 --> x=1
//     x=4:
//     x=5:
//     
//	Set DAC2 x
//                   4 --> x=0 ==> X=0.1V 370 0.5 374 10V 241 0.5 256
//                   5 --> x=0
//                   6 --> x=0
//        

namespace ZaldaRo.Driver.A3000.CRP
{
	[XmlRoot("DeviceDACAdjust")]
	public class CRPDACAdjust : IReadObject, IWriteObject
	{
		/// <summary>
		/// Start of each output's block inside the read range; blocks are 0x14 (20) bytes apart,
		/// room for the ten UInt16 values listed in eAdr2.
		/// </summary>
		enum eAdr : int
		{
			DAC_Out1 = 0x00,	//Base 00/0x00; Länge 20/0x14 
			DAC_Out2 = 0x14,	//Base 20/0x14; Länge 20/0x14 
			DAC_Out3 = 0x28,	//Base 40/0x28; Länge 20/0x14 
			DAC_Out4 = 0x3c,	//Base 60/0x3c; Länge 20/0x14 
			DAC_Reserve1 = 0x50,//Base 80/0x50; Länge  1/0x01 
			//Fixe 137 Bytes. Wegen alignment ergibt sizeof(FactorySettings) = 140 Bytes
		};

		/// <summary>
		/// Offset of each value inside one output block; a property's buffer offset is the block
		/// base plus this offset, two bytes per value.
		/// </summary>
		enum eAdr2 : int
		{
			DAC_1V_Gain = 0x00,			// UInt16 audOutput1V_DACGain;
			DAC_1V_Offset = 0x02,		// UInt16 audOutput1V_DACOffset;
			DAC_5V_Gain = 0x04,			// UInt16 audOutput5V_DACGain;
			DAC_5V_Offset = 0x06,		// UInt16 audOutput5V_DACOffset;
			DAC_10V_Gain = 0x08,		// UInt16 audOutput10V_DACGain;
			DAC_10V_Offset = 0x0a,		// UInt16 audOutput10V_DACOffset;
			DAC_20mA_Gain = 0x0c,		// UInt16 audOutput20mA_DACGain;
			DAC_20mA_Offset = 0x0e,		// UInt16 audOutput20mA_DACOffset;
			DAC_420mA_Gain = 0x10,		// UInt16 audOutput420mA_DACGain;
			DAC_420mA_Offset = 0x12,	// UInt16 audOutput420mA_DACOffset;
		};


		/// <summary>
		/// START is the device address of byte 0 of _Data (0x100 = 256), LENGTH is the byte count
		/// read and written (0x89 = 137), and LINELENGTH is the number of bytes per write line.
		/// </summary>
		private static readonly int START = 0x100;
		private static readonly int LENGTH = 0x89;
		private static readonly int LINELENGTH = 0x20;

		/// <summary>
		/// Raw image of the device range; index i corresponds to device address START + i.
		/// </summary>
		private byte[] _Data;

		public CRPDACAdjust()
		{
			_Data = new byte[LENGTH];
		}

		//Out1
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_1V_Gain)]
		public ushort Out1_1V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_1V_Offset)]
		public ushort Out1_1V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_5V_Gain)]
		public ushort Out1_5V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_5V_Offset)]
		public ushort Out1_5V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_10V_Gain)]
		public ushort Out1_10V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_10V_Offset)]
		public ushort Out1_10V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_20mA_Gain)]
		public ushort Out1_20mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_20mA_Offset)]
		public ushort Out1_20mA_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_420mA_Gain)]
		public ushort Out1_420mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out1 + (int)eAdr2.DAC_420mA_Offset)]
		public ushort Out1_420mA_Offset { get; set; }

		//Out2
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_1V_Gain)]
		public ushort Out2_1V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_1V_Offset)]
		public ushort Out2_1V_Offset { get; set; }
		/// <summary>
		/// Example: the Out2 base 0x14 plus the 5V gain offset 0x04 gives buffer offset 0x18 (24).
		/// </summary>
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_5V_Gain)]
		public ushort Out2_5V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_5V_Offset)]
		public ushort Out2_5V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_10V_Gain)]
		public ushort Out2_10V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_10V_Offset)]
		public ushort Out2_10V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_20mA_Gain)]
		public ushort Out2_20mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_20mA_Offset)]
		public ushort Out2_20mA_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_420mA_Gain)]
		public ushort Out2_420mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out2 + (int)eAdr2.DAC_420mA_Offset)]
		public ushort Out2_420mA_Offset { get; set; }

		//Out3
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_1V_Gain)]
		public ushort Out3_1V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_1V_Offset)]
		public ushort Out3_1V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_5V_Gain)]
		public ushort Out3_5V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_5V_Offset)]
		public ushort Out3_5V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_10V_Gain)]
		public ushort Out3_10V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_10V_Offset)]
		public ushort Out3_10V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_20mA_Gain)]
		public ushort Out3_20mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_20mA_Offset)]
		public ushort Out3_20mA_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_420mA_Gain)]
		public ushort Out3_420mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out3 + (int)eAdr2.DAC_420mA_Offset)]
		public ushort Out3_420mA_Offset { get; set; }

		//Out4
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_1V_Gain)]
		public ushort Out4_1V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_1V_Offset)]
		public ushort Out4_1V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_5V_Gain)]
		public ushort Out4_5V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_5V_Offset)]
		public ushort Out4_5V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_10V_Gain)]
		public ushort Out4_10V_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_10V_Offset)]
		public ushort Out4_10V_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_20mA_Gain)]
		public ushort Out4_20mA_Gain { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_20mA_Offset)]
		public ushort Out4_20mA_Offset { get; set; }
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_420mA_Gain)]
		public ushort Out4_420mA_Gain { get; set; }
		/// <summary>
		/// The Out4 base 0x3c plus 0x12 gives 0x4e (78), the highest offset any property here uses,
		/// so the mapped values end at byte 79.
		/// </summary>
		[ERDUShort((int)eAdr.DAC_Out4 + (int)eAdr2.DAC_420mA_Offset)]
		public ushort Out4_420mA_Offset { get; set; }


		public string ReadCommand
		{
			get
			{
				// The address is padded to five digits and the length to three, e.g. "ERD
				// 0;00256;137;".
				return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
			}
		}

		public void SetData(string data)
		{
			// Empty entries are dropped, so a trailing ';' gives no extra token; each remaining
			// token is one byte in address order.
			string[] s = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

			for (int i = 0; i < s.Length; i++)
			{
				// Tokens past LENGTH are ignored; if fewer arrive, the tail of _Data keeps its
				// earlier bytes.
				if (_Data.Length <= i) break;
				// byte.Parse throws on a non-numeric token or a value above 255, and in that case
				// TakeData is not reached.
				_Data[i] = byte.Parse(s[i]);
			}

			// Runs only after the buffer has been filled from the reply, so the properties are
			// read from the new bytes.
			ERDSerializer.TakeData(this, _Data);
		}

		public string[] Commands
		{
			get
			{
				// 137 / 32 rounds up to 5 lines, the same count Data produces.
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
				// Must run before formatting so property edits reach _Data; without it the lines
				// would repeat the bytes last read.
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
						// Each byte is written as three decimal digits followed by ';', e.g. 7
						// becomes "007;".
						s = string.Format("{0}{1:000};", s, _Data[index]);
					}
					lst[i] = s;
				}
				return lst;
			}
		}
	}
}
