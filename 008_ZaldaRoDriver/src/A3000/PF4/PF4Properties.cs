/*
 * Maps a 382-byte configuration block, read from device address 336, onto typed properties. Their
 * ERD attributes give a byte offset into that block, plus a bit number or a string length where
 * needed. SetData copies the reply to ReadCommand into _Data and then passes the buffer to
 * ERDSerializer.TakeData. The Data getter first calls ERDSerializer.PutData and then formats _Data
 * into 15 write lines. Commands and Data both end with one extra entry for a TST command with
 * parameter 18. Read-only string properties turn the stored unit enums into display text.
 */
using System;
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.A3000;
using System.Xml.Serialization;
using ZaldaRo.Driver.LowLevel.Drv3000;

namespace ZaldaRo.Driver.A3000.PF4
{
	[XmlRoot( "DeviceProperties" )]
	public class PF4Properties: IReadObject, IWriteObject
	{
		/// <summary>
		/// The values are byte offsets into _Data, and the gap to the next entry gives the field
		/// width. For example, FixValueP at 110 and FixValueT at 114 leave four bytes for a float.
		/// The descriptions from 13 to 73 are 12 bytes apart. The ERD attributes below use the same
		/// numbers.
		/// </summary>
		public enum eAdr
		{
			Bits1				= 0,
			Bits2				= 1,
			UnitHumi			= 2,
			UnitHumiString		= 3,
			UnitTemp			= 5,
			UnitPressure		= 6,
			UnitEnthalpie		= 7,
			UnitConc1			= 8,
			UnitConc2			= 9,
			LightTimeout		= 10,
			LcdKontrast			= 11,
			LcdBacklight		= 12,
			DescriptionDevice	= 13,
			DescriptionPressure	= 25,
			DescriptionPT100	= 37,
			DescriptionRelais	= 49,
			DescriptionHC2		= 61,
			ADCUnit				= 73,
			DescriptionADC		= 77,
			Res1				= 89,
			Interval			= 109,
			FixValueP			= 110,
			FixValueT			= 114,
			FixValue1			= 118,
			FixValue2			= 122,
			Endstufe			= 126,
			Out1Select			= 127,
			Out1Reserve			= 128,
			Out1LowRange		= 129,
			Out1HighRange		= 131,
			Out2Select			= 133,
			Out2Reserve			= 134,
			Out2LowRange		= 135,
			Out2HighRange		= 137,
			DisplayRow1			= 139,
			DisplayRow2			= 140,
			DisplayRow3			= 141,
			Res2				= 142,
			CalcSelect			= 151,
			AlarmPLo			= 152,
			AlarmPHi			= 156,
			AlarmPHy			= 160,
			AlarmTLo			= 164,
			AlarmTHi			= 168,
			AlarmTHy			= 172,
			Alarm1Lo			= 176,
			Alarm1Hi			= 180,
			Alarm1Hy			= 184,
			Alarm2Lo			= 188,
			Alarm2Hi			= 192,
			Alarm2Hy			= 196,
			Alarm3Lo			= 200,
			Alarm3Hi			= 204,
			Alarm3Hy			= 208,
			AlarmPEnable		= 212,
			AlarmTEnable		= 213,
			Alarm1Enable		= 214,
			Alarm2Enable		= 215,
			Alarm3Enable		= 216,
			AlarmADCEnable		= 217,
			AlarmADCLo			= 218,
			AlarmADCHi			= 222,
			AlarmADCHy			= 226,
			Res3				= 230,
			Pressure			= 243,
			FDA_ID				= 247,
			FDADate				= 251,
			Res4				= 255,
			DPressureFilter		= 288,
			DPressureUnit		= 289,
			DPressureDecimals	= 290,

			Res5				= 291,

			RelaisOn1			= 307,
			RelaisOn2			= 308, 
			Res6				= 309, 
			RelaisOff1			= 311,
			RelaisOff2			= 312,
			Res7				= 313,
			RelaisOnDelay		= 315,
			RelaisOffDelay		= 317,

			LockStatus			= 319,
			LockPassword		= 320,
			Res8				= 328,

			FixValueADC			= 352,
			ADCRangeLow			= 356,
			ADCRangeHigh		= 358,
			ADCScaleLow			= 360, 
			ADCScaleHigh		= 364,

			ADCBits				= 370,
			Res9				= 371,
		}

