/*
 * Describes one test request for the device: a test number taken from the sparse eTest codes, a
 * parameter string, a settable result string and a fixed delay of 400.
 */
using ZaldaRo.Driver.A3000;

namespace ZaldaRo.Driver.A3000.AF4
{
    public class AF4Test : ITestCommand
    {
        #region konstanten

        /// <summary>
        /// The values are set explicitly and leave gaps (1, 3–4, 15, 31–40, 45, 61–65), so member
        /// order does not determine them.
        /// </summary>
        public enum eTest:int
        {
            Reset = 1,

            TestUart = 3,                    // 3;
            TestSwitch = 4,                  // 4;
            EnableWriteProtection = 15,      // 15;

            // Messwert
            ReadValues = 31,                 // 31;TP2Float1,TP2Float2,…,TP2Float8
            SetFloat = 32,                   // 32;TP2Float1,TP2Float2,…,TP2Float8
            SetInt = 33,                     // 33;TP2Int1,TP2Int2,…,TP2Int8
            AddLookupTableEntry = 34,        // 34;TP2Float9,TP2Float10
            DeleteLookupTable = 35,          // 35
            UserAdjust = 36,                 // 36
            FactoryAdjust = 37,              // 37
            UserAdjustTemp = 38,             // 38
            SetFixValue = 40,                // 40;0/1;b7…b0;0;TempWert; ProcPWert; AmbiPWert; OpTimeWert
            ContinouslyMeasure = 45,         // 45;0/1

            //---------------------------------------------
            // DAC
            EraseDACEeprom = 61,             // 61
            ReadDACEeprom = 62,              // 62
            WriteDACGain = 63,               // 63;0/1;Gain
            WriteDACOffset = 64,             // 64;0/1;Offset
            WriteDACEepromSerial =65,        // 65;Serial
        }
        #endregion

        public int Number { get; set; }
        /// <summary>
        /// The same 400 applies to every AF4 test, and the property has no setter.
        /// </summary>
        public int Delay => 400;
        public string Parameter { get; set; }
        public string Result { get; set; }
    }
}
