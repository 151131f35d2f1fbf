/*
 * Carries one numbered test command for a PF5 device, with parameter and result strings and a
 * Delay that depends only on the chosen number.
 */
using wDevicePortable;

namespace ZaldaRo.Driver.A3000.PF5
{
    public class PF5Test : ITestCommand
    {
        /// <summary>
        /// Number is compared against these codes; only two of them change Delay.
        /// </summary>
        public enum eTest
        {
            Reset = 0x0001,
            TestUart = 0x0003,
            TestSwitch= 0x0004,
            EnableWriteProtection= 0x000F,
            EraseEEPROM = 0x0012,
            SetRelays = 0x0015,
            SetValves = 0x0016,
            GetMeasurand = 0x001F,
            SetFlashDataFloat = 0x0020,
            SetFlashDataUInt = 0x0021,
            AddLookupTableEntry = 0x0022,
            DeleteLookupTable = 0x0023,
            GetAverageCountsOrDiffpressure = 0x0024,
            SetFixValue = 0x0028,
            SetPF5DiffPressureOffset = 0x0029,
            SetPF4DiffPressureOffset = 0x002A,
            ResetPF4PF5DiffPressureOffset = 0x002B,
            PT100OffsetAdjust = 0x002D,
            PT100DeleteOffsetAdjust = 0x002E,
            AcquireUserDiffPressure = 0x0033,
            AdjustUserDiffPressure = 0x0034,
            DelectAcquiredUserDiffPressue = 0x0035,
            DeleteUserDiffPressureAdjust = 0x0036,
            EraseDACEeprom = 0x003D,
            ReadDACEeprom = 0x003E,
            WriteDACGain = 0x003F,
            WriteDACOffset = 0x0040,
        }

        public int Number { get; set; }
        public string Parameter { get; set; }
        public string Result { get; set; }
        /// <summary>
        /// 400 by default, 1000 for DelectAcquiredUserDiffPressue (0x35) and 5000 for
        /// AdjustUserDiffPressure (0x34); every other number, listed or not, gets 400.
        /// </summary>
        public int Delay
        {
            get
            {
                int val = 400;
                if (Number == (int)eTest.DelectAcquiredUserDiffPressue)
                    val = 1000;
                if (Number == (int)eTest.AdjustUserDiffPressure)
                    val = 5000;
                return val;
            }
        }

    }
}
