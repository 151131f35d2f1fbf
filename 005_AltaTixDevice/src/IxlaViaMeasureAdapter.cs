/*
 * Converts an ASCII measurement reply from an IxlaVia device into typed measure values.
 * DeSerialize reads the rest of the stream as text and lets the wrapped measurement parse it. It
 * then copies device type, serial, firmware version and cleaning state, and rebuilds
 * MeasureValues. Values come first for each probe according to its type, then one logic output per
 * relay and one logic input per digital input. The SensorName given at construction decides how
 * digital probes are read, and every value added here is flagged ok.
 */
using System;
using System.IO;
using System.Text;
using System.Collections.Generic;

using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;

using IxlaVia;
using static IxlaVia.DeviceBase;

namespace AltaTix.Device
{
    public class IxlaViaMeasureAdapter<T> : MeasureDataBase where T : DeviceMeasurement
    {
        private T _RoMeasureData;

        public int DeviceType { get; set; }
        public int FwVersion { get; set; }
        /// <summary>
        /// Only compared against "LDP" when a digital probe is converted; it is not used as the
        /// name of any sensor.
        /// </summary>
        public string SensorName { get; private set; }

        /// <summary>
        /// Refreshed from the wrapped measurement's IsCleaning on each conversion.
        /// </summary>
        public bool MaintenanceMode { get; set; }

        public override object ReadObject { get => _RoMeasureData; }
        public override byte[] ReadCommand { get; }

        public IxlaViaMeasureAdapter(T ixlaViaObject, string sensorName)
        {
            _RoMeasureData = ixlaViaObject;
            SensorName = sensorName;

            ReadCommand = Encoding.UTF8.GetBytes(ixlaViaObject.ReadCommand);
            MeasureValues = new List<MeasureValue>();
        }

        public override void DeSerialize(MemoryStream data)
        {
            string str = data.ReadString((int)(data.Length - data.Position));
            _RoMeasureData.SetData(ref str);
            ConvertMeasureData();
        }

