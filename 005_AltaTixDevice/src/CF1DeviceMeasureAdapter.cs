/*
 * Wraps a CF1 measure-data object so it can be read like any other measure data. The read command
 * is taken from the wrapped object when the adapter is constructed. DeSerialize lets the wrapped
 * object parse the reply, then rebuilds MeasureValues as three entries: Celsius temperature,
 * humidity and CO2. All three are tied to one sensor that carries the given name. No read
 * parameters are sent.
 */
using System.Collections.Generic;
using System.IO;
using AzDevice.CF1;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

/// <summary>
/// Der Adapter kann alle AzDevice messages mit dem generischen Device verwendet werden.
/// </summary>
/// <typeparam name="T"></typeparam>
public class CF1DeviceMeasureAdapter<T> : MeasureDataBase where T : CF1MeasureData
{
    private readonly T _AzMeasureData;
    /// <summary>
    /// One sensor instance is reused for every value and across reads, so values from earlier reads
    /// point to the same object.
    /// </summary>
    private MeasureSensor _Sensor;

    public override object ReadObject => _AzMeasureData;
    public override byte[] ReadCommand { get; }

    public CF1DeviceMeasureAdapter(T azDeviceObject, string sensorName)
    {
        _AzMeasureData = azDeviceObject;
        ReadCommand = azDeviceObject.ReadCommand;
        MeasureValues = new List<MeasureValue>();

        _Sensor = new MeasureSensor() { SensorName = sensorName };
    }

    public override void DeSerialize(MemoryStream data)
    {
        _AzMeasureData.DeSerialize(data);
        ConvertMeasureData();
    }

    private void ConvertMeasureData()
    {
        // The serial is reset to 0 on every read and copied into the shared sensor.
        Serial = 0;
        _Sensor.Serial = Serial;

        // Cleared first so repeated reads replace the three values instead of adding more.
        MeasureValues.Clear();

        MeasureValues.Add(new MeasureValue() { MeasurePointType = MeasurePointType.Temp, Flag = 0, Value = _AzMeasureData.TempCelsius, Sensor = _Sensor });
        MeasureValues.Add(new MeasureValue() { MeasurePointType = MeasurePointType.Humi, Flag = 0, Value = _AzMeasureData.Humi, Sensor = _Sensor });
        MeasureValues.Add(new MeasureValue() { MeasurePointType = MeasurePointType.CO2, Flag = 0, Value = _AzMeasureData.CO2, Sensor = _Sensor });
    }

    /// <summary>
    /// Empty, so the request carries only the command bytes.
    /// </summary>
    public override void SerializeReadParameter(MemoryStream ms)
    {
    }

    public void SetPartIndex(int index)
    {
    }
}
