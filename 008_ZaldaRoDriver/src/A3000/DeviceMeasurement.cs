/*
 * Parses the reply to the "RDD" read command into device-level fields and per-channel records.
 * SetData walks the semicolon-separated fields and uses each record's leading numeric ID to decide
 * how many fields it takes and where they go. Probe records fill ProbeData, while relay and
 * digital-input records fill RelaisData and DigitalInputData. Model, version, serial, description
 * and alarm bits come from Probe[0] after each digital probe record or from a device record,
 * whichever appears later. Every getter parses its string on each access and falls back to a
 * default when the text is not numeric.
 */
using System;
using System.Collections.Generic;

namespace ZaldaRo.Driver.A3000
{
    public class DeviceMeasurement : IReadObject
    {
        private string[] _Data;

        public List<ProbeData> Probe { get; private set; }
        public List<RelaisData> Relais { get; private set; }
        public List<DigitalInputData> DigitalInputs { get; private set; }

        /// <summary>
        /// Power and Heating share bit 4, and FDA and Cleaning share bit 8. The alarm string "5"
        /// sets both MeasureAlarm and IsHeating.
        /// </summary>
        [Flags]
        public enum AlarmBits : byte
        {
            OutOfLimits = 1,
            LowBattery = 2,
            Power = 4,
            Heating = 4,
            FDA = 8,
            Cleaning = 8,
            Recording = 16,
            SensorQuality = 32,
            HumiSimulator = 64,
            TempSimulator = 128
        }

        /// <summary>
        /// Returns the state of the interal alarm byte.
        /// </summary>
        public bool MeasureAlarm { get { return ((StringHelper.TryParseIntDef(_Data[4], 0) & (int)AlarmBits.OutOfLimits) > 0); } }
        /// <summary>
        /// Returns the state of the interal alarm byte.
        /// </summary>
        public bool BatteryAlarm { get { return ((StringHelper.TryParseIntDef(_Data[4], 0) & (int)AlarmBits.LowBattery) > 0); } }
        /// <summary>
        /// Returns the state of the interal alarm byte.
        /// </summary>
        public bool IsHeating { get { return ((StringHelper.TryParseIntDef(_Data[4], 0) & (int)AlarmBits.Power) > 0); } }
        /// <summary>
        /// Returns the state of the interal alarm byte.
        /// </summary>
        public bool IsCleaning { get { return ((StringHelper.TryParseIntDef(_Data[4], 0) & (int)AlarmBits.Cleaning) > 0); } }
        /// <summary>
        /// Returns the state of the interal alarm byte.
        /// </summary>
        public bool QualityAlarm { get { return ((StringHelper.TryParseIntDef(_Data[4], 0) & (int)AlarmBits.SensorQuality) > 0); } }

        /// <summary>
        /// Slot 0 holds the model number and falls back to 0 when it is not numeric; slots 1 to 3
        /// are trimmed text, and slot 4 holds the alarm bits.
        /// </summary>
        public int Typ { get { return StringHelper.TryParseIntDef(_Data[0], 0); } }
        public string Version { get { return _Data[1].Trim(); } }
        public string Serialnumber { get { return _Data[2].Trim(); } }
        public string Description { get { return _Data[3].Trim(); } }
        public int DeviceAlarm { get { return StringHelper.TryParseIntDef(_Data[4], 0); } }

        /// <summary>
        /// Empty strings let every device getter run before SetData, giving Typ 0 and empty text.
        /// </summary>
        public DeviceMeasurement()
        {
            _Data = new string[5];
            for (int i = 0; i < _Data.Length; i++) _Data[i] = "";
            Probe = new List<ProbeData>();
            Relais = new List<RelaisData>();
            DigitalInputs = new List<DigitalInputData>();       
        }

        public string ReadCommand
        {
            get { return "RDD"; }
        }

