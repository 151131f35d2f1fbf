/*
 * Describes one numbered device test: the caller sets Number and Parameter, Result holds the
 * outcome, and Delay gives the wait that belongs to that test number.
 */
namespace ZaldaRo.Driver.A3000.HP23
{
    public class HP23Test : ITestCommand
    {
        #region Test Numbers

        public enum eTest : int
        {
            Reset = 1,
            EraseEeprom = 2,
            ReadADCCounts = 3,
            ReadADCmV = 4,
            SetKey = 5,
            ReadADC8Bit = 6,
            ReadPort5 = 7,
            TestMode = 8,
            Probe1VDD = 9,
            Probe1VCC = 10,
            Probe2VDD = 11,
            Probe2VCC = 12,
            Backlight = 13,
            AkkuCharge = 14,
            SetWriteProtection = 15,
            Beep = 16,
            StromMessen = 17,
            SoftwareInit = 18,
            Kontrast = 19,
            ClearBatch = 20,
            RebuildTextIndex = 21,
            RTCReadControl = 22,
            RTCWriteControl = 23,
            SetDAC1 = 24,
            SetDAC2 = 25,
            SetDAC3 = 26,
            SetDAC4 = 27,
            SetEndstufe = 28,
            SetRelais1 = 29,
            SetRelais2 = 30,
            SetRelais3 = 31,
            SetRelais4 = 32,
            ParseFormula1 = 40,
            ParseFormula2 = 41
        }
        #endregion



        public int Number { get; set; }

        public string Parameter { get; set; }

        public string Result { get; set; }

        /// <summary>
        /// Wait by test number: 400 by default, 0 for Reset (1), 4000 for EraseEeprom (2), 3000 for
        /// StromMessen (17) and 1000 for RebuildTextIndex (21). The checks compare the raw int, so
        /// any other number, whether listed in eTest or not, gets 400.
        /// </summary>
        public int Delay
        {
            get
            {
                int delay = 4 * 100;
                if (Number == 1) delay = 0;
                if (Number == 2) delay = 40 * 100;
                if (Number == 17) delay = 30 * 100;
                if (Number == 21) delay = 10 * 100;

                return delay;
            }
        }
    }
}
