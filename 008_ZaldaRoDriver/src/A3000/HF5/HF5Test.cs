using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HF5
{
	public class HF5Test : ITestCommand
	{
		public enum eTest
		{
			Reset = 1,
			EraseEeprom = 2,
			ReadADC = 3,
			SetDAC1 = 4,
			SetDAC2 = 5,
			InitDAC = 6,
			ReadPort3 = 7,
			// 8 gibts nicht
			FastCharge = 9,
			//10 gibt's nicht
			ProbePower = 11,
			TestMode = 12,
			Backlight = 13,
			// 14 gibt nicht
			EnableWriteProtection = 15,
			//16 fehlt
			StromMessen = 17,
			SoftwareInit = 18,
			Kontrast = 19,
			SetEndstufe = 20,
		}

		/// <summary>
		/// Den Testmode setzen. Durch Setzen auf 0 wird der Testmode verlasssen.
		/// </summary>
		public int Number { get; set; }

		/// <summary>
		/// Parameter
		/// </summary>
		public string Parameter { get; set; }

		/// <summary>
		/// Resultat des Tests
		/// </summary>
		public string Result { get; set; }

		/// <summary>
		/// Schlafdauer in ms für den jeweiligen Test
		/// </summary>
		public int Delay
		{
			get
			{
				int n = 400;
				if (Number == 1) n = 0; //Reset
				if (Number == 2) n = 4000; //EraseEEprom 
				if (Number == (int)eTest.StromMessen) n = 3000;
				return n;

			}
		}

	}
}