        /// <summary>
        /// The three lists only grow: existing entries are reused in order and get new arrays,
        /// while entries beyond the count in the current reply keep their earlier contents.
        /// </summary>
        public void SetData(string data)
        {
            int probeNr = 0;
            int relNr = 0;
            int digiNr = 0;
            string[] vals = data.Split(';');

            for (int ix = 0; ix < vals.Length; )
            {
                int isID = 0;
                // A field that is not an integer becomes -1; like 0, 10 or any other unlisted ID,
                // it only advances by one field.
                if (!int.TryParse(vals[ix], out isID)) isID = -1;

                // A digital probe takes the next 19 fields unchanged, so fewer than 19 remaining
                // fields make Array.Copy throw.
                if (isID == 1)
                {
                    probeNr++;
                    if (Probe.Count < probeNr) Probe.Add(new ProbeData());

                    string[] dat = new string[19];                    
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";                    
                    System.Array.Copy(vals, ix, dat, 0, dat.Length);
                    Probe[probeNr - 1].SetData(dat);

                    // Device fields are refreshed from Probe[0] rather than from the probe just
                    // parsed, so the first probe in the list supplies them.
                    _Data[0] = Probe[0].ProbeModel.ToString();
                    _Data[1] = Probe[0].ProbeVersion;
                    _Data[2] = Probe[0].ProbeSerial;
                    _Data[3] = Probe[0].ProbeDescription;
                    _Data[4] = Probe[0].AlarmByte.ToString();
                    ix += 19;
                }
                else if ((isID >= 20) && (isID <= 27)) // Verbrauch,Fluss,Druck,..
                {
                    // IDs 20 to 27 take six fields: ID, value, unit, alarm, trend and description.
                    // The value goes to the humidity slots and the description to slot 17, the
                    // alarm field doubles as AlarmByte in slot 18, and temperature and calculated
                    // value get "-.-".
                    probeNr++;
                    if (Probe.Count < probeNr) Probe.Add(new ProbeData());
                    string[] dat = new string[19];
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";
                    dat[0] = vals[ix + 0];
                    dat[1] = vals[ix + 1];
                    dat[2] = vals[ix + 2];
                    dat[3] = vals[ix + 3];
                    dat[4] = vals[ix + 4];
                    dat[5] = "-.-";
                    dat[6] = "?";
                    dat[7] = "?";
                    dat[8] = "?";
                    dat[10] = "-.-";
                    dat[17] = vals[ix + 5];
                    dat[18] = vals[ix + 3];
                    Probe[probeNr - 1].SetData(dat);
                    ix += 6;
                }
                else if ((isID == (int)ProbeData.ProbeType.ANALOG) || (isID == (int)ProbeData.ProbeType.PRESSURE) || (isID == (int)ProbeData.ProbeType.DIFF_PRESSURE) || (isID == (int)ProbeData.ProbeType.AMB_PRESSURE))
                {
                    // Analog and pressure records use the same six-field layout as the flow
                    // records above.
                    probeNr++;
                    if (Probe.Count < probeNr) Probe.Add(new ProbeData());
                    string[] dat = new string[19];
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";
                    dat[5] = "-.-";
                    dat[10] = "-.-";
                    dat[0] = vals[ix + 0];
                    dat[1] = vals[ix + 1];
                    dat[2] = vals[ix + 2];
                    dat[3] = vals[ix + 3];
                    dat[4] = vals[ix + 4];
                    dat[17] = vals[ix + 5];
                    dat[18] = vals[ix + 3];
                    Probe[probeNr - 1].SetData(dat);
                    ix += 6;
                }
                else if (isID == (int)ProbeData.ProbeType.PT100)
                {
                    // PT100 also takes six fields, but value, unit, alarm and trend go to the
                    // temperature slots 5 to 8, and humidity gets the placeholder.
                    probeNr++;
                    if (Probe.Count < probeNr) Probe.Add(new ProbeData());
                    string[] dat = new string[19];
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";
                    dat[1] = "-.-";
                    dat[10] = "-.-";
                    dat[0] = vals[ix + 0];
                    dat[5] = vals[ix + 1];
                    dat[6] = vals[ix + 2];
                    dat[7] = vals[ix + 3];
                    dat[8] = vals[ix + 4];
                    dat[17] = vals[ix + 5];
                    dat[18] = vals[ix + 3];
                    Probe[probeNr - 1].SetData(dat);
                    ix += 6;
                }
                else if (isID == (int)ProbeData.ProbeType.RELAIS) // Relais
                {
                    // A relay record is four fields: the ID, then the value, alarm and description
                    // copied into RelaisData.
                    relNr++;
                    if (Relais.Count < relNr) Relais.Add(new RelaisData());
                    string[] dat = new string[3];
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";
                    System.Array.Copy(vals, ix + 1, dat, 0, 3);
                    Relais[relNr - 1].SetData(dat);
                    ix += 4;
                }
                else if (isID == (int)ProbeData.ProbeType.DIGITAL_IN)
                {
                    // Digital inputs use the same four-field layout as relays.
                    digiNr++;
                    if (DigitalInputs.Count < digiNr) DigitalInputs.Add(new DigitalInputData());
                    string[] dat = new string[3];
                    for (int k = 0; k < dat.Length; k++) dat[k] = "?";
                    System.Array.Copy(vals, ix + 1, dat, 0, 3);
                    DigitalInputs[digiNr - 1].SetData(dat);
                    ix += 4;
                }
                else if (isID == (int)ProbeData.ProbeType.DEVICE) // Fühler & Geräteinfo
                {
                    // A device record takes six fields, and its last five overwrite the device
                    // slots, replacing anything copied from Probe[0] earlier in the reply.
                    _Data[0] = vals[ix + 1]; // Model
                    _Data[1] = vals[ix + 2]; // Version
                    _Data[2] = vals[ix + 3]; // Serial
                    _Data[3] = vals[ix + 4]; // Description
                    _Data[4] = vals[ix + 5]; // Alarm bits
                    ix += 6;
                }
                else
                    ix++;
            }
        }

