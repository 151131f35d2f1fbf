/*
 * Reads one HG2 controller measurement in four ASCII query parts. For each part the caller picks
 * it with SetReadPart, sends ReadCommand and passes the reply to DeSerialize. DeSerialize fills
 * Serial, the shared sensor's serial and MeasureValues. Part 0 starts a new MeasureValues list, so
 * the parts run in order 0 to 3 for one cycle's temperature and humidity to land in the same list.
 */
using System.Globalization;
using System.Text;
using AltaTix.Interfaces.Classes;
using AltaTix.Interfaces.Enums;

namespace AltaTix.Device;

public class HG2MeasurementData : MeasureDataBase
{
    private readonly string[] _ReadCommands = new string[]
    {
        "ControllerSerial?",
        "HC2Serial?",
        "TempRef?",
        "RHRef?",
    };

    /// <summary>
    /// One sensor object is shared by every value this instance creates, so setting its Serial in
    /// part 1 changes it for all earlier values as well.
    /// </summary>
    private MeasureSensor _Sensor = new()
    {
        SensorName = "HC2-A"
    };

    private int _ReadPartIndex = 0;


    public override byte[] ReadCommand => GetReadCommand();
    public override object ReadObject => MeasureValues;

    public override void SetReadPart(int index)
    {
        _ReadPartIndex = index;
    }

    public override int ReadPartsCount => _ReadCommands.Length;

    private byte[] GetReadCommand()
    {
        return Encoding.ASCII.GetBytes(_ReadCommands[_ReadPartIndex]);
    }

    public override void DeSerialize(MemoryStream data)
    {
        var s = Encoding.ASCII.GetString(data.ToArray());

        if (_ReadPartIndex == 0)
        {
            // int.Parse throws FormatException on a reply that is not an integer, and surrounding
            // whitespace is accepted.
            Serial = int.Parse(s);
            MeasureValues = new();
        }
        else if (_ReadPartIndex == 1)
        {
            _Sensor.Serial = int.Parse(s);
        }
        else if (_ReadPartIndex == 2)
        {
            MeasureValues.Add(new MeasureValue()
                { MeasurePointType = MeasurePointType.Temp, Value = ParseMeasureValue(s), Sensor = _Sensor });
}
        else if (_ReadPartIndex == 3)
        {
            MeasureValues.Add(new MeasureValue()
                { MeasurePointType = MeasurePointType.Humi, Value = ParseMeasureValue(s), Sensor = _Sensor });
        }
    }

    /// <summary>
    /// Returns NaN instead of throwing on a non-numeric reply, so a bad reading shows up as NaN in
    /// the value list.
    /// </summary>
    private float ParseMeasureValue(string data)
    {
        float result = float.NaN;
        if (!float.TryParse(data, NumberStyles.Float, CultureInfo.InvariantCulture, out result))
            result = float.NaN;
        return result;
    }
}