		/// <summary>
		/// This enum is stored as one byte, from Endstufe0_1V = 0 to Endstufe4_20mA = 4.
		/// PF4Status.eEndstufe numbers the same stages one higher because its Undefined takes 0, so
		/// values do not carry over between the two enums by cast.
		/// </summary>
		public enum eEndstufe: byte
		{
			Endstufe0_1V,
			Endstufe0_5V,
			Endstufe0_10V,
			Endstufe0_20mA,
			Endstufe4_20mA,
		}

		public enum eDataSelect: byte
		{
			Unused,
			DiffPressure,
			PT100,
			Humi,
			Temp,
			Calc,
			AnalogInput,
		}

		public enum eBacklight: byte
		{
			AllwaysOff,
			AllwaysOn,
			OnAfterKeyPress,
		}

		/// <summary>
		/// The units run 0..13 in sequence, and UNIT_USER then jumps to 100.
		/// </summary>
		public enum eUnit: byte
		{
			UNIT_NONE,
			UNIT_HUMI,
			UNIT_HUMI_AW,
			UNIT_C,
			UNIT_F,
			UNIT_hPa,
			UNIT_InHG,
			UNIT_PSI,
			UNIT_kJkg,
			UNIT_BTUlb,
			UNIT_gm3,
			UNIT_grft3,
			UNIT_gkg, 
			UNIT_grlb,
			UNIT_USER = 100
		}

		public enum eCalculation: byte
		{
			CALC_NONE,
			CALC_DEWPOINT_DP,
			CALC_FROSTPOINT_FP,
			CALC_WETBULB_Tw,
			CALC_ENTHALPY_H,
			CALC_VAPOR_CONC_Dv,
			CALC_SPEC_HUMI_Q,
			CALC_MIXING_RATIO_R,
			CALC_CONC_AT_SAT_Dvs,
			CALC_PARTIAL_PR_E,
			CALC_SATURATION_PR_Ew,
		}

		public enum ePressureUnit : byte
		{
			Pressure_Pa		= 0,
			Pressure_inH2O	= 1,
			Pressure_PSI	= 2,
			Pressure_mBar	= 3,
			Pressure_mmHG	= 4,
			Pressure_mmH2O	= 5,
			Pressure_Torr	= 6,
			Pressure_gcm2	= 7,
		}

		private static readonly int START	= 336;
		private static readonly int LENGTH	= 382;
		private static readonly int LINELENGTH = 26;

		private byte[] _Data;

		public PF4Properties()
		{
			_Data = new byte[LENGTH];
		}


		/// <summary>
		/// Byte 0 holds eight flags in bits 0..7. Byte 1 holds three flags in bits 0..2, which are
		/// listed below out of bit order.
		/// </summary>
		[ERDBit(	0,0	)] public bool			TrendEnable				{ get; set; }
		[ERDBit(	0,1	)] public bool			MenuEnable				{ get; set; }
		[ERDBit(	0,2	)] public bool			ShowAccurate			{ get; set; }
		[ERDBit(	0,3	)] public bool			FixValueIfNoProbe		{ get; set; }
		[ERDBit(	0,4	)] public bool			FixValuePEnable			{ get; set; }
		[ERDBit(	0,5	)] public bool			FixValueTEnable			{ get; set; }
		[ERDBit(	0,6	)] public bool			FixValue1Enable			{ get; set; }
		[ERDBit(	0,7	)] public bool			FixValue2Enable			{ get; set; }

		[ERDBit(	1,2	)] public bool			FixValueADCEnable		{ get; set; }
		[ERDBit(	1,0	)] public bool			UseHygroclipAlarm		{ get; set; }
		[ERDBit(	1,1	)] public bool			LoadCompensation		{ get; set; }

		[ERDEnum(	2	)] public eUnit			UnitHumi				{ get; set; }
		/// <summary>
		/// This is a two-byte string at offsets 3..4, which is why eAdr has no entry at 4.
		/// </summary>
		[ERDString( 3,	2	)] public string		UnitHumiString			{ get; set; }
		[ERDEnum(	5	)] public eUnit			UnitTemp				{ get; set; }
		public string TempUnitString
		{
			get
			{
				// Only UNIT_C and UNIT_F are mapped, so any other value in byte 5 gives "?".
				switch( UnitTemp )
				{
					case eUnit.UNIT_C:	return "°C";
					case eUnit.UNIT_F:	return "°F";
				}

				return "?";
			}
		}


