/*
 * Holds one test request: an eTest number, a text parameter and a result, plus a wait value
 * derived from the number.
 */
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.A3000;
using System.Xml.Serialization;
using ZaldaRo.Driver.LowLevel.Drv3000;

namespace ZaldaRo.Driver.A3000.PF4
{
	public class PF4Test : ITestCommand
	{
		public enum eTest
		{
			Reset						= 1,
			EraseEeprom					= 2,
			ReadADC						= 3,
			SetDAC1						= 4,
			SetDAC2						= 5,
			InitDAC						= 6,
			ReadPort3					= 7,

			TestMode					= 12,
			Backlight					= 13,

			EnableWriteProtection		= 15,

			StromMessen					= 17,
			SoftwareInit				= 18,
			Kontrast					= 19,
			SetEndstufe					= 20,
			SetRelais					= 21,

			ResetPressureUserAdjust		= 22,
			ResetPressureOrgAdjust		= 23,
			OffsetAdjustPressureUser	= 24,
			OffsetAdjustPressureOrg		= 25,
			GainAdjustPressureUser		= 26,
			GainAdjustPressureOrg		= 27,

			ResetTempUserAdjust			= 28,
			ResetTempOrgAdjust			= 29,
			OffsetAdjustTempUser		= 30,
			OffsetAdjustTempOrg			= 31,
		}



		public int Number			{ get; set; }
		public string Parameter		{ get; set; }
		public string Result		{ get; set; }
		public int Delay			
		{
			get
			{
				// The default is 400. Number is compared as a plain int: 1 (Reset) gives 0, 2
				// (EraseEeprom) gives 4000 and 17 (StromMessen) gives 3000.
				int delay = 400;

				if( Number == 1 )
					delay = 0;

				if( Number == 2 )
					delay = 4000;

				if( Number == 17 )
					delay = 3000;

				return delay;
			}
		} 
	}
}
