/*
 * Converts a binary RMS measurement reply into measure values. DeSerialize hands the remaining
 * bytes to the wrapped device object. It then copies the object's serial and every value it
 * reports, each with its own type and flags, into MeasureValues under one sensor named at
 * construction. The read request is the single byte 0x01.
 */
using System.IO;
using System.Collections.Generic;

using AltaTix.Interfaces.Classes;

using wDevicePortable.Interfaces;
using wDevicePortable.Driver.Measurement;

namespace AltaTix.Device
{
    public class RmsDeviceMeasureAdapter<T> : MeasureDataBase where T : IDeserializeReadAnswer, IMeasurementData_Base
    {
        private T _WDeviceObject;
        private MeasureSensor _Sensor;

        public override object ReadObject { get => _WDeviceObject; }
        public override byte[] ReadCommand { get; }

        public RmsDeviceMeasureAdapter(T wDeviceObject, string sensorName)
        {
            _WDeviceObject = wDeviceObject;

            ReadCommand = [0x01];
            MeasureValues = new List<MeasureValue>();
            _Sensor = new MeasureSensor
            {
                SensorName = sensorName
            };
        }

        public override void DeSerialize(MemoryStream data)
        {
            byte[] rawData = data.ReadByteArray(data.Length - data.Position);
            _WDeviceObject.DeserializeReadAnswer(rawData);
            ConvertMeasureData();
        }

        private void ConvertMeasureData()
        {
            MeasureValues.Clear();

            // The object's serial is cast to int and stored both on the shared sensor and on the
            // adapter.
            int serial = (int)(_WDeviceObject.Serial);
            _Sensor.Serial = serial;
            Serial = serial;

            // Flags are taken from each value as reported rather than set to ok, and all values
            // share the same sensor instance.
            foreach (MeasurementValue VALUE in _WDeviceObject.Values)
            {
                MeasureValues.Add(new MeasureValue
                {
                    MeasurePointType = VALUE.ValueType,
                    Value = VALUE.Value,
                    Flag = (byte)VALUE.ValueFlags,
                    Sensor = _Sensor
                });
            }
        }
    }
}
