/*
 * Converts an HL1 ASCII measurement reply into measure values. DeSerialize reads the rest of the
 * stream as a string and lets the wrapped measurement parse it. It then copies device type, serial
 * number and firmware version, and builds one temperature value per probe. Humidity and pressure
 * values are added as well when the device reports having them. Each probe gets its own sensor,
 * named after the probe description and carrying the device serial.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;

using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

using IxlaVia.HL1;

namespace AltaTix.Device
{
    public class HL1DeviceMeasureAdapter<T> : MeasureDataBase where T : HL1DeviceMeasurement
    {
        private T _RoMeasureData;
        private MeasureSensor _Sensor;

        public int DeviceType { get; set; }
        public int FwVersion { get; set; }
        public override object ReadObject { get => _RoMeasureData; }
        public override byte[] ReadCommand { get; }

        /// <summary>
        /// The sensor built here with sensorName is replaced by a per-probe sensor during the first
        /// conversion that has a probe.
        /// </summary>
        public HL1DeviceMeasureAdapter(T ixlaViaObject, string sensorName)
        {
            _RoMeasureData = ixlaViaObject;

            ReadCommand = Encoding.UTF8.GetBytes(ixlaViaObject.ReadCommand);
            MeasureValues = new List<MeasureValue>();
            _Sensor = new MeasureSensor
            {
                SensorName = sensorName
            };
        }

        public override void DeSerialize(MemoryStream data)
        {
            // Everything from the current position to the end of the stream is taken as the reply
            // text.
            string str = data.ReadString((int)(data.Length - data.Position));
            _RoMeasureData.SetData(ref str);
            ConvertMeasureData();
        }

        private void ConvertMeasureData()
        {
            DeviceType = _RoMeasureData.Typ;
            // The first character of the serial number is dropped before parsing, so "X1234"
            // becomes 1234. The string needs at least one character or Remove throws, and a
            // remainder that does not parse gives 0.
            Serial = ConvertInt(_RoMeasureData.Serialnumber.Remove(0, 1));
            FwVersion = GetFirmwareVersion(_RoMeasureData.Version);

            MeasureValues.Clear();
            // For each probe the values go in this order: temperature, then humidity, then
            // pressure. A device without humidity or pressure yields only temperature values.
            foreach (HL1DeviceMeasurement.ProbeData probe in _RoMeasureData.Probe)
            {
                // After the loop, _Sensor holds the last probe's sensor.
                _Sensor = new MeasureSensor
                {
                    SensorName = probe.ProbeDescription,
                    Serial = Serial
                };

                MeasureValues.Add(new MeasureValue
                {
                    MeasurePointType = MeasurePointType.Temp,
                    Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                    Value = probe.Temp,
                    Sensor = _Sensor
                });

                if (_RoMeasureData.HasHumi)
                {
                    MeasureValues.Add(new MeasureValue
                    {
                        MeasurePointType = MeasurePointType.Humi,
                        Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                        Value = probe.Humi,
                        Sensor = _Sensor
                    });
                }

                if (_RoMeasureData.HasPressure)
                {
                    MeasureValues.Add(new MeasureValue
                    {
                        MeasurePointType = MeasurePointType.Pressure,
                        Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                        Value = probe.Pressure,
                        Sensor = _Sensor
                    });
                }
            }
        }

        /// <summary>
        /// TryParse leaves 0 on failure, so unparsable or null input yields 0 rather than an
        /// exception.
        /// </summary>
        private int ConvertInt(string value)
        {
            int result = 0;
            Int32.TryParse(value, out result);
            return result;
        }

        /// <summary>
        /// Strips every 'V', splits on '.' or '-', and packs the parts as major * 256 + minor.
        /// "V1.23" gives 279, and "V2.1-5" gives 513 with the third part ignored. A null, empty or
        /// single-part string gives 0, and a part that fails to parse counts as 0.
        /// </summary>
        private int GetFirmwareVersion(string version)
        {
            int major;
            int minor;
            int result = 0;
            if (!string.IsNullOrEmpty(version))
            {
                version = version.Replace("V", "");
                string[] VERSIONS = version.Split(new char[] { '.', '-' });
                if (VERSIONS.Length > 1)
                {
                    Int32.TryParse(VERSIONS[0], out major);
                    Int32.TryParse(VERSIONS[1], out minor);
                    result = ((major << 8) + minor);
                }
            }

            return result;
        }

        public override void SerializeReadParameter(MemoryStream ms)
        {
        }

        public void SetPartIndex(int index)
        {
        }
    }
}