		[ERDEnum(	6	)] public eUnit			UnitPressure			{ get; set; }
		public string PressureUnitString
		{
			get
			{
				// Only hPa and InHG are mapped; UNIT_PSI or any other value in byte 6 gives "?".
				switch( UnitPressure )
				{
					case eUnit.UNIT_hPa:	return "hPa";
					case eUnit.UNIT_InHG:	return "Inch HG";
				}

				return "?";
			}
		}

		[ERDEnum(	7	)] public eUnit			UnitEnthalpy			{ get; set; }
		[ERDEnum(	8	)] public eUnit			UnitConcentration1		{ get; set; }
		[ERDEnum(	9	)] public eUnit			UnitConcentration2		{ get; set; }
		[ERDByte(	10	)] public byte			BackLightTimeout		{ get; set; }
		[ERDByte(	11	)] public byte			Kontrast				{ get; set; }
		[ERDEnum(	12	)] public eBacklight	Backlight				{ get; set; }

		/// <summary>
		/// Five 12-byte strings run back to back from 13 to 72. A 4-byte unit follows at 73 and
		/// another 12-byte string at 77..88. The Res1 range 89..108 has no property.
		/// </summary>
		[ERDString(	13, 12	)] public string		Description			{ get; set; }
		[ERDString(	25, 12	)] public string		DescriptionPressure { get; set; }
		[ERDString(	37, 12	)] public string		DescriptionPT100	{ get; set; }
		[ERDString(	49, 12	)] public string		DescriptionRelais	{ get; set; }
		[ERDString(	61, 12	)] public string		DescriptionHC2		{ get; set; }
		[ERDString(	73,  4	)] public string		ADCUnit				{ get; set; }
		[ERDString(	77, 12	)] public string		DescriptionADC		{ get; set; }

		[ERDByte(	109	)] public byte		MeasureIntervall		{ get; set; }
		[ERDFloat(	110	)] public float		FixValueP				{ get; set; }
		[ERDFloat(	114	)] public float		FixValueT				{ get; set; }
		[ERDFloat(	118	)] public float		FixValue1				{ get; set; }
		[ERDFloat(	122	)] public float		FixValue2				{ get; set; }

		[ERDEnum(	126	)] public eEndstufe		Endstufe			{ get; set; }
		[ERDEnum(	127	)] public eDataSelect	Out1Select			{ get; set; }
		/// <summary>
		/// Out1Low and Out1Hi are two-byte shorts at 129 and 131. The reserve byte 128 between
		/// select and range has no property.
		/// </summary>
		[ERDShort(	129	)] public short			Out1Low				{ get; set; }
		[ERDShort(	131	)] public short			Out1Hi				{ get; set; }
		[ERDEnum(	133	)] public eDataSelect	Out2Select			{ get; set; }
		[ERDShort(	135	)] public short			Out2Low				{ get; set; }
		[ERDShort(	137	)] public short			Out2Hi				{ get; set; }
							   
		[ERDEnum(	139	)] public eDataSelect	DisplayRow1			{ get; set; }
		[ERDEnum(	140	)] public eDataSelect	DisplayRow2			{ get; set; }
		[ERDEnum(	141	)] public eDataSelect	DisplayRow3			{ get; set; }

		[ERDEnum(	151	)] public eCalculation	Calculation			{ get; set; }
		public string CalcUnitString
		{
			get
			{
				// Picks where the unit comes from by calculation type. Dew point, frost point and
				// wet bulb reuse TempUnitString, and the two pressures reuse PressureUnitString.
				// Enthalpy and each concentration pair read their own unit field. For example,
				// CALC_ENTHALPY_H with UNIT_kJkg gives "kJ/kg". With UNIT_C instead, the inner
				// switch matches nothing, break leaves the outer switch, and "?" is returned, as
				// it is for CALC_NONE.
				switch( Calculation )
				{
					case eCalculation.CALC_DEWPOINT_DP:
					case eCalculation.CALC_FROSTPOINT_FP:
					case eCalculation.CALC_WETBULB_Tw:
						{
							return TempUnitString;
						}

					case eCalculation.CALC_ENTHALPY_H:
						{
							switch( UnitEnthalpy )
							{
								case eUnit.UNIT_kJkg:	return "kJ/kg";
								case eUnit.UNIT_BTUlb:	return "BTU/lb";
							} 

							break;
						}

					case eCalculation.CALC_PARTIAL_PR_E:
					case eCalculation.CALC_SATURATION_PR_Ew:
						{
							return PressureUnitString;
						}

					case eCalculation.CALC_VAPOR_CONC_Dv:
					case eCalculation.CALC_CONC_AT_SAT_Dvs:
						{
							switch( UnitConcentration1 )
							{
								case eUnit.UNIT_gm3:	return "g/m3";
								case eUnit.UNIT_grft3:	return "gr/ft3";
							}

							break;
						}

					case eCalculation.CALC_SPEC_HUMI_Q:
					case eCalculation.CALC_MIXING_RATIO_R:
						{
							switch( UnitConcentration2 )
							{
								case eUnit.UNIT_gkg:	return "g/kg";
								case eUnit.UNIT_grlb:	return "gr/lb";
							}

							break;
						}
				}

				return "?";
			}
		}

