/*
 * Describes one numbered HygroClip test command with its parameter and reply, and picks how long
 * to wait after sending it.
 */
namespace ZaldaRo.Driver.A3000.HygroClip
{
   public class HygroClipTest : ITestCommand
   {
      public int Number { get; set; }
      public string Parameter { get; set; }
      public string Result { get; set; }

      /// <summary>
      /// Returns 400 by default. SetPin (16) and Reset (1) give 0, and MeasureQuality (20) gives
      /// 4000.
      /// </summary>
      public int Delay
      {
         get
         {
            int d = 400;
            if (Number == 16)       // SetPin
            {
               d = 0;
            }
            if (Number == 1)       // Reset
            {
               d = 0;               // no result, should not wait
            }
            if (Number == 20)       //Quality
            {
               d = 4000;
            }
            return d;
         }
      }

      /// <summary>
      /// Number is a plain int, so it is not limited to these values; 2 and 15 have no name here.
      /// </summary>
      public enum eTest
      {
         SetTestMode=0,
         Reset=1,
         ReadADC=3,
         ASICTestregister=4,
         InitProperties=5,
         OutputMainClock=6,
         UpdateKontrast=7,
         SetDAC=8,
         ReadHumiCounts=9,
         ReadAllRawValues=10,
         ReadTempCounts=11,
         EnableWriteProtection=12,
         EraseEepromInternal=13,
         ReadKeys=14,
         SetPin=16,
         SetEndstufe=17,
         SleepMode=18,
         SetRingClock=19,
         MeasureQuality=20,
         GetVersion=21,
         SetGuardingLCAsic=22,
         SetHeating=23
      }
   }
}
