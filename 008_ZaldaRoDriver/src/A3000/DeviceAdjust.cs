/*
 * Assembles one adjustment request for the "HCA" command. Commands names that command, and Data
 * packs the probe number, the numeric parameter code, the action code and the reference value into
 * a single string of fields, each ending in a semicolon.
 */
using ZaldaRo.PortDriver.AsciiProtocoll;
using System;

namespace ZaldaRo.Driver.A3000
{
    /// <summary>
    /// Property Interface for the A0 Memory Block in A3000
    /// </summary>
    public class DeviceAdjust : IWriteObject
    {
        public int ProbeNumber { get; set; }
        public eAdjParameter Parameter { get; set; }
        public eAdjAction Action { get; set; }
        public float RefValue { get; set; }
        /// <summary>
        /// Digits after the decimal point when RefValue is formatted; the default of 2 gives the
        /// pattern "00.00".
        /// </summary>
        public int RefValueResolution { get; set; }

        public enum eAdjAction
        {
            Aquire = 0,
            Adjust = 1,
            SetFactoryDefaults = 2,
            ClearAquired = 3
        }

        public enum eAdjParameter
        {
            HumiRHS = 0,
            Humi = 1,
            Temp = 2,
            GewichtungFeuchteCounts = 3,
            GewichtungFeuchte = 4,
            GewichtungTemp = 5,
            GewichtungChipTemp = 6,
        }

        public DeviceAdjust()
        {
            ProbeNumber = 0;
            Parameter = eAdjParameter.Humi;
            Action = eAdjAction.Aquire;
            RefValue = 0;
            RefValueResolution = 2;
        }

        public string[] Commands
        {
            get { return new string[] { "HCA" }; }
        }

        public string[] Data
        {
            get
            {
                // The fields always come in the same order. With the constructor defaults and a
                // RefValue of 35.5, the result is "0;1;0;35.50;".
                string str = string.Format("{0};", ProbeNumber);
                str = string.Format("{0}{1};", str, (int)Parameter);
                str = string.Format("{0}{1};", str, (int)Action);
                // The count weighting takes a whole number: RefValue is truncated toward zero and
                // padded to four digits, so 123.7 becomes "0123".
                if (Parameter == eAdjParameter.GewichtungFeuchteCounts)
                    str = string.Format("{0}{1:0000};", str, (int)RefValue);
                else
                {
                    // The pattern keeps at least two integer digits, so 5.5 at resolution 2 gives
                    // "05.50". The decimal point is written with the current culture's separator.
                    string valFormat = string.Format("00.{0}", "".PadLeft(RefValueResolution, '0'));
                    str = string.Format("{0}{1};", str, RefValue.ToString(valFormat));
                }

                return new string[] { str };
            }

        }


    }
}
