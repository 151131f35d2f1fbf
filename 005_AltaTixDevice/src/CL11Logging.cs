/*
 * Logging for the CL11, adding start and stop to the download in Cx11LoggingBase. It decodes each
 * downloaded block into humidity, temperature and CO2 series. Start reads the log settings, sets
 * the start mode to EmitterButton and writes them back. Stop sends CL11StopLogging. IsLogging
 * changes only when the device answers "OK".
 */
using AzDevice;
using AzDevice.CL11;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using static AzDevice.CL11.CL11LoggSettings;

namespace AltaTix.Device
{
    public class CL11Logging : Cx11LoggingBase
    {
        public override bool CanDelete => false;
        public override bool CanStart => true;
        public override bool CanStop => true;
        /// <summary>
        /// ParseEntry decodes only blocks of exactly this length: it skips the first byte and reads
        /// up to 20 records of 12 bytes, which is bytes 1 to 240.
        /// </summary>
        protected override int ReadBlockSize => 242; //  222 + 20

        public override async Task StartAsync()
        {
            // Reading before writing keeps the device's other settings and changes only StartMode.
            Status = await Driver.ReadAsync(LogSettings);
            if (Status == "OK")
            {
                LogSettings.StartMode = eStartMode.EmitterButton;
                Status = await Driver.WriteAsync(LogSettings);
                if (Status == "OK")
                {
                    IsLogging = true;
                }
            }
        }

        public override async Task StopAsync()
        {
            CL11StopLogging stopLogging = new CL11StopLogging();
            Status = await Driver.WriteAsync(stopLogging);
            if (Status == "OK")
            {
                IsLogging = false;
            }
        }

        protected override void ParseEntry(MemoryStream part, int count)
        {
            byte[] buffer = new byte[12];
            part.Position = 1;
            // A block of any other length is skipped and adds no values.
            if (part.Length == ReadBlockSize)
            {
                // count is the number of records still expected; with 7 left, Math.Min(20, 7)
                // decodes only 7 entries from the final block.
                for (int segPos = 0; segPos < Math.Min(20,count); segPos++)
                {
                    part.Read(buffer, 0, 12);
                    var entry = new LoggEntry(buffer);
                    _HumiData.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = entry.Humi });
                    // The stored temperature is converted from Fahrenheit: 68 becomes (68 − 32) /
                    // 1.8 = 20 °C.
                    _TempData.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = FahrenheitToCelsius(entry.Temp) });
                    _Co2Data.Values.Add(new DateValue() { Date = entry.TimeStamp, Value = entry.CO2 });
                }
            }
        }

        private static float FahrenheitToCelsius(float fahrenheit)
        {
            return ((fahrenheit - 32) / 1.8f);
        }
    }
}