        private void ConvertMeasureData()
        {
            DeviceType = _RoMeasureData.Typ;
            Serial = ConvertInt(_RoMeasureData.Serialnumber);
            FwVersion = GetFirmwareVersion(_RoMeasureData.Version);
            MaintenanceMode = _RoMeasureData.IsCleaning;

            // Clearing first makes the list hold only the latest reply.
            MeasureValues.Clear();
            foreach (DeviceMeasurement.ProbeData probe in _RoMeasureData.Probe)
            {
                // Each probe gets its own sensor, and a probe serial that does not parse becomes
                // 0.
                MeasureSensor sensor = new MeasureSensor
                {
                    SensorName = probe.ProbeDescription,
                    Serial = ConvertInt(probe.ProbeSerialnumber),
                    ProbeDeviceId = probe.ProbeModel
                };

                // Probe types not listed add no value. Several single-value types carry their
                // reading in the Humi field, which is why Humi is passed for pressure, wind speed
                // or radiation.
                switch (probe.Type)
                {
                    case DeviceMeasurement.ProbeData.eProbeType.DIGITAL:
                        if (this.SensorName == "LDP")
                        {
                            AddLdp(probe, sensor);
                        }
                        else
                        {
                            AddHc2(probe, sensor);
                        }
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.Temperature:
                        AddValue(MeasurePointType.Conductivity, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.Conductivity:
                        AddValue(MeasurePointType.Conductivity, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.LeafWetness:
                        AddValue(MeasurePointType.LeafWetness, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.PRESSURE:
                        AddValue(MeasurePointType.Pressure, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.GrowingReach:
                        //Gärkraft
                        AddTemp(probe.Temp, probe.TempUnit, sensor);
                        // This type adds two values: the converted temperature, then the Humi
                        // reading as humidity.
                        AddValue(MeasurePointType.Humi, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.WindSpeed:
                        AddValue(MeasurePointType.FlowVelocity, probe.Humi, sensor);
                        break;

                    case DeviceMeasurement.ProbeData.eProbeType.Radiation:
                        //Global radiation
                        AddValue(MeasurePointType.Light, probe.Humi, sensor);
                        break;
                }
            }

            // Relays and inputs are appended after all probes and do not depend on SensorName.
            AddRelais();
            AddDigitalInputs();
        }

        /// <summary>
        /// Adds a dew point for CalcType "Dp" or a frost point for "Fp", compared case-sensitively.
        /// Any other CalcType adds no calculated value. The temperature follows in every case.
        /// </summary>
        private void AddLdp(DeviceMeasurement.ProbeData probe, MeasureSensor sensor)
        {
            if (probe.CalcType == "Dp")
            {
                AddValue(MeasurePointType.DewPoint, probe.Calc, sensor);
            }
            else if (probe.CalcType == "Fp")
            {
                AddValue(MeasurePointType.FrostPoint, probe.Calc, sensor);
            }

            AddTemp(probe.Temp, probe.TempUnit, sensor);
        }

        private void AddHc2(DeviceMeasurement.ProbeData probe, MeasureSensor sensor)
        {
            // The check ignores case, so "aw" or "AW" stores the reading as water activity. An
            // empty or null unit falls back to relative humidity.
            if (!string.IsNullOrEmpty(probe.HumiUnit) && probe.HumiUnit.ToLower() == "aw")
            {
                AddValue(MeasurePointType.Aw, probe.Humi, sensor);
            }
            else
            {
                AddValue(MeasurePointType.Humi, probe.Humi, sensor);
            }

            AddTemp(probe.Temp, probe.TempUnit, sensor);
        }

        /// <summary>
        /// A null Relais list adds nothing. Each relay gets a sensor named after its description,
        /// with serial 0.
        /// </summary>
        private void AddRelais()
        {
            if (_RoMeasureData.Relais != null)
            {
                foreach (DeviceMeasurement.RelaisData relais in _RoMeasureData.Relais)
                {
                    MeasureSensor sensor = new MeasureSensor { SensorName = relais.Description, Serial = 0 };
                    AddValue(MeasurePointType.LogicOutput, relais.Value, sensor);
                }
            }
        }

        private void AddDigitalInputs()
        {
            if (_RoMeasureData.DigitalInputs != null)
            {
                foreach (DeviceMeasurement.DigitalInputData input in _RoMeasureData.DigitalInputs)
                {
                    MeasureSensor sensor = new MeasureSensor { SensorName = input.Description, Serial = 0 };
                    AddValue(MeasurePointType.LogicInput, input.Value, sensor);
                }
            }
        }

        /// <summary>
        /// Any capital F in the unit string marks Fahrenheit, which is converted to Celsius: 212
        /// becomes (212 - 32) / 1.8 = 100. Other units are stored unchanged. The unit must not be
        /// null, since Contains is called on it.
        /// </summary>
        private void AddTemp(float value, string unit, MeasureSensor sensor)
        {
            if (unit.Contains("F"))
            {
                value = (float)((value - 32) / 1.8);
            }

            AddValue(MeasurePointType.Temp, value, sensor);
        }

        private void AddValue(MeasurePointType type, float value, MeasureSensor sensor)
        {
            MeasureValues.Add(new MeasureValue
            {
                MeasurePointType = type,
                Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                Value = value,
                Sensor = sensor
            });

        }

        /// <summary>
        /// TryParse leaves 0 on failure, so a missing or non-numeric serial gives 0.
        /// </summary>
        private int ConvertInt(string value)
        {
            int result = 0;
            Int32.TryParse(value, out result);
            return result;
        }

        /// <summary>
        /// Public and static, so callers can use it without an instance. It packs the parts as
        /// major * 256 + minor after removing each 'V' and splitting on '.' or '-': "V3.7" gives
        /// 775, while null or a single part gives 0.
        /// </summary>
        public static int GetFirmwareVersion(string version)
        {

            int result = 0;
            if (!string.IsNullOrEmpty(version))
            {
                version = version.Replace("V", "");
                string[] versions = version.Split(new char[] { '.', '-' });
                if (versions.Length > 1)
                {
                    Int32.TryParse(versions[0], out int major);
                    Int32.TryParse(versions[1], out int minor);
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
