/*
 * Mirrors the settings of an HP32 device as flat, categorized public properties and moves them to
 * and from the device in numbered parts. Four helper objects (device properties, log settings,
 * alarms and capture names) hold the device-side form, and reflection copies same-named properties
 * between them and this class. Reading is one part per helper: SetReadPart picks the command to
 * send, and DeSerialize sends the reply to the helper with the same index. Writing starts at part
 * 0, which refills every helper from the flat properties and flattens all of their command/data
 * pairs into one list that later parts index into. _PartIndex is shared by both directions, so
 * SetReadPart or SetWritePart must come before the matching DeSerialize or Serialize.
 */
using IxlaVia.HP32;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.Json.Serialization;

namespace AltaTix.Device
{
    public class HP32MultiProperties :PropertyBase
    {
        /// <summary>
        /// Like every flat property here, a slot is only filled or sent when a helper has a
        /// writable property with exactly the same name; reflection skips any other.
        /// </summary>
        [Category("Logfiles")]
        public string LogName1 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName2 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName3 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName4 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName5 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName6 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName7 { get; set; } = "";
        [Category("Logfiles")]
        public string LogName8 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName1 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName2 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName3 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName4 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName5 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName6 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName7 { get; set; } = "";
        [Category("Batchfiles")]
        public string CaptureName8 { get; set; } = "";
        /// <summary>
        /// Only the Hours, Minutes and Seconds components go to the device, so days are lost on
        /// write: 1.02:03:04 is sent as 2 h 3 min 4 s and reads back as 02:03:04.
        /// </summary>
        [Category("LogSettings")]
        public TimeSpan Intervall { get; set; }
        [Category("LogSettings")]
        public bool AutoStartEnable { get; set; }
        [Category("LogSettings")]
        public DateTime StartTime { get; set; }
        [Category("LogSettings")]
        public DateTime StopTime { get; set; }
        [Category("Device")]
        public DeviceProperties.eLanguageSelect LanguageSelect { get; set; }
        [Category("Device")]
        public short Backlight { get; set; }
        [Category("Device")]
        public bool BuzzerEnable { get; set; }
        [Category("Device")]
        public DeviceProperties.eDateFormat TimeDateFormat { get; set; }
        [Category("Device")]
        public DeviceProperties.eTimeFormat TimeTimeFormat { get; set; }
        [Category("Unit")]
        public DeviceProperties.eUnitDistance UnitDistance { get; set; }
        [Category("Unit")]
        public DeviceProperties.eUnitTemp UnitTemp { get; set; }
        [Category("Unit")]
        public DeviceProperties.eUnitPressure UnitPressure { get; set; }
        [Category("Unit")]
        public DeviceProperties.eUnitWeight UnitWeight { get; set; }
        [Category("Calculation")]
        public DeviceProperties.eCalcSelect CalcSelect1 { get; set; }
        [Category("Calculation")]
        public DeviceProperties.eCalcSelect CalcSelect2 { get; set; }
        [Category("Calculation")]
        public float Pressure { get; set; }
        /// <summary>
        /// Each alarm channel has a Low, Hi and Hy value, each with its own enable flag, and these
        /// are copied by name to and from the alarms helper.
        /// </summary>
        [Category("Alarm")]
        public bool AlarmHumiLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHumiLow { get; set; }
        [Category("Alarm")]
        public bool AlarmHumiHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHumiHi { get; set; }
        [Category("Alarm")]
        public bool AlarmHumiHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHumiHy { get; set; }
        [Category("Alarm")]
        public bool AlarmTempLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTempLow { get; set; }
        [Category("Alarm")]
        public bool AlarmTempHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTempHi { get; set; }
        [Category("Alarm")]
        public bool AlarmTempHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTempHy { get; set; }
        [Category("Alarm")]
        public bool AlarmDpLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDewpointLow { get; set; }
        [Category("Alarm")]
        public bool AlarmDpHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDewpointHi { get; set; }
        [Category("Alarm")]
        public bool AlarmDpHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDewpointHy { get; set; }
        [Category("Alarm")]
        public bool AlarmFpLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmFpLow { get; set; }
        [Category("Alarm")]
        public bool AlarmFpHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmFpHi { get; set; }
        [Category("Alarm")]
        public bool AlarmFpHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmFpHy { get; set; }
        [Category("Alarm")]
        public bool AlarmTwLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTwLow { get; set; }
        [Category("Alarm")]
        public bool AlarmTwHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTwHi { get; set; }
        [Category("Alarm")]
        public bool AlarmTwHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmTwHy { get; set; }
        [Category("Alarm")]
        public bool AlarmHLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHLow { get; set; }
        [Category("Alarm")]
        public bool AlarmHHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHHi { get; set; }
        [Category("Alarm")]
        public bool AlarmHHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmHHy { get; set; }
        [Category("Alarm")]
        public bool AlarmDvLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDvLow { get; set; }
        [Category("Alarm")]
        public bool AlarmDvHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDvHi { get; set; }
        [Category("Alarm")]
        public bool AlarmDvHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmDvHy { get; set; }
        [Category("Alarm")]
        public bool AlarmQLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmQLow { get; set; }
        [Category("Alarm")]
        public bool AlarmQHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmQHi { get; set; }
        [Category("Alarm")]
        public bool AlarmQHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmQHy { get; set; }
        [Category("Alarm")]
        public bool AlarmRLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmRLow { get; set; }
        [Category("Alarm")]
        public bool AlarmRHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmRHi { get; set; }
        [Category("Alarm")]
        public bool AlarmRHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmRHy { get; set; }
        [Category("Alarm")]
        public bool AlarmELowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmELow { get; set; }
        [Category("Alarm")]
        public bool AlarmEHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmEHi { get; set; }
        [Category("Alarm")]
        public bool AlarmEHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmEHy { get; set; }
        [Category("Alarm")]
        public bool AlarmEwLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmEwLow { get; set; }
        [Category("Alarm")]
        public bool AlarmEwHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmEwHi { get; set; }
        [Category("Alarm")]
        public bool AlarmEwHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmEwHy { get; set; }
        [Category("Alarm")]
        public bool AlarmSVDLowEnable { get; set; }
        [Category("Alarm")]
        public short AlarmSVDLow { get; set; }
        [Category("Alarm")]
        public bool AlarmSVDHiEnable { get; set; }
        [Category("Alarm")]
        public short AlarmSVDHi { get; set; }
        [Category("Alarm")]
        public bool AlarmSVDHyEnable { get; set; }
        [Category("Alarm")]
        public short AlarmSVDHy { get; set; }

