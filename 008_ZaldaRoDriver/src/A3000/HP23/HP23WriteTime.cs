/*
 * Sets the device clock with one TID command whose data is Time as a ten-digit count of seconds
 * from the code's 2000 start date, followed by ";".
 */
using System;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("DeviceTimeInfo")]
    public class HP23WriteTime : IWriteObject
    {
        public DateTime Time { get; set; }





        #region Implementation of IWriteObject

        public string[] Commands
        {
            get
            {
                return new[] { "TID" };
            }
        }

        /// <summary>
        /// Seconds since 1.1.2000 with ; character at the end
        /// </summary>
        public string[] Data
        {
            get
            {
                // TotalSeconds is a double, so the custom format rounds off fractions; one day
                // after the start date gives "0000086400;".
                return new[] {
                    string.Format ("{0:0000000000};", (Time - new DateTime (2000, 1, 1)).TotalSeconds)
                };
            }
        }

        #endregion
    }
}