        /// <summary>
        /// Holds one probe's 19 fields: 0 is the type; 1 to 4 the humidity value, unit, alarm and
        /// trend; 5 to 8 the same for temperature; 9 to 13 calculation type, value, unit, alarm and
        /// trend; 14 to 17 model, version, serial and description; 18 the alarm byte.
        /// </summary>
        public class ProbeData
        {
            private string[] _Data;

            /// <summary>
            /// IDs 1 to 10 run in order (DIGITAL 1, DEVICE 6, AMB_PRESSURE 9), and the flow group
            /// starts again at 20, matching the ranges DeviceMeasurement.SetData tests.
            /// </summary>
            public enum ProbeType { NO_PROBE = 0, DIGITAL, ANALOG, PRESSURE, PT100, RELAIS, DEVICE, DIFF_PRESSURE, DIGITAL_IN, AMB_PRESSURE, DIGITAL_DUALCALC, FLOW=20, VOL_FLOW, MASS_FLOW, CONS_VOL, CONST_MASS, PROC_PRES, PROC_TEMP, OP_TIME };

            /// <summary>
            /// Uses int.Parse, so unlike the other getters it throws on non-numeric text such as
            /// the "?" set by the constructor.
            /// </summary>
            public ProbeType Type { get { return (ProbeType)int.Parse(_Data[0]); } }
            public float Humi { get { return StringHelper.TryParseFloatNaN(_Data[1]); } }
            public string HumiUnit { get { return _Data[2].Trim(); } }
            /// <summary>
            /// With a unit containing "%" the value shows two decimals, otherwise three: 45.2 gives
            /// "45.20%rh" or "45.200g/m3" where the culture uses '.'. When nDef(humi) is true, the
            /// text is "-.--" followed by the unit.
            /// </summary>
            public string HumiString
            {
                get
                {
                    var humi = Humi;
                    var unit = HumiUnit;
                    return (!FloatExtensions.nDef(humi)) ? 
                        (unit.Contains("%") ? string.Format("{0:0.00}{1}", humi, unit) : string.Format("{0:0.000}{1}", humi, unit) )
                        : string.Format("-.--{0}", unit);
                }
            }

            /// <summary>
            /// Only bit 1 of the humidity alarm field counts, while TempAlarm and CalcAlarm accept
            /// any positive value.
            /// </summary>
            public bool HumiAlarm { get { return ((StringHelper.TryParseIntDef(_Data[3], 0) & 1) > 0); } }
            /// <summary>
            /// Accepts a field that is a substring of "-+=", so "-", "+" or "=" returns that
            /// character and anything else returns a space.
            /// </summary>
            public Char HumiTrend { get { return (_Data[4].Length > 0 && "-+=".Contains(_Data[4])) ? _Data[4][0] : ' '; } }

