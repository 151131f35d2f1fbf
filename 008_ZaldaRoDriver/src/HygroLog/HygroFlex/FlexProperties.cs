/*
 * Decodes and re-encodes a HygroFlex configuration held in five binary response buffers. SetData
 * keeps each response's Data array and parses it. From the first buffer it reads three output
 * channel assignments with low and high scaling, plus four probe settings; the fourth probe's text
 * runs into the second buffer. It also reads probe and DAC flag bytes from the second buffer, and
 * the firmware text and output stage from the fifth. Callers may then change the public setters
 * and the ProbeSettings entries. GetData writes those values back into the stored first and second
 * arrays and returns buffers one to four joined into 776 bytes. GetData therefore needs SetData to
 * have run first; otherwise it returns null.
 */
using ZaldaRo.PortDriver.AsciiProtocoll;
using ZaldaRo.PortDriver.BinaryProtocoll;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace ZaldaRo.Driver.HygroLog.HygroFlex
{
    public class FlexProperties
    {
        /// <summary>
        /// Response arrays stored by SetData. GetData overwrites parts of _Data1 and _Data2 in
        /// place, passes _Data3 and _Data4 through unchanged, and never uses _Data5; only SetData
        /// reads it.
        /// </summary>
        private byte[] _Data1;
        private byte[] _Data2;
        private byte[] _Data3;
        private byte[] _Data4;
        private byte[] _Data5;

        #region "DIO / ADC / DAC Properties"

        /// <summary>
        /// Read-only to callers; set from bytes 84 and 85 of the second buffer.
        /// </summary>
        public byte SysDIOBits { get; private set; }
        public byte SysADCBits { get; private set; }

        /// <summary>
        /// A probe flag is true if its bit is set in either the DIO byte or the ADC byte. With
        /// SysDIOBits 0x01 and SysADCBits 0x04, SysProbe1 and SysProbe3 are true and the other two
        /// are false.
        /// </summary>
        public bool SysProbe1 { get { return ((this.SysDIOBits | this.SysADCBits) & 0x01) > 0; } }
        public bool SysProbe2 { get { return ((this.SysDIOBits | this.SysADCBits) & 0x02) > 0; } }
        public bool SysProbe3 { get { return ((this.SysDIOBits | this.SysADCBits) & 0x04) > 0; } }
        public bool SysProbe4 { get { return ((this.SysDIOBits | this.SysADCBits) & 0x08) > 0; } }

        /// <summary>
        /// Only the low three bits of the DAC byte are exposed; any higher bits are ignored.
        /// </summary>
        public byte SysDACBits { get; private set; }
        public bool SysDAC1 { get { return ((this.SysDACBits) & 0x01) > 0; } }
        public bool SysDAC2 { get { return ((this.SysDACBits) & 0x02) > 0; } }
        public bool SysDAC3 { get { return ((this.SysDACBits) & 0x04) > 0; } }

        #endregion "DIO / ADC / DAC Properties"

        #region "Special Outputs Properties"

        /// <summary>
        /// Each output takes six bytes of the first buffer, starting at 60, 66 and 72. The layout
        /// is the channel byte, one byte that is not read, then ScaleLow and ScaleHigh as 16-bit
        /// integers at +2 and +4.
        /// </summary>
        public eDataChannel Out1DataChannel { get; set; }
        public short Out1ScaleLow { get; set; }
        public short Out1ScaleHigh { get; set; }
        public eDataChannel Out2DataChannel { get; set; }
        public short Out2ScaleLow { get; set; }
        public short Out2ScaleHigh { get; set; }
        public eDataChannel Out3DataChannel { get; set; }
        public short Out3ScaleLow { get; set; }
        public short Out3ScaleHigh { get; set; }

        #endregion "Special Outputs Properties"

        /// <summary>
        /// Always holds four entries from the constructor, which SetData and GetData index 0 to 3
        /// directly. The list itself cannot be replaced from outside.
        /// </summary>
        public List<FlexProbeSettings> ProbeSettings { get; private set; }
        public string FirmwareRelease { get; private set; }
        /// <summary>
        /// Output stage code taken from byte 5 of the fifth buffer; GetData does not write it back.
        /// </summary>
        public eOutputType Endstufe { get; private set; }

        /// <summary>
        /// Codes run three per probe, in the order humidity, temperature, calculated. A code
        /// therefore equals the probe index times 3 plus the kind: TEMP2 is 2*3+1 = 7, and FORMULA
        /// follows the last probe at 12.
        /// </summary>
        public enum eDataChannel : byte
        {
            HUMI0 = 0x00, TEMP0 = 0x01, CALC0 = 0x02,
            HUMI1 = 0x03, TEMP1 = 0x04, CALC1 = 0x05,
            HUMI2 = 0x06, TEMP2 = 0x07, CALC2 = 0x08,
            HUMI3 = 0x09, TEMP3 = 0x0A, CALC3 = 0x0B,
            FORMULA = 0x0C
        }

        public enum eOutputType : byte
        {
            OUT_NONE = 0x00,
            OUT0_1V = 0x01,
            OUT0_5V = 0x02,
            OUT0_10V = 0x03,
            OUT0_20mA = 0x04,
            OUT4_20mA = 0x05
        }

        /// <summary>
        /// Stored per probe in the byte right after the probe's type byte.
        /// </summary>
        public enum eUnitType : byte
        {
            UNKNOWN = 0,
            HUMIDITY_rh = 1,
            TEMPERATURE_C = 2,
            TEMPERATURE_F = 3,
            PRESSURE_hPa = 4,
            PRESSURE_inHG = 5,
            PRESSURE_PSI = 6
        }

        /// <summary>
        /// One probe's block as decoded from the first buffer. The range and voltage pairs are the
        /// raw 16-bit values, with no scaling applied.
        /// </summary>
        public class FlexProbeSettings
        {
            public HygroLogMeasurement.ProbeType Type { get; set; }
            public FlexProperties.eUnitType Unit { get; set; }
            public string Description { get; set; }
            public short LowVoltage { get; set; }
            public short HighVoltage { get; set; }
            public short LowRange { get; set; }
            public short HighRange { get; set; }
        }

        public FlexProperties()
        {
            // Creates four empty settings objects so that SetData can assign into them by index.
            ProbeSettings = Enumerable.Range(0, 4).Select((x) => { return new FlexProbeSettings(); }).ToList();
        }

        /// <summary>
        /// The first buffer must hold at least 190 bytes, the second at least 87 and the fifth at
        /// least 6. Shorter arrays make an index or BitConverter call throw partway through,
        /// leaving the properties assigned before that point already changed. BitConverter reads
        /// each 16-bit value in the machine's byte order.
        /// </summary>
        internal void SetData(BinaryResponse ans1, BinaryResponse ans2, BinaryResponse ans3, BinaryResponse ans4, BinaryResponse ans5)
        {
            // The arrays themselves are kept, so GetData can patch and return the same bytes,
            // including the regions this class does not decode.
            _Data1 = ans1.Data;
            _Data2 = ans2.Data;
            _Data3 = ans3.Data;
            _Data4 = ans4.Data;
            _Data5 = ans5.Data;

            #region "Data1"
            Out1DataChannel = (eDataChannel)_Data1[60];
            Out1ScaleLow = BitConverter.ToInt16(_Data1, 62);
            Out1ScaleHigh = BitConverter.ToInt16(_Data1, 64);

            Out2DataChannel = (eDataChannel)_Data1[66];
            Out2ScaleLow = BitConverter.ToInt16(_Data1, 68);
            Out2ScaleHigh = BitConverter.ToInt16(_Data1, 70);

            Out3DataChannel = (eDataChannel)_Data1[72];
            Out3ScaleLow = BitConverter.ToInt16(_Data1, 74);
            Out3ScaleHigh = BitConverter.ToInt16(_Data1, 76);

            // Probe blocks start every 32 bytes, at 78, 110, 142 and 174. Each holds a type byte,
            // a unit byte, then LowRange, HighRange, LowVoltage and HighVoltage as 16-bit integers
            // at +2, +4, +6 and +8, followed by description text.
            FlexProbeSettings settings = ProbeSettings[0];
            settings.Type = (HygroLogMeasurement.ProbeType)_Data1[78];
            settings.Unit = (eUnitType)_Data1[79];
            settings.LowRange = BitConverter.ToInt16(_Data1, 80);
            settings.HighRange = BitConverter.ToInt16(_Data1, 82);
            settings.LowVoltage = BitConverter.ToInt16(_Data1, 84);
            settings.HighVoltage = BitConverter.ToInt16(_Data1, 86);
            // Type 0 and ANALOG store the description as two 6-byte pieces 16 bytes apart (88 and
            // 104 here). PRESSURE and THIRDPARTY store it as one 12-byte run (98 here). Any other
            // type gets a fixed label instead of the device text. Trim strips the space padding
            // that GetData writes.
            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
                settings.Description = (ENC.GetString(_Data1, 88, 6) + ENC.GetString(_Data1, 104, 6)).Trim();
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
                settings.Description = ENC.GetString(_Data1, 98, 12).Trim();
            else
                settings.Description = "Probe 1";

            settings = ProbeSettings[1];
            settings.Type = (HygroLogMeasurement.ProbeType)_Data1[110];
            settings.Unit = (eUnitType)_Data1[111];
            settings.LowRange = BitConverter.ToInt16(_Data1, 112);
            settings.HighRange = BitConverter.ToInt16(_Data1, 114);
            settings.LowVoltage = BitConverter.ToInt16(_Data1, 116);
            settings.HighVoltage = BitConverter.ToInt16(_Data1, 118);
            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
                settings.Description = (ENC.GetString(_Data1, 120, 6) + ENC.GetString(_Data1, 136, 6)).Trim();
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
                settings.Description = ENC.GetString(_Data1, 130, 12).Trim();
            else
                settings.Description = "Probe 2";

            settings = ProbeSettings[2];
            settings.Type = (HygroLogMeasurement.ProbeType)_Data1[142];
            settings.Unit = (eUnitType)_Data1[143];
            settings.LowRange = BitConverter.ToInt16(_Data1, 144);
            settings.HighRange = BitConverter.ToInt16(_Data1, 146);
            settings.LowVoltage = BitConverter.ToInt16(_Data1, 148);
            settings.HighVoltage = BitConverter.ToInt16(_Data1, 150);
            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
                settings.Description = (ENC.GetString(_Data1, 152, 6) + ENC.GetString(_Data1, 168, 6)).Trim();
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
                settings.Description = ENC.GetString(_Data1, 162, 12).Trim();
            else
                settings.Description = "Probe 3";

            settings = ProbeSettings[3];
            settings.Type = (HygroLogMeasurement.ProbeType)_Data1[174];
            settings.Unit = (eUnitType)_Data1[175];
            settings.LowRange = BitConverter.ToInt16(_Data1, 176);
            settings.HighRange = BitConverter.ToInt16(_Data1, 178);
            settings.LowVoltage = BitConverter.ToInt16(_Data1, 180);
            settings.HighVoltage = BitConverter.ToInt16(_Data1, 182);
            // The fourth block reaches the end of the 194-byte first buffer. Its second 6-byte
            // piece and its 12-byte text are therefore read from the second buffer, at offsets 8
            // and 2.
            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
                settings.Description = (ENC.GetString(_Data1, 184, 6) + ENC.GetString(_Data2, 8, 6)).Trim();
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
                settings.Description = ENC.GetString(_Data2, 2, 12).Trim();
            else
                settings.Description = "Probe 4";
            #endregion

            #region "Data2"
            // These three flag bytes feed the SysProbe and SysDAC properties.
            SysDIOBits = _Data2[84];
            SysADCBits = _Data2[85];
            SysDACBits = _Data2[86];
            #endregion

            // The firmware release is the first five bytes of the fifth buffer, with surrounding
            // spaces trimmed.
            FirmwareRelease = ENC.GetString(_Data5, 0, 5).Trim();
            Endstufe = (eOutputType)_Data5[5];
        }

        /// <summary>
        /// Returns null unless SetData stored first to fourth buffers of exactly 194 bytes each. A
        /// null buffer also fails the check, because ?. then yields null, which is not equal to
        /// 194. The fifth buffer is neither checked nor included.
        /// </summary>
        internal byte[] GetData()
        {
            if (_Data1?.Length != 194 || _Data2?.Length != 194 || _Data3?.Length != 194 || _Data4?.Length != 194)
                return null;

            // Holds each BitConverter result. Every 16-bit value gives two bytes in machine byte
            // order, matching the way SetData read them.
            byte[] tmpData = null;
            #region "Data1"
            // These writes use the same offsets SetData read from, so reading and then calling
            // GetData without edits puts back the same output bytes.
            _Data1[60] = (byte)Out1DataChannel;
            tmpData = BitConverter.GetBytes(Out1ScaleLow);
            Array.Copy(tmpData, 0, _Data1, 62, tmpData.Length);
            tmpData = BitConverter.GetBytes(Out1ScaleHigh);
            Array.Copy(tmpData, 0, _Data1, 64, tmpData.Length);

            _Data1[66] = (byte)Out2DataChannel;
            tmpData = BitConverter.GetBytes(Out2ScaleLow);
            Array.Copy(tmpData, 0, _Data1, 68, tmpData.Length);
            tmpData = BitConverter.GetBytes(Out2ScaleHigh);
            Array.Copy(tmpData, 0, _Data1, 70, tmpData.Length);

            _Data1[72] = (byte)Out3DataChannel;
            tmpData = BitConverter.GetBytes(Out3ScaleLow);
            Array.Copy(tmpData, 0, _Data1, 74, tmpData.Length);
            tmpData = BitConverter.GetBytes(Out3ScaleHigh);
            Array.Copy(tmpData, 0, _Data1, 76, tmpData.Length);

            FlexProbeSettings settings = ProbeSettings[0];
            // Type and unit are narrowed to one byte each, the inverse of the casts in SetData.
            _Data1[78] = (byte)settings.Type;
            _Data1[79] = (byte)settings.Unit;
            tmpData = BitConverter.GetBytes(settings.LowRange);
            Array.Copy(tmpData, 0, _Data1, 80, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighRange);
            Array.Copy(tmpData, 0, _Data1, 82, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.LowVoltage);
            Array.Copy(tmpData, 0, _Data1, 84, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighVoltage);
            Array.Copy(tmpData, 0, _Data1, 86, tmpData.Length);

            // Descriptions are cut to 12 characters and padded with spaces to exactly 12. For
            // example, "Humidity probe" becomes "Humidity pro" and is split into "Humidi" and "ty
            // pro" for the two 6-byte slots at 88 and 104.
            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData.Substring(0, 6));
                Array.Copy(tmpData, 0, _Data1, 88, tmpData.Length);
                tmpData = ENC.GetBytes(strData.Substring(6, 6));
                Array.Copy(tmpData, 0, _Data1, 104, tmpData.Length);
            }
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
            {
                // PRESSURE and THIRDPARTY write the whole padded 12 characters at 98. For any
                // other type neither branch runs, so the text bytes keep what the device sent, and
                // the fixed "Probe n" labels from SetData never reach the buffer.
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData);
                Array.Copy(tmpData, 0, _Data1, 98, tmpData.Length);
            }

            // Probes 2 and 3 repeat the same layout at 110 and 142, each 32 bytes further on, with
            // their text offsets shifted by the same amount.
            settings = ProbeSettings[1];
            _Data1[110] = (byte)settings.Type;
            _Data1[111] = (byte)settings.Unit;
            tmpData = BitConverter.GetBytes(settings.LowRange);
            Array.Copy(tmpData, 0, _Data1, 112, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighRange);
            Array.Copy(tmpData, 0, _Data1, 114, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.LowVoltage);
            Array.Copy(tmpData, 0, _Data1, 116, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighVoltage);
            Array.Copy(tmpData, 0, _Data1, 118, tmpData.Length);

            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData.Substring(0, 6));
                Array.Copy(tmpData, 0, _Data1, 120, tmpData.Length);
                tmpData = ENC.GetBytes(strData.Substring(6, 6));
                Array.Copy(tmpData, 0, _Data1, 136, tmpData.Length);
            }
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData);
                Array.Copy(tmpData, 0, _Data1, 130, tmpData.Length);
            }

            settings = ProbeSettings[2];
            _Data1[142] = (byte)settings.Type;
            _Data1[143] = (byte)settings.Unit;
            tmpData = BitConverter.GetBytes(settings.LowRange);
            Array.Copy(tmpData, 0, _Data1, 144, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighRange);
            Array.Copy(tmpData, 0, _Data1, 146, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.LowVoltage);
            Array.Copy(tmpData, 0, _Data1, 148, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighVoltage);
            Array.Copy(tmpData, 0, _Data1, 150, tmpData.Length);

            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData.Substring(0, 6));
                Array.Copy(tmpData, 0, _Data1, 152, tmpData.Length);
                tmpData = ENC.GetBytes(strData.Substring(6, 6));
                Array.Copy(tmpData, 0, _Data1, 168, tmpData.Length);
            }
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData);
                Array.Copy(tmpData, 0, _Data1, 162, tmpData.Length);
            }

            // The fourth probe writes its type, ranges and voltages into the first buffer and its
            // text into the second, at offsets 8 and 2 as SetData read them.
            settings = ProbeSettings[3];
            _Data1[174] = (byte)settings.Type;
            _Data1[175] = (byte)settings.Unit;
            tmpData = BitConverter.GetBytes(settings.LowRange);
            Array.Copy(tmpData, 0, _Data1, 176, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighRange);
            Array.Copy(tmpData, 0, _Data1, 178, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.LowVoltage);
            Array.Copy(tmpData, 0, _Data1, 180, tmpData.Length);
            tmpData = BitConverter.GetBytes(settings.HighVoltage);
            Array.Copy(tmpData, 0, _Data1, 182, tmpData.Length);

            if ((byte)settings.Type == 0 || settings.Type == HygroLogMeasurement.ProbeType.ANALOG)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData.Substring(0, 6));
                Array.Copy(tmpData, 0, _Data1, 184, tmpData.Length);
                tmpData = ENC.GetBytes(strData.Substring(6, 6));
                Array.Copy(tmpData, 0, _Data2, 8, tmpData.Length);
            }
            else if (settings.Type == HygroLogMeasurement.ProbeType.PRESSURE || settings.Type == HygroLogMeasurement.ProbeType.THIRDPARTY)
            {
                string strData = settings.Description.Substring(0, Math.Min(settings.Description.Length, 12)).PadRight(12);
                tmpData = ENC.GetBytes(strData);
                Array.Copy(tmpData, 0, _Data2, 2, tmpData.Length);
            }

            #endregion

            // 776 bytes is four 194-byte buffers back to back: the first at 0, the second at 194,
            // the third at 388 and the fourth at 582.
            var data = new byte[776];
            Array.Copy(_Data1, 0, data, 0, 194);
            Array.Copy(_Data2, 0, data, 194, 194);
            Array.Copy(_Data3, 0, data, 388, 194);
            Array.Copy(_Data4, 0, data, 582, 194);

            return data;
        }
    }
}