        /// <summary>
        /// The helper objects are kept out of JSON output, so only the flat properties are
        /// persisted.
        /// </summary>
        [JsonIgnore]
        protected DeviceProperties _Properties = new DeviceProperties();
        [JsonIgnore]
        protected DeviceAlarms _Alarms = new DeviceAlarms();
        [JsonIgnore]
        protected DeviceLogSettings _LoggSettings = new DeviceLogSettings();
        [JsonIgnore]
        protected DeviceLogCaptureNames _FilesNames = new DeviceLogCaptureNames();

        #region implement abstract base class

        /// <summary>
        /// Four read parts, matching the indexes 0 to 3 handled in SetReadPart and DeSerialize.
        /// </summary>
        [Browsable(false)]
        public override int ReadPartsCount
        {
            get
            {
                return 4;
            }
        }

        /// <summary>
        /// Reports 1 until SetWritePart(0) builds the command list, and then the number of
        /// command/data pairs.
        /// </summary>
        [Browsable(false)]
        public override int WritePartsCount
        {
            get
            {
                return _WritePartCount;
            }
        }

        [Browsable(false)]
        public override byte[] ReadCommand
        {
            get
            {
                return _ReadCommand;
            }
        }

        [Browsable(false)]
        public override byte[] WriteCommand
        {
            get
            {
                return _WriteCommand;
            }
        }

        #endregion

        public HP32MultiProperties()
        {            
            // Announcing one part makes the caller request part 0, and that call builds the real
            // list and count.
            _WritePartCount = 1;
        }