            public float Temp { get { return StringHelper.TryParseFloatNaN(_Data[5]); } }
            public string TempUnit { get { return _Data[6].Trim(); } }
            public string TempString
            {
                get
                {
                    var temp = Temp;
                    var unit = TempUnit;
                    return (!FloatExtensions.nDef(temp)) ? string.Format("{0:0.00}{1}", temp, unit)
                        : string.Format("-.--{0}", unit);
                }
            }
            public bool TempAlarm { get { return (StringHelper.TryParseIntDef(_Data[7], 0) > 0); } }
            public Char TempTrend { get { return (_Data[8].Length > 0 && "-+=".Contains(_Data[8])) ? _Data[8][0] : ' '; } }

            public string CalcType { get { return _Data[9].Trim(); } }
            public float Calc { get { return StringHelper.TryParseFloatNaN(_Data[10]); } }
            public string CalcUnit { get { return _Data[11].Trim(); } }
            public string CalcString
            {
                get
                {
                    var calc = Calc;
                    var unit = CalcUnit;
                    return (!FloatExtensions.nDef(calc)) ? string.Format("{0:0.00}{1}", calc, unit)
                        : string.Format("-.--{0}", unit);
                }
            }
            public bool CalcAlarm { get { return (StringHelper.TryParseIntDef(_Data[12], 0) > 0); } }
            public Char CalcTrend { get { return (_Data[13].Length > 0 && "-+=".Contains(_Data[13])) ? _Data[13][0] : ' '; } }

            /// <summary>
            /// Falls back to -1 rather than 0 when the model field is not numeric, as with the "?"
            /// left in non-digital records.
            /// </summary>
            public int ProbeModel { get { return StringHelper.TryParseIntDef(_Data[14], -1); } }
            public string ProbeVersion { get { return _Data[15].Trim(); } }
            public string ProbeSerial { get { return _Data[16].Trim(); } }
            public string ProbeDescription { get { return _Data[17].Trim(); } }

            public int AlarmByte { get { return StringHelper.TryParseIntDef(_Data[18], 0); } }

            /// <summary>
            /// Every slot starts as "?" and the three value slots as "-.--", so the numeric getters
            /// see non-numeric text until SetData runs.
            /// </summary>
            public ProbeData()
            {
                _Data = new string[19];
                for(int i=0; i < _Data.Length; i++) _Data[i] = "?";
                _Data[1] = "-.--";
                _Data[5] = "-.--";
                _Data[10] = "-.--";
            }

            /// <summary>
            /// Keeps the given array itself; DeviceMeasurement.SetData passes a fresh 19-element
            /// array each time.
            /// </summary>
            internal void SetData(string[] data) { _Data = data; }
        }

        /// <summary>
        /// Three fields: a value, an alarm that counts when positive, and a description.
        /// </summary>
        public class RelaisData
        {
            private string[] _Data;

            public int Value { get { return StringHelper.TryParseIntDef(_Data[0], 0); } }
            public bool Alarm { get { return (StringHelper.TryParseIntDef(_Data[1], 0) > 0); } }
            public string Description { get { return _Data[2].Trim(); } }

            public RelaisData() 
            {
                // The slots stay null until SetData supplies values.
                _Data = new string[3];
            }

            internal void SetData(string[] data) { _Data = data; }
        }

        /// <summary>
        /// Same three-field layout as RelaisData, filled from digital-input records.
        /// </summary>
        public class DigitalInputData
        {
            private string[] _Data;

            public int Value { get { return StringHelper.TryParseIntDef(_Data[0], 0); } }
            public bool Alarm { get { return (StringHelper.TryParseIntDef(_Data[1], 0) > 0); } }
            public string Description { get { return _Data[2].Trim(); } }

            public DigitalInputData()
            {
                _Data = new string[3];
            }

            internal void SetData(string[] data) { _Data = data; }
        }
    }
}
