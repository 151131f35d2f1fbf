/*
 * Decodes the device's binary measurement replies into one reusable snapshot of nine probe
 * channels, unit settings and relay states. The constructor creates the nine probe objects once,
 * and SetData overwrites them in place on each call from up to three replies. The main reply fills
 * the header fields and slots 0–3. The optional option reply fills slots 3–6, the digital input in
 * slot 7 and the relays, and the optional formula reply fills slot 8. The option reply is decoded
 * after the main one, so it replaces whatever the main reply put in slot 3.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using ZaldaRo.PortDriver.AsciiProtocoll;
using ZaldaRo.PortDriver.BinaryProtocoll;

namespace ZaldaRo.Driver.HygroLog
{
    public class HygroLogMeasurement
    {
        public enum ProbeStatus : byte
        {
            VALID,
            NOT_ENABLED,
            NOT_PRESENT
        }
        /// <summary>
        /// Values 0–3 match bits 4–5 of a status byte once they are shifted down, so SetData casts
        /// the shifted bits straight to this enum.
        /// </summary>
        public enum Trend : byte
        {
            NO_TREND,
            TREND_DOWN,
            TREND_UP,
            TREND_STABLE,
        }

        /// <summary>
        /// Cast from byte 171 of the main reply after clearing bit 7. PT100 forces every
        /// option-reply record to be decoded as PT100, and Relais turns on the two relay entries.
        /// </summary>
        public enum OptionType : byte
        {
            None,
            DIO,
            PT100,
            Relais
        }

        /// <summary>
        /// Cast straight from byte 29 of each 30-byte probe record, so member order is the numeric
        /// code. SetData decodes values only for HYGROCLIP, HYGROCLIP2, ANALOG, PRESSURE and PT100.
        /// </summary>
        public enum ProbeType : byte
        {
            HYGROCLIP,
            ANALOG,
            PRESSURE,
            THIRDPARTY,
            THIRDPARTY2,
            DISABLED,
            NO_PROBE_CONNECTED,
            SENSIRION,
            PT100,
            DIGITAL_INPUT,
            ANALOG_HUMI_TEMP,
            FORMULA_RESULT,
            HYGROCLIP2
        }

        /// <summary>
        /// One channel slot; which of Value1/Value2 carry meaning depends on Type. For types
        /// SetData does not decode, only Type and Description change and the values keep what an
        /// earlier call wrote.
        /// </summary>
        public class HygroLogProbeMeasurement
        {
            public ProbeType Type { get; set; }

            public string Description { get; set; }

            public float Value1 { get; set; }

            public float Value2 { get; set; }

            public string Value1Unit { get; set; }

            public string Value2Unit { get; set; }

            public HygroLogValueMeasurementStatus Value1Status { get; set; }

            public HygroLogValueMeasurementStatus Value2Status { get; set; }

            public bool HumiSimulator { get; set; }

            public bool TempSimulator { get; set; }

            public bool SensorQualityAlarm { get; set; }

            /// <summary>
            /// The status objects are created here and later mutated field by field in SetData
            /// rather than replaced.
            /// </summary>
            public HygroLogProbeMeasurement()
            {
                Value1Status = new HygroLogValueMeasurementStatus();
                Value2Status = new HygroLogValueMeasurementStatus();
            }
        }

        /// <summary>
        /// SetData fills this from the low two bits of a status byte (0–3), or the low four bits
        /// for the formula result. Bits 6 and 7 go to the separate Alert and Logging flags, not to
        /// ALERT or LOGGING.
        /// </summary>
        public enum ValueStatus : byte
        {
            VALID,
            NOT_UPDATED,
            NOT_VISIBLE,
            NOT_VALID,

            ALERT = 0x40,
            LOGGING = 0x80
        }

        /// <summary>
        /// Decoded from one status byte: bits 0–1 give Value, bits 4–5 give Trend, bit 6 gives
        /// Alert and bit 7 gives Logging.
        /// </summary>
        public class HygroLogValueMeasurementStatus
        {
            public ValueStatus Value { get; set; }

            public bool Alert { get; set; }

            public Trend Trend { get; set; }

            public bool Logging { get; set; }
        }

        /// <summary>
        /// Value is the raw byte from the option reply (byte 148 or 149); SetData sets Alarm to
        /// false every time it fills an entry.
        /// </summary>
        public class HygroLogRelaisStatus
        {
            public byte Value { get; set; }

            public bool Alarm { get; set; }

            public string Name { get; set; }
        }

        /// <summary>
        /// Cast directly from the single code bytes 120–127 of the main reply, so member order is
        /// the device's unit numbering.
        /// </summary>
        public enum Unit : byte
        {
            NONE,
            HUMI,
            HUMI_AW,
            C,
            F,
            hPA,
            InHG,
            PSI,
            kJkg,
            BTUlb,
            gm3,
            grft3,
            gkg,
            grlb
        }

        /// <summary>
        /// Nine fixed slots: 0–3 from the main reply, 3–6 from the option reply, 7 the digital
        /// input and 8 the formula result.
        /// </summary>
        public List<HygroLogProbeMeasurement> Probes { get; private set; }

        /// <summary>
        /// Stays empty until an option reply arrives with the Relais option; after that it holds
        /// two entries that later calls reuse.
        /// </summary>
        public List<HygroLogRelaisStatus> Relais { get; private set; }

        public Unit TemperatureUnit { get; set; }

        public Unit HumidityUnit { get; set; }

        /// <summary>
        /// Two characters from bytes 122–123, trimmed, kept alongside the numeric HumidityUnit
        /// code.
        /// </summary>
        public String HumidityUnitString { get; set; }

        public Unit PressureUnit { get; set; }

        public Unit EnthalpieUnit { get; set; }

        public Unit ConcentrationUnit { get; set; }

        public Unit AbsHumiUnit { get; set; }
        
        public string SerialNumber { get; set; }

        public string Description { get; set; }

        public OptionType Option { get; set; }

        public HygroLogMeasurement()
        {
            Probes = new List<HygroLogProbeMeasurement>();
            Relais = new List<HygroLogRelaisStatus>();

            // SetData indexes slots 0–8 without bounds checks, so all nine must exist before its
            // first call.
            for (int i = 0; i < 9; i++)
                Probes.Add(new HygroLogProbeMeasurement());
        }

        /// <summary>
        /// ans must be non-null; optionAns and formulaAns may be null, and then the slots they feed
        /// are marked not connected or invalid. Offsets are fixed, so Data must reach byte 171 for
        /// ans, byte 149 for optionAns and byte 22 for formulaAns, or the indexing throws.
        /// </summary>
        internal void SetData(BinaryResponse ans, BinaryResponse optionAns, BinaryResponse formulaAns)
        {
            byte[] data = ans.Data;

            // Header block after the four 30-byte probe records (4 × 30 = 120).
            TemperatureUnit = (Unit)data[120];
            HumidityUnit = (Unit)data[121];
            HumidityUnitString = ENC.GetString(data, 122, 2).Trim();
            PressureUnit = (Unit)data[124];
            EnthalpieUnit = (Unit)data[125];
            ConcentrationUnit = (Unit)data[126];
            AbsHumiUnit = (Unit)data[127];

            // Serial number from bytes 128–137 and description from bytes 138–167, each trimmed of
            // padding.
            SerialNumber = ENC.GetString(data, 128, 10).Trim();
            Description = ENC.GetString(data, 138, 30).Trim();
            // Bit 7 is cleared before the cast, e.g. 0x82 becomes 2, which is PT100.
            Option = (OptionType)((byte)data[171] & 0x7f);
            
            // Record i starts at i × 30. Bytes 0–11 hold the description, 12–15 the Value1 float,
            // 16–19 the Value2 float or unit text, 24 and 25 the status bytes, and 29 the type.
            for (int i = 0; i < 4; i++)
            {
                HygroLogProbeMeasurement probe = Probes[i];
                int pos = i * 30;

                // The type is read first because it selects the branch that decodes the rest of
                // the record.
                probe.Type = (ProbeType)data[pos + 29];

                probe.Description = ENC.GetString(data, pos, 12).Trim();

                // Cast value 0 is HYGROCLIP; both clip types carry humidity in Value1 and
                // temperature in Value2. For example, status byte 0xE1 gives value 1
                // (NOT_UPDATED), trend 0x20 / 16 = 2 (TREND_UP), and Alert and Logging both true.
                if ((byte)probe.Type == 0 || probe.Type == ProbeType.HYGROCLIP2)
                {
                    // BitConverter reads the four bytes in the machine's byte order.
                    probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                    probe.Value1Unit = "%";
                    probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                    probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                    probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                    probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));
                    probe.Value2 = BitConverter.ToSingle(data, pos + 16);
                    probe.Value2Unit = "°C";
                    probe.Value2Status.Value = (ValueStatus)(byte)(data[pos + 25] & 3);
                    probe.Value2Status.Alert = (data[pos + 25] & 0x40) > 0;
                    probe.Value2Status.Logging = (data[pos + 25] & 0x80) > 0;
                    probe.Value2Status.Trend = (Trend)(byte)((data[pos + 25] & 0x30) / (1 << 4));
                    // Bits 2 and 3 of the first status byte and bit 2 of the second are separate
                    // flags, which is why the value field is masked with 3.
                    probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                    probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                    probe.TempSimulator = (data[pos + 25] & 4) > 0;
                }
                else if (probe.Type == ProbeType.ANALOG)
                {
                    // Analog channels have one value; its unit is the four text bytes at offset
                    // 16, taken untrimmed, so any padding stays in the string.
                    probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                    probe.Value1Unit = ENC.GetString(data, pos + 16, 4);
                    probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                    probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                    probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                    probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));

                    // Value2 is reset to NaN and NOT_VISIBLE, overwriting anything an earlier call
                    // left in this slot for a two-value probe.
                    probe.Value2 = float.NaN;
                    probe.Value2Unit = "?";
                    probe.Value2Status.Value = ValueStatus.NOT_VISIBLE;
                    probe.Value2Status.Alert = false;
                    probe.Value2Status.Logging = false;
                    probe.Value2Status.Trend = Trend.NO_TREND;
                    probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                    probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                    probe.TempSimulator = false;
                }
                else if (probe.Type == ProbeType.PRESSURE)
                {
                    probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                    probe.Value1Unit = ENC.GetString(data, pos + 16, 4);
                    probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                    probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                    probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                    probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));

                    probe.Value2 = float.NaN;
                    probe.Value2Unit = "?";
                    probe.Value2Status.Value = ValueStatus.NOT_VISIBLE;
                    probe.Value2Status.Alert = false;
                    probe.Value2Status.Logging = false;
                    probe.Value2Status.Trend = Trend.NO_TREND;

                    // This replaces the unit text read above, so this branch reports pressure in
                    // hPa whatever the record holds.
                    probe.Value1Unit = "hPa";
                    probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                    probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                    probe.TempSimulator = false;
                }
            }

            

            // When present, records 0–3 of the option reply land in slots 3–6, replacing slot 3 as
            // decoded from the main reply.
            if (optionAns != null)
            {
                data = optionAns.Data;
                for (int i = 3; i < 7; i++)
                {
                    HygroLogProbeMeasurement probe = Probes[i];
                    // pos restarts at 0 for slot 3, so slot 6 reads bytes 90–119 of the option
                    // reply.
                    int pos = (i - 3) * 30;

                    probe.Type = (ProbeType)data[pos + 29];

                    // With the PT100 option the type byte is ignored and each of these four
                    // records is decoded as PT100.
                    if (Option == OptionType.PT100)
                        probe.Type = ProbeType.PT100;

                    probe.Description = ENC.GetString(data, pos + 0, 12).Trim();
                    // Same decoding as the main-reply loop, plus a PT100 branch that only this
                    // loop has.
                    if ((byte)probe.Type == 0 || probe.Type == ProbeType.HYGROCLIP2)
                    {
                        probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                        probe.Value1Unit = "%";
                        probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                        probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                        probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                        probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));
                        probe.Value2 = BitConverter.ToSingle(data, pos + 16);
                        probe.Value2Unit = "°C";
                        probe.Value2Status.Value = (ValueStatus)(byte)(data[pos + 25] & 3);
                        probe.Value2Status.Alert = (data[pos + 25] & 0x40) > 0;
                        probe.Value2Status.Logging = (data[pos + 25] & 0x80) > 0;
                        probe.Value2Status.Trend = (Trend)(byte)((data[pos + 25] & 0x30) / (1 << 4));
                        probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                        probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                        probe.TempSimulator = (data[pos + 25] & 4) > 0;
                    }
                    else if (probe.Type == ProbeType.ANALOG)
                    {
                        probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                        probe.Value1Unit = ENC.GetString(data, pos + 16, 4);
                        probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                        probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                        probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                        probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));

                        probe.Value2 = float.NaN;
                        probe.Value2Unit = "?";
                        probe.Value2Status.Value = ValueStatus.NOT_VISIBLE;
                        probe.Value2Status.Alert = false;
                        probe.Value2Status.Logging = false;
                        probe.Value2Status.Trend = Trend.NO_TREND;
                        probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                        probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                        probe.TempSimulator = false;
                    }
                    else if (probe.Type == ProbeType.PRESSURE)
                    {
                        probe.Value1 = BitConverter.ToSingle(data, pos + 12);
                        probe.Value1Unit = ENC.GetString(data, pos + 16, 4);
                        probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 24] & 3);
                        probe.Value1Status.Alert = (data[pos + 24] & 0x40) > 0;
                        probe.Value1Status.Logging = (data[pos + 24] & 0x80) > 0;
                        probe.Value1Status.Trend = (Trend)(byte)((data[pos + 24] & 0x30) / (1 << 4));

                        probe.Value2 = float.NaN;
                        probe.Value2Unit = "?";
                        probe.Value2Status.Value = ValueStatus.NOT_VISIBLE;
                        probe.Value2Status.Alert = false;
                        probe.Value2Status.Logging = false;
                        probe.Value2Status.Trend = Trend.NO_TREND;
                        probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                        probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                        probe.TempSimulator = false;
                    }
                    else if (probe.Type == ProbeType.PT100)
                    {
                        // PT100 uses the temperature position: the float at offset 16 and the
                        // second status byte. The quality and simulator flags still come from the
                        // first status byte.
                        probe.Value1 = BitConverter.ToSingle(data, pos + 16);
                        probe.Value1Unit = "°C";
                        probe.Value1Status.Value = (ValueStatus)(byte)(data[pos + 25] & 3);
                        probe.Value1Status.Alert = (data[pos + 25] & 0x40) > 0;
                        probe.Value1Status.Logging = (data[pos + 25] & 0x80) > 0;
                        probe.Value1Status.Trend = (Trend)(byte)((data[pos + 25] & 0x30) / (1 << 4));

                        probe.Value2 = float.NaN;
                        probe.Value2Unit = "?";
                        probe.Value2Status.Value = ValueStatus.NOT_VISIBLE;
                        probe.Value2Status.Alert = false;
                        probe.Value2Status.Logging = false;
                        probe.Value2Status.Trend = Trend.NO_TREND;
                        probe.SensorQualityAlarm = (data[pos + 24] & 4) > 0;
                        probe.HumiSimulator = (data[pos + 24] & 8) > 0;
                        probe.TempSimulator = false;
                    }
                }
                // The digital input follows the four records: description at 120–131, input states
                // as raw bytes 132 and 146, and their flag bytes 133 and 147. Its type is set
                // without reading any type byte.
                HygroLogProbeMeasurement digitalIn = Probes[7];

                digitalIn.Type = ProbeType.DIGITAL_INPUT;
                digitalIn.Description = ENC.GetString(data, 120, 12).Trim();
                // The raw byte becomes a float, e.g. 1 gives 1.0. Only Alert and Logging come from
                // the flag byte; the status is always set to VALID.
                digitalIn.Value1 = data[132];
                digitalIn.Value1Unit = "";
                digitalIn.Value1Status.Value = ValueStatus.VALID;
                digitalIn.Value1Status.Alert = (data[133] & 0x40) > 0;
                digitalIn.Value1Status.Logging = (data[133] & 0x80) > 0;
                digitalIn.Value1Status.Trend = Trend.NO_TREND;
                digitalIn.Value2 = data[146];
                digitalIn.Value2Unit = "";
                digitalIn.Value2Status.Value = ValueStatus.VALID;
                digitalIn.Value2Status.Alert = (data[147] & 0x40) > 0;
                digitalIn.Value2Status.Logging = (data[147] & 0x80) > 0;
                digitalIn.Value2Status.Trend = Trend.NO_TREND;

                // The relay list grows to two entries only once; later calls overwrite the same
                // objects with bytes 148 and 149.
                if (Option == OptionType.Relais)
                {
                    while (Relais.Count < 2)
                        Relais.Add(new HygroLogRelaisStatus());

                    Relais[0].Value = data[148];
                    Relais[0].Name = "Relais 1";
                    Relais[0].Alarm = false;
                    Relais[1].Value = data[149];
                    Relais[1].Name = "Relais 2";
                    Relais[1].Alarm = false;
                }
            }
            else
            {
                // Slot 3 is reset only when the main reply's ID, read as a character, is 'K' or
                // 'L'. For any other ID it keeps the values just decoded from the main reply.
                if (new string(new char[] { 'K','L' }).IndexOf((char)ans.ID) != -1)
                {
                    Probes[3].Description = "Probe 4";
                    Probes[3].Type = ProbeType.NO_PROBE_CONNECTED;
                    Probes[3].Value1Status.Value = ValueStatus.NOT_VALID;
                    Probes[3].Value2Status.Value = ValueStatus.NOT_VALID;
                }

                // Slots 4–7 get placeholder names and NOT_VALID statuses; their numeric values and
                // units are left as they were.
                Probes[4].Description = "Probe 5";
                Probes[4].Type = ProbeType.NO_PROBE_CONNECTED;
                Probes[4].Value1Status.Value = ValueStatus.NOT_VALID;
                Probes[4].Value2Status.Value = ValueStatus.NOT_VALID;

                Probes[5].Description = "Probe 6";
                Probes[5].Type = ProbeType.NO_PROBE_CONNECTED;
                Probes[5].Value1Status.Value = ValueStatus.NOT_VALID;
                Probes[5].Value2Status.Value = ValueStatus.NOT_VALID;

                Probes[6].Description = "Probe 7";
                Probes[6].Type = ProbeType.NO_PROBE_CONNECTED;
                Probes[6].Value1Status.Value = ValueStatus.NOT_VALID;
                Probes[6].Value2Status.Value = ValueStatus.NOT_VALID;

                Probes[7].Description = "Digital Input";
                Probes[7].Type = ProbeType.NO_PROBE_CONNECTED;
                Probes[7].Value1Status.Value = ValueStatus.NOT_VALID;
                Probes[7].Value2Status.Value = ValueStatus.NOT_VALID;
            }
            
                
            
            
            // Formula record layout: description at 0–11, float at 12–15, unit text at 18–21 and
            // status byte at 22.
            if (formulaAns != null)
            {
                data = formulaAns.Data;

                    HygroLogProbeMeasurement probe = Probes[8];
                    probe.Type = ProbeType.FORMULA_RESULT;
                    probe.Description = ENC.GetString(data, 0, 12).Trim();
                    probe.Value1 = BitConverter.ToSingle(data, 12);
                    probe.Value1Unit = ENC.GetString(data, 18, 4);
                    // Four value bits are kept here instead of two. For example, 0x52 gives value
                    // 2 (NOT_VISIBLE), Alert true and trend 0x10 / 16 = 1 (TREND_DOWN). Logging is
                    // forced false and Value2 is not touched.
                    probe.Value1Status.Value = (ValueStatus)(data[22] & 0xf);
                    probe.Value1Status.Alert = (data[22] & 0x40) > 0;
                    probe.Value1Status.Logging = false;
                    probe.Value1Status.Trend = (Trend)(byte)((data[22] & 0x30) / (1 << 4));
                
            }
            else
            {
                // Without a formula reply only the type, the name and the Value1 status are reset;
                // value and unit keep what an earlier call wrote.
                HygroLogProbeMeasurement probe = Probes[8];
                probe.Type = ProbeType.FORMULA_RESULT;
                probe.Description = "Formula";
                probe.Value1Status.Value = ValueStatus.NOT_VALID;
            }
        }
    }
}