        /// <summary>
        /// Sets the write order: device properties, log settings, alarms, file names. Reads use a
        /// different order, with log settings first.
        /// </summary>
        private void InitWriteCommands()
        {
            _WriteCommands.Clear();
            InitWriteCommands(_Properties);
            InitWriteCommands(_LoggSettings);
            InitWriteCommands(_Alarms);
            InitWriteCommands(_FilesNames);
            // Example: if the helpers yield 2, 1, 3 and 1 commands, the count becomes 7 and valid
            // write parts are 0 to 6.
            _WritePartCount = _WriteCommands.Count;
        }

        /// <summary>
        /// Pairs commands[i] with data[i], so GetData must return at least as many entries as
        /// WriteCommand, or the indexing throws.
        /// </summary>
        private void InitWriteCommands(IxlaVia.IWriteProperty writeObj)
        {
            string[] commands = writeObj.WriteCommand;
            string[] data = writeObj.GetData();
            for (int i = 0; i < commands.Length;i++)
            {
                _WriteCommands.Add(new WriteData() { Command = commands[i], Data=data[i] });
            }
        }

        private List<WriteData> _WriteCommands = new List<WriteData>();
        /// <summary>
        /// Last selected part index, set by both SetReadPart and SetWritePart and read by Serialize
        /// and DeSerialize.
        /// </summary>
        private int _PartIndex = 0;
        private int _WritePartCount;
        private class WriteData
        {
            public string Command { get; set; } = "";
            public string Data { get; set; } = "";
        }

        /// <summary>
        /// Part 0 takes a fresh snapshot of every flat property. Later indexes reuse that list, and
        /// an index at or beyond its count throws ArgumentOutOfRangeException.
        /// </summary>
        public override void SetWritePart(int index)
        {
            _PartIndex = index;
            if (index == 0)
            {
                // These calls push the flat values into each helper before InitWriteCommands asks
                // the helpers for their commands and data.
                SerializeProperties();
                SerializeLoggSettings();
                SerializeAlarms();
                SerializeFilenames();               
                InitWriteCommands();
            }
            // Only the command text is prepared here. Serialize later writes the data that belongs
            // to the same part.
            _WriteCommand = Encoding.UTF8.GetBytes(_WriteCommands[index].Command);
        }

        /// <summary>
        /// Writes the UTF-8 data text of the part chosen by the last SetWritePart call.
        /// </summary>
        public override void Serialize(MemoryStream ms)
        {
            string data = _WriteCommands[_PartIndex].Data;
            byte[] bdata = Encoding.UTF8.GetBytes(data);
            ms.Write(bdata, 0, bdata.Length);
        }
        private byte[] _ReadCommand = Array.Empty<byte>();
        private byte[] _WriteCommand = Array.Empty<byte>();

        /// <summary>
        /// An index outside 0 to 3 leaves the previous read command in place and makes DeSerialize
        /// ignore the reply.
        /// </summary>
        public override void SetReadPart(int index)
        {
            _PartIndex = index;      
            if (index == 0)
            {
                _ReadCommand = Encoding.UTF8.GetBytes(_LoggSettings.ReadCommand);
            }
            else if (index == 1)
            {
                _ReadCommand = Encoding.UTF8.GetBytes(_Properties.ReadCommand);
            }
            else if (index == 2)
            {
                _ReadCommand = Encoding.UTF8.GetBytes(_Alarms.ReadCommand);
            }
            else if (index == 3)
            {
                _ReadCommand = Encoding.UTF8.GetBytes(_FilesNames.ReadCommand);
            }            
        }

        public override void DeSerialize(MemoryStream data)
        {
            // Takes every byte from the current position to the end of the stream as text.
            string rx = data.ReadString((int)(data.Length - data.Position));
            // Removes carriage returns and closing braces anywhere in the reply before parsing, so
            // "x}\r" becomes "x".
            if (rx.Contains('\r'))
            {
                rx = rx.Replace("\r", "");
            }

            if (rx.Contains('}'))
            {
                rx = rx.Replace("}", "");
            }
            
            // Dispatch follows SetReadPart: 0 is log settings, 1 device properties, 2 alarms, 3
            // file names.
            if (_PartIndex == 0)
            {
                DeSerializeLoggSettings(ref rx);
                return;
            }
            if (_PartIndex == 1)
            {
                DeSerializeProperties(ref rx);
                return;
            }
            if (_PartIndex == 2)
            {
                DeSerializeAlarms(ref rx);
                return;
            }
            if (_PartIndex == 3)
            {
                DeSerializeFilenames(ref rx);
                return;
            }
        }
        /// <summary>
        /// The helper parses the reply text, and the parsed values are then copied by name onto the
        /// flat properties.
        /// </summary>
        protected void DeSerializeProperties(ref string rx)
        {
            _Properties.SetData(ref rx);
            ApplyProperties(_Properties);
        }
        protected void DeSerializeAlarms(ref string rx)
        {
            _Alarms.SetData(ref rx);
            ApplyProperties(_Alarms);
        }

