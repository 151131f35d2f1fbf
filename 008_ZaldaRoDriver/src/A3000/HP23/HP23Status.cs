/*
 * Reads the reply to RDSX as a semicolon-separated list of fields and exposes each field by its
 * position. SetData replaces the stored fields with the split reply. Each property then parses its
 * own field on every read, with the numeric ones passing 0 as the default to
 * StringHelper.TryParseIntDef.
 */
using System;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("DeviceStatusInfo")]
    public class HP23Status : IReadObject
    {
        public enum eBattStatus
        {
            BATTERY_MISSING = 0,
            BATTERY_EMPTY = 1,
            BATTERY_LOW = 2,
            BATTERY_OK = 3
        }

        /// <summary>
        /// Status fields by position; the constructor fills 21 empty strings so the properties can
        /// be read before any reply arrives.
        /// </summary>
        private string[] _Data;
        public HP23Status()
        {
            _Data = new string[21];
            for (int i = 0; i < _Data.Length; i++)
            {
                _Data[i] = "";
            }
        }

        /// <summary>
        /// Field 0 counts seconds after startDate below, e.g. 86400 gives one day later; zero,
        /// negative or unparsed values return the default DateTime.
        /// </summary>
        public DateTime DeviceTime
        {
            get
            {
                int sec = StringHelper.TryParseIntDef(_Data[0], 0);
                if (sec > 0)
                {
                    DateTime startDate = new DateTime(2000, 1, 1);
                    return startDate.AddSeconds(sec);
                }
                return new DateTime();
            }
        }

        public int BatteryVoltage
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[1], 0);
            }
        }

        public int SupplyVoltage
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[2], 0);
            }
        }

        public eBattStatus BatteryStatus
        {
            get
            {
                eBattStatus status = eBattStatus.BATTERY_OK;
                // Enum.TryParse accepts names or numbers, so "3" and "BATTERY_OK" both give
                // BATTERY_OK. On failure it writes default(eBattStatus) into status, so an
                // unparseable field returns BATTERY_MISSING, not the OK value set above.
                Enum.TryParse<eBattStatus>(_Data[3], out status);
                return status;
            }
        }

        public bool SupplyStatus
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[4], 0) != 0;
            }
        }

        public bool ChargeStatus
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[5], 0) != 0;
            }
        }

        public bool Logging
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[6], 0) != 0;
            }
        }

        public int LoggFileSize
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[7], 0);
            }
        }

        public int BatchSize1
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[8], 0);
            }
        }

        public int BatchSize2
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[9], 0);
            }
        }

        public int BatchSize3
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[10], 0);
            }
        }

        public int BatchSize4
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[11], 0);
            }
        }

        public int BatchSize5
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[12], 0);
            }
        }

        public int BatchSize6
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[13], 0);
            }
        }

        public int BatchSize7
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[14], 0);
            }
        }

        public int BatchSize8
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[15], 0);
            }
        }

        /// <summary>
        /// The parsed int is cast to byte without a range check, so 300 becomes 44.
        /// </summary>
        public byte PowerupTime
        {
            get
            {
                return (byte)StringHelper.TryParseIntDef(_Data[16], 0);
            }
        }

        public bool Display
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[17], 0) != 0;
            }
        }

        /// <summary>
        /// Text fields come back with surrounding spaces trimmed.
        /// </summary>
        public string Language
        {
            get
            {
                return _Data[18].Trim();
            }
        }

        public bool WriteProtect
        {
            get
            {
                return StringHelper.TryParseIntDef(_Data[19], 0) != 0;
            }
        }

        public string Password
        {
            get
            {
                return _Data[20].Trim();
            }
        }



        public string ReadCommand
        {
            get
            {
                return "RDSX";
            }
        }


        public void SetData(string data)
        {
            // RemoveEmptyEntries drops empty fields, so "1;;2" yields two entries and every later
            // field shifts left by one. Afterwards the field count is whatever the reply held, not
            // 21.
            _Data = data.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            // A leading X on the first field is cut off so that DeviceTime can parse field 0 as a
            // number.
            if (_Data[0][0] == 'X')
                _Data[0] = _Data[0].Remove(0, 1);
        }
    }
}
