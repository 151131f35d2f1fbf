/*
 * Mirrors the 143-byte settings block of the device that starts at address 42: display and unit
 * options, analog output selection and ranges, alarm limits, descriptions, lock data, and FDA and
 * update stamps. Reading follows the same flow as the CRP classes: ReadCommand, then SetData
 * parses bytes into _Data and ERDSerializer.TakeData fills the properties. For writing, Data runs
 * PutData, cuts _Data into 26-byte lines and appends a final "18;" that lines up with the "TST"
 * that Commands places last. TempUnitString, PressureUnitString and CalcUnitString derive display
 * text from the stored enums and carry no ERD attribute.
 */
using System;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Serialization;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HF5
{
	[XmlRoot("DeviceProperties")]
	public class HF5Properties : IReadObject, IWriteObject
	{
		/// <summary>
		/// Byte offsets of the block, built as running sums of field lengths. The property
		/// attributes below repeat the same offsets as literals, so a layout change has to be made
		/// in both places. The last field, Update_ID at 139, ends at 143 = LENGTH.
		/// </summary>
		enum eAdr : int
		{
			Bits1 = 0,								//Base 0; Length 1
			Bits2 = Bits1 + 1,						//Base 1; Length 1
			UnitHumi = Bits2 + 1,					//Base 2; Length 1
			UnitHumiString = UnitHumi + 1,			//Base 3; Length 2
			UnitTemp = UnitHumiString + 2,			//Base 5; Length 1
			UnitPressure = UnitTemp + 1,			//Base 6; Länge 1
			UnitEnthalpie = UnitPressure + 1,		//Base 7; Länge 1
			UnitConc1 = UnitEnthalpie + 1,			//Base 8; Länge 1
			UnitConc2 = UnitConc1 + 1,				//Base 9; Länge 1
			LightTimeout = UnitConc2 + 1,			//Base 10; Länge 1
			LcdKontrast = LightTimeout + 1,			//Base 11; Länge 1
			LCDBacklight = LcdKontrast + 1,			//Base 12; Länge 1
			Description = LCDBacklight + 1,			//Base 13; Länge 12
			Interval = Description + 12,			//Base 25; Länge 1
			FixValue1 = Interval + 1,				//Base 26; Länge 4
			FixValue2 = FixValue1 + 4,				//Base 30; Länge 4
			AutoPowerOff = FixValue2 + 4,			//Base 34; Länge 1
			Endstufe = AutoPowerOff + 1,            //Base 35; Länge 1
			Out1Select = Endstufe + 1,				//Base 36; Länge 1
			Out1Reserve = Out1Select + 1,			//Base 37; Länge 1
			Out1LowRange = Out1Reserve + 1,			//Base 38; Länge 2
			Out1HighRange = Out1LowRange + 2,		//Base 40; Länge 2
			Out2Select = Out1HighRange + 2,			//Base 42; Länge 1
			Out2Reserve = Out2Select + 1,			//Base 43; Length  1
			Out2LowRange = Out2Reserve + 1,			//Base 44; Length  2
			Out2HighRange = Out2LowRange + 2,		//Base 46; Length  2
			Reserve3 = Out2HighRange + 2,			//Base 48; Länge 12
			CalcSelect = Reserve3 + 12,				//Base 60; Len 1
			AlarmEnable = CalcSelect + 1,			//Base 61; Len 1
			Alarm1Lo = AlarmEnable + 1,				//Base 62; Len 4
			Alarm1Hi = Alarm1Lo + 4,				//Base 66; Len 4
			Alarm1Hy = Alarm1Hi + 4,				//Base 70; Len 4
			Alarm2Lo = Alarm1Hy + 4,				//Base 74; Len 4
			Alarm2Hi = Alarm2Lo + 4,				//Base 78; Len 4
			Alarm2Hy = Alarm2Hi + 4,				//Base 82; Len 4
			Alarm3Lo = Alarm2Hy + 4,				//Base 86; Len 4
			Alarm3Hi = Alarm3Lo + 4,				//Base 90; Len 4
			Alarm3Hy = Alarm3Hi + 4,				//Base 94; Len 4
			Pressure = Alarm3Hy + 4,				//Base 98; Len 4
			ProbeDescription = Pressure + 4,		//Base 102; Len 12
			FDADate = ProbeDescription + 12,
			FDA_ID = FDADate + 4,
			Reserve4 = FDA_ID + 4,
			LockStatus = Reserve4 + 4,
			LockPassword = LockStatus + 1,
			UpdateDate = LockPassword + 8,
			Update_ID = UpdateDate + 4,
		}

		public enum eDataSelect : byte
		{
			Unused = 0,
			Humi = 1,
			Temp = 2,
			Calc = 3,
		}

		/// <summary>
		/// Output stage codes stored at offset 35; HF5Status.eEndstufe numbers the same stages one
		/// higher, with 0 there meaning undefined.
		/// </summary>
		public enum eEndstufe : byte
		{
			Endstufe0_1V = 0,
			Endstufe0_5V = 1,
			Endstufe0_10V = 2,
			Endstufe0_20mA = 3,
			Endstufe4_20mA = 4,
		}


		public enum eUnit : byte
		{
			UNIT_NONE = 0,
			UNIT_HUMI = 1,
			UNIT_HUMI_AW = 2,
			UNIT_C = 3,
			UNIT_F = 4,
			UNIT_hPa = 5,
			UNIT_InHG = 6,
			UNIT_PSI = 7,
			UNIT_kJkg = 8,
			UNIT_BTUlb = 9,
			UNIT_gm3 = 10,
			UNIT_grft3 = 11,
			UNIT_gkg = 12,
			UNIT_grlb = 13,
			UNIT_USER = 100,
		}

		public enum eCalculation : byte
		{
			CALC_NONE = 0,
			CALC_DEWPOINT_DP = 1,
			CALC_FROSTPOINT_FP = 2,
			CALC_WETBULB_Tw = 3,
			CALC_ENTHALPY_H = 4,
			CALC_VAPOR_CONC_Dv = 5,
			CALC_SPEC_HUMI_Q = 6,
			CALC_MIXING_RATIO_R = 7,
			CALC_CONC_AT_SAT_Dvs = 8,
			CALC_PARTIAL_PR_E = 9,
			CALC_SATURATION_PR_Ew = 10,
		};

		public enum ePowerOff : byte
		{
			Off = 0,
			Delay1min = 1,
			Delay5min = 2,
			Delay15min = 3,
			Delay30min = 4,
			Delay45min = 5,
			Delay60min = 6,

		}

		public enum eBacklight : byte
		{
			AllwaysOff = 0,
			AllwaysOn = 1,
			OnAfterKeyPress = 2,

		}

		//Adressbereich
		private static readonly int START = 42;
		/// <summary>
		/// Covers device bytes 42 to 184; LINELENGTH 26 splits them into six write lines.
		/// </summary>
		private static readonly int LENGTH = 143;

		private static readonly int LINELENGTH = 26;

		private byte[] _Data;

		public HF5Properties()
		{
			_Data = new byte[LENGTH];
		}

		/// <summary>
		/// ERDBit takes a byte offset and a bit number; offset 0 is Bits1 and offset 1 is Bits2 in
		/// eAdr, and bits 0 through 7 of byte 0 are each one flag.
		/// </summary>
		[ERDBit(0, 0)]
		public bool TrendEnable { get; set; }

		[ERDBit(0, 1)]
		public bool MenuEnable { get; set; }

		[ERDBit(0, 2)]
		public bool ShowCalc { get; set; }

		[ERDBit(0, 3)]
		public bool ShowAccurate { get; set; }

		[ERDBit(0, 4)]
		public bool FixValue1Enable { get; set; }

		[ERDBit(0, 5)]
		public bool FixValue2Enable { get; set; }

		[ERDBit(0, 6)]
		public bool FixValueIfNoProbe { get; set; }

		[ERDBit(0, 7)]
		public bool ShowSerialInStatusLine { get; set; }


		[ERDBit(1, 0)]
		public bool UseHygroclipAlarm { get; set; }


		/// <summary>
		/// Only bits 0 and 1 of byte 1 carry a property.
		/// </summary>
		[ERDBit(1, 1)]
		public bool LoadCompensation { get; set; }

		[ERDEnum(2)]
		public eUnit UnitHumi { get; set; }

		/// <summary>
		/// Two-character unit text at offsets 3 and 4, matching UnitHumiString in eAdr.
		/// </summary>
		[ERDString(3, 2)]
		public string UnitHumiString { get; set; }

		[ERDEnum(5)]
		public eUnit UnitTemp { get; set; }

		/// <summary>
		/// UNIT_C gives "°C", UNIT_F gives "°F", and any other value gives "?"; CalcUnitString
		/// reuses this text for temperature results.
		/// </summary>
		public string TempUnitString
		{
			get
			{
				switch (UnitTemp)
				{
					case eUnit.UNIT_C: return "°C";
					case eUnit.UNIT_F: return "°F";
					default: return "?";
				}
			}
		}


		[ERDEnum(6)]
		public eUnit UnitPressure { get; set; }

		/// <summary>
		/// Only hPa and inHg have text; any other value, UNIT_PSI included, returns "?".
		/// </summary>
		public string PressureUnitString
		{
			get
			{
				switch (UnitPressure)
				{
					case eUnit.UNIT_hPa: return "hPa";
					case eUnit.UNIT_InHG: return "Inch HG";

				}
				return "?";
			}
		}


		[ERDEnum(7)]
		public eUnit UnitEnthalpy { get; set; }

		[ERDEnum(8)]
		public eUnit UnitConcentration1 { get; set; }

		[ERDEnum(9)]
		public eUnit UnitConcentration2 { get; set; }

		[ERDByte(10)]
		public byte BackLightTimeout { get; set; }

		[ERDByte(11)]
		public byte Kontrast { get; set; }

		[ERDEnum(12)]
		public eBacklight Backlight { get; set; }

		[ERDString(13, 12)]
		public string Description { get; set; }

		[ERDByte(25)]
		public byte MeasureIntervall { get; set; }

		[ERDFloat(26)]
		public float FixValue1 { get; set; }

		[ERDFloat(30)]
		public float FixValue2 { get; set; }

		[ERDEnum(34)]
		public ePowerOff AutoPowerOff { get; set; }

		[ERDEnum(35)]
		public eEndstufe Endstufe { get; set; }

		[ERDEnum(36)]
		public eDataSelect Out1Select { get; set; }

		/// <summary>
		/// Offset 37 (Out1Reserve) is skipped; the 2-byte range limits are signed.
		/// </summary>
		[ERDShort(38)]
		public short Out1Low { get; set; }

		[ERDShort(40)]
		public short Out1Hi { get; set; }

		[ERDEnum(42)]
		public eDataSelect Out2Select { get; set; }

		[ERDShort(44)]
		public short Out2Low { get; set; }

		[ERDShort(46)]
		public short Out2Hi { get; set; }

		/// <summary>
		/// Offsets 48 to 59 (Reserve3) have no property, so the next field is at 60.
		/// </summary>
		[ERDEnum(60)]
		public eCalculation Calculation { get; set; }

		/// <summary>
		/// Picks the unit text for the selected calculation. Dew, frost and wet-bulb points use the
		/// temperature unit; enthalpy uses UnitEnthalpy; partial and saturation pressure use the
		/// pressure unit; Dv and Dvs use UnitConcentration1; Q and R use UnitConcentration2.
		/// Example: CALC_MIXING_RATIO_R with UnitConcentration2 = UNIT_grlb gives "gr/lb", while
		/// CALC_NONE falls through to "?".
		/// </summary>
		public string CalcUnitString
		{
			get
			{
				switch (Calculation)
				{
						//Unit ist in allen Fällen Temperatur
					case eCalculation.CALC_DEWPOINT_DP:
					case eCalculation.CALC_FROSTPOINT_FP:
					case eCalculation.CALC_WETBULB_Tw:
						return TempUnitString;

					case eCalculation.CALC_ENTHALPY_H:
						switch (UnitEnthalpy)
						{
							case eUnit.UNIT_kJkg: return "kJ/kg";
							case eUnit.UNIT_BTUlb: return "BTU/lb";
							default: return "?";
						}

					case eCalculation.CALC_PARTIAL_PR_E:
					case eCalculation.CALC_SATURATION_PR_Ew:
						return PressureUnitString;

					case eCalculation.CALC_VAPOR_CONC_Dv:
					case eCalculation.CALC_CONC_AT_SAT_Dvs:
						switch (UnitConcentration1)
						{
							case eUnit.UNIT_gm3: return "g/m3";
							case eUnit.UNIT_grft3: return "gr/ft3";
							default: return "?";
						}
					case eCalculation.CALC_SPEC_HUMI_Q:
					case eCalculation.CALC_MIXING_RATIO_R:
						switch (UnitConcentration2)
						{
							case eUnit.UNIT_gkg: return "g/kg";
							case eUnit.UNIT_grlb: return "gr/lb";
							default: return "?";
						}
				}
				return "?";
			}
		}

		[ERDBit(61, 0)]
		public bool Alarm1Enable { get; set; }

		[ERDBit(61, 1)]
		public bool Alarm2Enable { get; set; }

		[ERDBit(61, 2)]
		public bool Alarm3Enable { get; set; }

		/// <summary>
		/// Each alarm has low, high and hysteresis floats 4 bytes apart, filling offsets 62 to 97.
		/// </summary>
		[ERDFloat(62)]
		public float Alarm1Low { get; set; }

		[ERDFloat(66)]
		public float Alarm1Hi { get; set; }

		[ERDFloat(70)]
		public float Alarm1Hy { get; set; }

		[ERDFloat(74)]
		public float Alarm2Low { get; set; }

		[ERDFloat(78)]
		public float Alarm2Hi { get; set; }

		[ERDFloat(82)]
		public float Alarm2Hy { get; set; }

		[ERDFloat(86)]
		public float Alarm3Low { get; set; }

		[ERDFloat(90)]
		public float Alarm3Hi { get; set; }

		[ERDFloat(94)]
		public float Alarm3Hy { get; set; }

		[ERDFloat(98)]
		public float PressureConst { get; set; }

		[ERDString(102, 12)]
		public string ProbeDescription { get; set; }

		// --- Date
		[ERDDateTimeUInt32_2000_5S(114)]
		public System.DateTime FDADate { get; set; }

		/// <summary>
		/// Offsets 122 to 125 (Reserve4) follow this field and have no property.
		/// </summary>
		[ERDInt(118)]
		public int FDA_ID { get; set; }


		// --- Lock
		[ERDBit(126, 0)]
		public bool Protection { get; set; }

		/// <summary>
		/// Eight-character password at offsets 127 to 134, right after the LockStatus byte whose
		/// bit 0 is Protection.
		/// </summary>
		[ERDString(127, 8)]
		public string Password { get; set; }

		// UpdateDate  --- Date

		[ERDDateTimeUInt32_2000_5S(135)]
		public System.DateTime UpdateDate { get; set; }

		/// <summary>
		/// Last field: bytes 139 to 142, the end of the 143-byte block.
		/// </summary>
		[ERDInt(139)]
		public int Update_ID { get; set; }


		public string ReadCommand
		{
			get
			{
				// The address is padded to three digits here: "ERD 0;042;143;".
				return String.Format("ERD 0;{0:000};{1:000};", START, LENGTH);
			}
		}

		public void SetData(string data)
		{
			// Parses one byte per non-empty token and ignores extra tokens; a non-numeric token or
			// one above 255 makes Byte.Parse throw before TakeData runs.
			string[] s = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

			for (int i = 0; i < s.Length; i++)
			{
				if (_Data.Length <= i) break;
				_Data[i] = Byte.Parse(s[i]);
			}

			ERDSerializer.TakeData(this, _Data);
		}

		public string[] Commands
		{
			get
			{
				// 143 / 26 rounds up to 6 write lines, plus one slot for the trailing "TST",
				// giving 7 entries in all.
				int lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH) + 1;

				string[] cmds = new string[lines];
				for (int i = 0; i < lines - 1; i++)
					cmds[i] = "EWR";
				cmds[lines - 1] = "TST";
				return cmds;
			}
		}

		public string[] Data
		{
			get
			{
				// Properties must reach _Data before the lines are formatted.
				ERDSerializer.PutData(this, _Data);

				int lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH) + 1;
				string[] lst = new string[lines];

				for (int i = 0; i < lst.Length - 1; i++)
				{
					string s = String.Format("0;{0:0000};", START + i * LINELENGTH);
					for (int p = 0; p < LINELENGTH; p++)
					{
						int index = i * LINELENGTH + p;
						if (index >= _Data.Length) break;
						s = String.Format("{0}{1:000};", s, _Data[index]);
					}
					lst[i] = s;
				}
				// Parameter for the "TST" in the last Commands slot; 18 is SoftwareInit in
				// HF5Test.eTest.
				lst[lines - 1] = "18;";
				return lst;
			}
		}
	}
}