        protected void DeSerializeFilenames(ref string rx)
        {
            _FilesNames.SetData(ref rx);
            ApplyProperties(_FilesNames);
        }

        /// <summary>
        /// Copied by hand because the helper's names differ from the flat ones and its interval is
        /// split into three numbers. Example: 1 h, 30 min and 15 s gives 3600 + 1800 + 15 = 5415 s,
        /// which is 01:30:15.
        /// </summary>
        protected void DeSerializeLoggSettings(ref string rx)
        {
            _LoggSettings.SetData(ref rx);
            AutoStartEnable = _LoggSettings.LogStartEnableEnable;
            StartTime = _LoggSettings.LogStart;
            StopTime = _LoggSettings.LogStop;
            Intervall = TimeSpan.FromSeconds(
                _LoggSettings.LogIntervalHour * 3600
                + _LoggSettings.LogIntervalMinute * 60
                + _LoggSettings.LogIntervalSecond);
        }
        /// <summary>
        /// Copies flat values into the helper and returns its data strings. The helper also keeps
        /// the values for the following InitWriteCommands.
        /// </summary>
        protected virtual string[] SerializeProperties()
        {
            SetProperties(_Properties);
            return _Properties.GetData();
        }
        protected virtual string[] SerializeAlarms()
        {
            SetProperties(_Alarms);
            return _Alarms.GetData();
        }

        protected virtual string[] SerializeFilenames()
        {
            SetProperties(_FilesNames);
            return _FilesNames.GetData();
        }

        /// <summary>
        /// A negative Intervall gives negative components, and a span of one day or more keeps only
        /// its hour part after the cast.
        /// </summary>
        protected virtual string[] SerializeLoggSettings()
        {
            _LoggSettings.LogStartEnableEnable = AutoStartEnable;
            _LoggSettings.LogStart = StartTime;
            _LoggSettings.LogStop = StopTime;
            _LoggSettings.LogIntervalHour = (short)Intervall.Hours;
            _LoggSettings.LogIntervalMinute = (short)Intervall.Minutes;
            _LoggSettings.LogIntervalSecond = (short)Intervall.Seconds;
            return _LoggSettings.GetData();
        }
        /// <summary>
        /// Copies helper to this object for every public helper property that is writable and has a
        /// same-named public property here. Other properties keep their current values.
        /// </summary>
        private void ApplyProperties(object dataObj)
        {         
            PropertyInfo[] properties = dataObj.GetType().GetProperties();
            foreach (PropertyInfo piFrom in properties)
            {
                PropertyInfo? piTo = GetType().GetProperty(piFrom.Name);
                if (piTo != null)
                {
                    if (piFrom.CanWrite == true)
                    {
                        var value = piFrom.GetValue(dataObj, null);
                        piTo.SetValue(this, value, null);
                    }
                }
            }
        }
        /// <summary>
        /// Does the reverse of ApplyProperties: each writable helper property with a same-named
        /// property here gets this object's current value.
        /// </summary>
        private void SetProperties(object dataObj)
        {
            PropertyInfo[] properties = dataObj.GetType().GetProperties();
            foreach (PropertyInfo piFrom in properties)
            {
                PropertyInfo? piTo = GetType().GetProperty(piFrom.Name);
                if (piTo != null)
                {
                    if (piFrom.CanWrite == true)
                    {
                        var value = piTo.GetValue(this, null);
                        piFrom.SetValue(dataObj, value, null);
                    }
                }
            }
        }
    }
}
