/*
 * Turns an HF1 measurement reply into two measure values, temperature and humidity, both tied to
 * one sensor named at construction. DeSerialize lets the wrapped object parse the stream, then
 * rebuilds MeasureValues from its Temp and Humi fields, so the list reflects the latest reply.
 */
using System.IO;
using System.Collections.Generic;

using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Classes;

using AzDevice.HF1;

namespace AltaTix.Device
{
    public class HF1DeviceMeasureAdapter<T> : MeasureDataBase where T : HF1MeasureData
    {
        private T _AzMeasureData;
        private MeasureSensor _Sensor;

        public override object ReadObject { get => _AzMeasureData; }
        public override byte[] ReadCommand { get; }

        public HF1DeviceMeasureAdapter(T azDeviceObject, string sensorName)
        {
            _AzMeasureData = azDeviceObject;

            // Taken once from the wrapped object. The property has no setter, so later changes to
            // the object's command are not seen here.
            ReadCommand = azDeviceObject.ReadCommand;
            MeasureValues = new List<MeasureValue>();
            _Sensor = new MeasureSensor
            {
                SensorName = sensorName
            };
        }

        public override void DeSerialize(MemoryStream data)
        {
            _AzMeasureData.DeSerialize(data);
            ConvertMeasureData();
        }

        private void ConvertMeasureData()
        {
            // The device serial is not read from the reply; both the adapter and its sensor get 0.
            Serial = 0;

            _Sensor.Serial = Serial;

            // Clearing first keeps repeated reads from piling up old values.
            MeasureValues.Clear();
            MeasureValues.Add(new MeasureValue
            {
                MeasurePointType = MeasurePointType.Temp,
                Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                Value = _AzMeasureData.Temp,
                Sensor = _Sensor
            });

            MeasureValues.Add(new MeasureValue
            {
                MeasurePointType = MeasurePointType.Humi,
                Flag = (byte)AltaTix.Interfaces.Classes.ValueFlags.ok,
                Value = _AzMeasureData.Humi,
                Sensor = _Sensor
            });
        }

        /// <summary>
        /// Writes nothing, so no parameters follow the read command.
        /// </summary>
        public override void SerializeReadParameter(MemoryStream ms)
        {
        }

        public void SetPartIndex(int index)
        {
        }
    }
}