		/// <summary>
		/// There are five triples of low, high and hysteresis floats, 12 bytes per triple, covering
		/// 152..211.
		/// </summary>
		[ERDFloat(	152	)] public float		AlarmPLo				{ get; set; }
		[ERDFloat(	156	)] public float		AlarmPHi				{ get; set; }
		[ERDFloat(	160	)] public float		AlarmPHy				{ get; set; }
		[ERDFloat(	164	)] public float		AlarmTLo				{ get; set; }
		[ERDFloat(	168	)] public float		AlarmTHi				{ get; set; }
		[ERDFloat(	172	)] public float		AlarmTHy				{ get; set; }
		[ERDFloat(	176	)] public float		Alarm1Low				{ get; set; }
		[ERDFloat(	180	)] public float		Alarm1Hi				{ get; set; }
		[ERDFloat(	184	)] public float		Alarm1Hy				{ get; set; }
		[ERDFloat(	188	)] public float		Alarm2Low				{ get; set; }
		[ERDFloat(	192	)] public float		Alarm2Hi				{ get; set; }
		[ERDFloat(	196	)] public float		Alarm2Hy				{ get; set; }
		[ERDFloat(	200	)] public float		Alarm3Low				{ get; set; }
		[ERDFloat(	204	)] public float		Alarm3Hi				{ get; set; }
		[ERDFloat(	208	)] public float		Alarm3Hy				{ get; set; }

		/// <summary>
		/// Each enable flag is bit 0 of its own byte, from 212 to 217.
		/// </summary>
		[ERDBit(	212,0	)] public bool		AlarmPEnable			{ get; set; }
		[ERDBit(	213,0	)] public bool		AlarmTEnable			{ get; set; }
		[ERDBit(	214,0	)] public bool		Alarm1Enable			{ get; set; }
		[ERDBit(	215,0	)] public bool		Alarm2Enable			{ get; set; }
		[ERDBit(	216,0	)] public bool		Alarm3Enable			{ get; set; }
		[ERDBit(	217,0	)] public bool		AlarmADCEnable			{ get; set; }

		[ERDFloat(	218	)] public float		AlarmADCLo				{ get; set; }
		[ERDFloat(	222	)] public float		AlarmADCHi				{ get; set; }
		[ERDFloat(	226	)] public float		AlarmADCHy				{ get; set; }

		[ERDFloat(	243	)] public float		PressureConst			{ get; set; }

		[ERDByte(	288	)] public byte			DPressureFilter			{ get; set; }
		[ERDEnum(	289	)] public ePressureUnit	DPressureUnit			{ get; set; }

		public string DPressureUnitString
		{
			get
			{
				// The eight pressure units map one to one, and a stored byte outside 0..7 gives
				// "?".
				switch( DPressureUnit )
				{
					case ePressureUnit.Pressure_Pa:		return "Pa";
					case ePressureUnit.Pressure_inH2O:	return "inch H20";
					case ePressureUnit.Pressure_PSI:	return "PSI";	
					case ePressureUnit.Pressure_mBar:	return "mBar";
					case ePressureUnit.Pressure_mmHG:	return "mmHG";
					case ePressureUnit.Pressure_mmH2O:	return "mmH20";
					case ePressureUnit.Pressure_Torr:	return "Torr";
					case ePressureUnit.Pressure_gcm2:	return "g/cm2";
				}

				return "?";
			}
 
		}

