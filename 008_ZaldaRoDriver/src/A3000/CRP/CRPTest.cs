/*
 * Describes one numbered test command: Number selects an eTest code, Parameter and Result carry
 * its text, and Delay reports a wait value chosen from Number.
 */
namespace ZaldaRo.Driver.A3000.CRP
{
    using ZaldaRo.Driver.Attributes;

    public class CRPTest : ITestCommand
    {
        /// <summary>
        /// The codes are not contiguous, and Number stores them as a plain int, so values with no
        /// name here can also be assigned.
        /// </summary>
        public enum eTest
        {
            Reset = 1,
            GetOpticalSwitchState = 2,
            GetUart3State = 3,
            TestOpticalSwitch = 4,
            StartStopMaintenance = 5,
            StartStopCalibration = 6,
            BootPGM = 10,
            EnableWriteProtection = 15,
            StoreFactorySettings = 16,
            RestoreFactorySettings = 17,
            EraseEeprom = 18,
            SetRelays = 21,
            SetValves = 22,
            GetValves = 23,
            SetLEDs = 24,
            GetMeasurand = 31,
            SetFlashDataFloat = 32,
            SetFlashDataUInt = 33,
            SetFixValue = 34,
            SetDACOutput1 = 41,
            SetDACOutput2 = 42,
            SetDACOutput3 = 43,
            SetDACOutput4 = 44,
            GainAdjust = 45,
            OffsetAdjust = 46,
            ResetAdjust = 47,
            BlockSwitch = 50,
            TestSwitchThreshold = 51,
            SetSwitchThreshold = 52,
            TestSwitches = 53,
        }
        
		public int Number { get; set; }
		public string Parameter { get; set; }
		public string Result { get; set; }

		public int Delay
        {
			get 
			{ 
                // Default for every code not listed below. Each if replaces it, and since the
                // codes differ, at most one matches: Number 45 (GainAdjust) returns 30000, and
                // Number 1 (Reset) returns 400.
                int delay = 400;
                if (Number == (int)eTest.EraseEeprom)
                    delay = 4000;
                if (Number == (int)eTest.GainAdjust)
                    delay = 30000;
                if (Number == (int)eTest.OffsetAdjust)
                    delay = 30000;
                if (Number == (int)eTest.TestOpticalSwitch)
                    delay = 10000;
                if (Number == (int)eTest.TestSwitches)
                    delay = 5000;
                return delay;
            }
		}
    }
}
