/*
 * Holds device settings and converts them to and from an 896-byte device block. The settings are a
 * lock password, the log file mode, old-file deletion, two relay configurations and seven probe
 * configurations. SetData keeps the received array and reads the fields at fixed offsets. GetData
 * writes the editable fields back into that same array and returns it, so it works only after
 * SetData has supplied exactly 896 bytes. Bytes that neither method touches travel back unchanged,
 * and analog scaling fields are handled only for ANALOG and PRESSURE probes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using static ZaldaRo.PortDriver.AsciiProtocoll;
using static ZaldaRo.PortDriver.BinaryProtocoll;
using ZaldaRo.PortDriver;

namespace ZaldaRo.Driver.HygroLog.HygroLogNT
{
    public class HLNTProperties
    {
        /// <summary>
        /// Last received block; GetData patches and returns this same array.
        /// </summary>
        private byte[] _Data = null;

        public string DeviceLockPassword { get; set; }
        public FileMode LogFileMode { get; set; }
        public byte DeleteOldFiles { get; set; }
        public List<HLNTRelaisSettings> RelaisSettings { get; private set; }
        public List<HLNTProbeSettings> ProbeSettings { get; private set; }

        public HLNTProperties()
        {
            // Two relay entries and seven probe entries; these counts set how many 20-byte relay
            // slices and 60-byte probe slices are read and written.
            RelaisSettings = Enumerable.Range(0, 2).Select(x => new HLNTRelaisSettings()).ToList();
            ProbeSettings = Enumerable.Range(0, 7).Select(x => new HLNTProbeSettings()).ToList();
        }


        internal void SetData(BinaryResponse ans)
        {
            this._Data = ans.Data;

            // Eight password bytes at 168, padded to eight characters with spaces.
            this.DeviceLockPassword = AsciiProtocoll.ENC.GetString(this._Data, 168, 8).PadRight(8);
            this.LogFileMode = (HLNTProperties.FileMode)this._Data[252];
            this.DeleteOldFiles = this._Data[253];

            for (int i = 0; i < this.RelaisSettings.Count; ++i)
            {
                // Relay slices start at 325 and 345; within each slice, bytes 0-4 and 6 are read
                // and byte 5 is skipped.
                var dataOffset = 325 + i * 20;
                var setting = this.RelaisSettings[i];
                setting.OnProbe1 = this._Data[dataOffset];
                setting.OnProbe2 = this._Data[dataOffset + 1];
                setting.OnProbe3 = this._Data[dataOffset + 2];
                setting.OnDigitalInput = this._Data[dataOffset + 3];
                setting.OnHardware = this._Data[dataOffset + 4];
                setting.OffConfig = this._Data[dataOffset + 6];
            }
            //spare
            for (int i = 0; i < ProbeSettings.Count; ++i)
            {
                // Probe slices of 60 bytes start at 408, so the seventh ends at 827; the type sits
                // at +0 and a 12-character description at +1.
                int dataOffset = 408 + i * 60;
                var setting = this.ProbeSettings[i];
                setting.Type = (HygroLogMeasurement.ProbeType)this._Data[dataOffset];
                setting.Description = AsciiProtocoll.ENC.GetString(_Data, dataOffset + 1, 12).Trim();
                // OFF, HYGROCLIP2, PT100 and any type other than ANALOG or PRESSURE leave the
                // scaling fields with their previous values.
                if (setting.Type == HygroLogMeasurement.ProbeType.OFF) continue;
                if (setting.Type == HygroLogMeasurement.ProbeType.HYGROCLIP2) continue;
                if (setting.Type == HygroLogMeasurement.ProbeType.PT100) continue;

                if (setting.Type == HygroLogMeasurement.ProbeType.ANALOG || setting.Type == HygroLogMeasurement.ProbeType.PRESSURE)
                {
                    // The voltage and range pairs are four-byte floats at +26 to +41, followed by
                    // a four-character unit at +42 and the pressure unit byte at +46.
                    setting.LowVoltage = BitConverter.ToSingle(_Data, dataOffset + 26);
                    setting.HighVoltage = BitConverter.ToSingle(_Data, dataOffset + 30);
                    setting.LowRange = BitConverter.ToSingle(_Data, dataOffset + 34);
                    setting.HighRange = BitConverter.ToSingle(_Data, dataOffset + 38);
                    setting.Unit = AsciiProtocoll.ENC.GetString(_Data, dataOffset + 42, 4).Trim();
                    setting.PressureUnit = (HygroLogBase.eUnit)_Data[dataOffset + 46];
                }
            }
        }

        internal byte[] GetData()
        {
            if (this._Data == null)
                return null;
            if (this._Data.Length != 896)
                return null;

            byte[] data = null;
            // The password is padded to at least eight characters and only its first eight encoded
            // bytes are copied, so a longer password is cut.
            data = AsciiProtocoll.ENC.GetBytes(DeviceLockPassword.PadRight(8));
            Array.Copy(data, 0, this._Data, 168, 8);
            data = new byte[] { (byte)LogFileMode };
            Array.Copy(data, 0, this._Data, 252, data.Length);
            data = new byte[] { DeleteOldFiles };
            Array.Copy(data, 0, this._Data, 253, data.Length);

            for (int i = 0; i < this.RelaisSettings.Count; ++i)
            {
                var dataOffset = 325 + i * 20;
                var setting = this.RelaisSettings[i];
                // Each relay value is written as two bytes, so its zero high byte lands on the
                // next offset and the next write covers it. On a little-endian host, OnHardware
                // and OffConfig leave zeros at +5 and +7.
                data = BitConverter.GetBytes((UInt16)setting.OnProbe1);
                Array.Copy(data, 0, this._Data, dataOffset, data.Length);
                data = BitConverter.GetBytes((UInt16)setting.OnProbe2);
                Array.Copy(data, 0, this._Data, dataOffset + 1, data.Length);
                data = BitConverter.GetBytes((UInt16)setting.OnProbe3);
                Array.Copy(data, 0, this._Data, dataOffset + 2, data.Length);
                data = BitConverter.GetBytes((UInt16)setting.OnDigitalInput);
                Array.Copy(data, 0, this._Data, dataOffset + 3, data.Length);
                data = BitConverter.GetBytes((UInt16)setting.OnHardware);
                Array.Copy(data, 0, this._Data, dataOffset + 4, data.Length);
                data = BitConverter.GetBytes((UInt16)setting.OffConfig);
                Array.Copy(data, 0, this._Data, dataOffset + 6, data.Length);
            }
            //spare
            for (int i = 0; i < this.ProbeSettings.Count; ++i)
            {
                int dataOffset = 408 + i * 60;
                var setting = this.ProbeSettings[i];
                // Type and description are written for every probe, with the description cut or
                // padded to exactly 12 characters; Description must not be null here.
                this._Data[dataOffset] = (byte)setting.Type;
                data = AsciiProtocoll.ENC.GetBytes(setting.Description.Substring(0, Math.Min(setting.Description.Length, 12)).PadRight(12));
                Array.Copy(data, 0, this._Data, dataOffset + 1, data.Length);

                if (setting.Type == HygroLogMeasurement.ProbeType.OFF) continue;
                if (setting.Type == HygroLogMeasurement.ProbeType.HYGROCLIP2) continue;
                if (setting.Type == HygroLogMeasurement.ProbeType.PT100) continue;

                // Scaling is written back only for ANALOG and PRESSURE, as in SetData, with the
                // unit cut or padded to four characters.
                if (setting.Type == HygroLogMeasurement.ProbeType.ANALOG || setting.Type == HygroLogMeasurement.ProbeType.PRESSURE)
                {
                    data = BitConverter.GetBytes(setting.LowVoltage);
                    Array.Copy(data, 0, this._Data, dataOffset +26, data.Length);
                    data = BitConverter.GetBytes(setting.HighVoltage);
                    Array.Copy(data, 0, this._Data, dataOffset +30, data.Length);
                    data = BitConverter.GetBytes(setting.LowRange);
                    Array.Copy(data, 0, this._Data, dataOffset + 34, data.Length);
                    data = BitConverter.GetBytes(setting.HighRange);
                    Array.Copy(data, 0, this._Data, dataOffset + 38, data.Length);
                    data = AsciiProtocoll.ENC.GetBytes(setting.Unit.Substring(0, Math.Min(setting.Unit.Length, 4)).PadRight(4));
                    Array.Copy(data, 0, this._Data, dataOffset + 42, data.Length);
                    this._Data[dataOffset + 46] = (byte)setting.PressureUnit;
                }
            }

            return this._Data;
        }

        public class HLNTRelaisSettings
        {
            public byte OnProbe1 { get; set; }
            public byte OnProbe2 { get; set; }
            public byte OnProbe3 { get; set; }
            public byte OnDigitalInput { get; set; }
            public byte OnHardware { get; set; }
            public byte OffConfig { get; set; }
        }
        public class HLNTProbeSettings
        {
            public HygroLogMeasurement.ProbeType Type { get; set; }
            public string Description { get; set; }
            public float LowVoltage { get; set; }
            public float HighVoltage { get; set; }
            public float LowRange { get; set; }
            public float HighRange { get; set; }
            public string Unit { get; set; }
            public HygroLogBase.eUnit PressureUnit { get; set; }

            public HLNTProbeSettings()
            {
                // Unit starts empty so GetData can cut and pad it even for a probe that SetData
                // never filled.
                Unit = "";
            }
        }

        /// <summary>
        /// Stored as the byte at offset 252 of the properties block.
        /// </summary>
        public enum FileMode : byte
        {
            XLS = 0, LOG = 1
        }
    }
}