		[ERDByte(	290	)] public byte			DPressureDecimals		{ get; set; }

		/// <summary>
		/// The relay-on triggers share byte 307 in bits 0..5, and the relay-off modes share byte
		/// 311.
		/// </summary>
		[ERDBit(	307,0	)] public bool		RelaisOnPressAlarm		{ get; set; }
		[ERDBit(	307,1	)] public bool		RelaisOnPT100Alarm		{ get; set; }
		[ERDBit(	307,2	)] public bool		RelaisOnHumiAlarm		{ get; set; }
		[ERDBit(	307,3	)] public bool		RelaisOnTempAlarm		{ get; set; }
		[ERDBit(	307,4	)] public bool		RelaisOnCalcAlarm		{ get; set; }
		[ERDBit(	307,5	)] public bool		RelaisOnADCAlarm		{ get; set; }
		[ERDBit(	311,0	)] public bool		RelaisOffWhenAlarmEnds	{ get; set; }
		[ERDBit(	311,1	)] public bool		RelaisOffAfterTimeout	{ get; set; }
		/// <summary>
		/// These are two-byte unsigned values at 315 and 317. eAdr names those offsets
		/// RelaisOnDelay and RelaisOffDelay.
		/// </summary>
		[ERDUShort(	315	)] public ushort	RelaisOnDelay			{ get; set; }
		[ERDUShort(	317	)] public ushort	RelaisTimeout			{ get; set; }

		[ERDInt(						247	)] public Int32				FDA_ID				{ get; set; }
		[ERDDateTimeUInt32_2000_5S(		251	)] public DateTime			FDADate				{ get; set; }

		[ERDFloat(	352	)] public float		FixValueADC				{ get; set; }
		[ERDUShort(	356	)] public ushort	ADCRangeLow				{ get; set; }
		[ERDUShort(	358	)] public ushort	ADCRangeHigh			{ get; set; }
		[ERDFloat(	360	)] public float		ADCScaleLow				{ get; set; }
		[ERDFloat(	364	)] public float		ADCScaleHigh			{ get; set; }

		[ERDBit(			370,0	)] public bool	ADCEnable			{ get; set; }
		[ERDBit(			370,2	)] public bool	ADCUnitAuto			{ get; set; }

		/// <summary>
		/// Protection is bit 0 of byte 319, and the password is the 8 bytes 320..327.
		/// </summary>
		[ERDBit(			319,0	)] public bool		Protection		{ get; set; }
		[ERDString(			320,8	)] public string	Password		{ get; set; }



		public string ReadCommand
		{
	 		get { return string.Format( "ERD 0;{0:000};{1:000};", START, LENGTH ); }
		}

		public void SetData( string data )
		{
			// TakeData runs only after the whole reply is copied. If byte.Parse throws, the
			// leading bytes of _Data are already replaced but TakeData is never reached.
			string[] items = data.Split( new char[]{ ';' }, StringSplitOptions.RemoveEmptyEntries );
			for( int i=0;i<items.Length;i++ )
			{
				if( _Data.Length <= i )
					break;

				_Data[i] = byte.Parse( items[i] );
			}

			ERDSerializer.TakeData( this, _Data );
		}

		public string[] Commands
		{
			get 
			{
				// ceil(382 / 26) = 15 EWR lines, and one more entry is added for the final TST.
				int lineCount = (int)Math.Ceiling( (double)LENGTH / (double)LINELENGTH );
				lineCount++;							// Test Befehl anhängen
				string[] lines = new string[lineCount];

				for( int l=0;l<lines.Length-1;l++ )
					lines[l] = "EWR";

				lines[lines.Length-1] = "TST";


				return lines;
			}
		}

		public string[] Data
		{
			get 
			{
				// PutData is called before formatting, so each read of Data formats _Data as it
				// stands after that call.
				ERDSerializer.PutData( this, _Data );

				int lineCount = (int)Math.Ceiling( (double)LENGTH / (double)LINELENGTH );
				lineCount++;
				string[] lines = new string[lineCount];

				for( int l=0;l<lines.Length-1;l++ )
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

				// This last entry sits at the same index as "TST" in Commands. 18 is the number of
				// PF4Test.eTest.SoftwareInit.
				lines[lines.Length-1] = "18;";


				return lines;
			}
		}
	}
}
