/*
 * Decodes CP11 download blocks into humidity, temperature and CO2 series. It keeps the download
 * and time handling of Cx11LoggingBase and offers no start, stop or delete. Temperature is stored
 * as read, with no unit conversion.
 */
using AzDevice;
using AzDevice.CP11;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.IO;
using System.Linq;

namespace AltaTix.Device
{
    public class CP11Logging : Cx11LoggingBase
    {
        public override bool CanDelete => false;
        public override bool CanStart => false;
        public override bool CanStop => false;
        /// <summary>
        /// ParseEntry skips the first byte and then reads up to 20 records of 10 bytes, which is
        /// bytes 1 to 200.
        /// </summary>
        protected override int ReadBlockSize => 202; // 182 + 20

        protected override void ParseEntry(MemoryStream part, int count)
        {
            byte[] buffer = new byte[10];
            part.Position = 1;
            // A block of any other length adds no values.
            if (part.Length == ReadBlockSize)
            {
                // Caps at the number of records remaining, so a final block with 3 records decodes
                // only 3.
                for (int segPos = 0; segPos < Math.Min(20,count); segPos++)
                {
                    part.Read(buffer, 0, 10);
                    var entry = new CP11LoggEntry(buffer);
                    _HumiData.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = entry.Humi });
                    _TempData.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = entry.Temp });
                    _Co2Data.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = entry.CO2 });
                }
            }
        }
    }
}
