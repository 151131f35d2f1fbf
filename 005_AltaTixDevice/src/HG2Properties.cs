/*
 * Reads and writes four HG2 controller settings as ASCII commands: the temperature and humidity
 * setpoints and their control switches. Reading and writing keep separate part indexes.
 * SetReadPart picks the query sent by ReadCommand and the property that DeSerialize fills.
 * SetWritePart picks the command prefix in WriteCommand and the value text that Serialize
 * produces. Index n means the same setting in both command arrays.
 */
using System.ComponentModel;
using System.Globalization;
using System.Text;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Device;

public class HG2Properties : PropertyBase
{
    private readonly string[] _ReadCommands = new string[]
    {
        "TempSP?",
        "RHSP?",
        "TempControl?",
        "RHControl?",
    };
    private readonly string[] _WriteCommands = new string[]
    {
        "TempSP=",
        "RHSP=",
        "TempControl=",
        "RHControl="
    };
    private int _ReadPartIndex = 0;
    private int _WritePartIndex = 0;

    [Category("Temp")] public float TempSetpoint { get; set; }
    [Category("Humi")] public float HumiSetpoint { get; set; }
    [Category("Temp")] public bool TempControl { get; set; }
    [Category("Humi")] public bool HumiControl { get; set; }


    public override int ReadPartsCount => _ReadCommands.Length;

    public override byte[] ReadCommand
    {
        get { return GetReadCommand(); }
    }

    public override void SetReadPart(int index)
    {
        _ReadPartIndex = index;
    }

    private byte[] GetReadCommand()
    {
        return Encoding.ASCII.GetBytes(_ReadCommands[_ReadPartIndex]);
    }

    public override int WritePartsCount => _WriteCommands.Length;

    public override byte[] WriteCommand => GetWriteCommand();

    public override void SetWritePart(int index)
    {
        _WritePartIndex = index;
    }

    private byte[] GetWriteCommand()
    {
        return Encoding.ASCII.GetBytes(_WriteCommands[_WritePartIndex]);
    }

    public override void DeSerialize(MemoryStream data)
    {
        var s = Encoding.ASCII.GetString(data.ToArray());

        if (!string.IsNullOrEmpty(s))
        {
            // Only trailing carriage returns are removed here; the parsers below accept other
            // leading or trailing whitespace themselves.
            s = s.TrimEnd('\r');
        }

        if (_ReadPartIndex == 0)
        {
            TempSetpoint = ParseFloat(s);
        }
        else if (_ReadPartIndex == 1)
        {
            HumiSetpoint = ParseFloat(s);
        }
        else if (_ReadPartIndex == 2)
        {
            TempControl = ParseBool(s);
        }
        else if (_ReadPartIndex == 3)
        {
            HumiControl = ParseBool(s);
        }
    }

    public override void Serialize(MemoryStream data)
    {
        // Only the value text is written, with no command name; an index outside 0 to 3 leaves it
        // empty and writes zero bytes.
        var s = "";
        if (_WritePartIndex == 0)
        {
            // One decimal place in invariant culture, so 21.46 is sent as "21.5" whatever the
            // machine's decimal separator is.
            s = TempSetpoint.ToString("F1", CultureInfo.InvariantCulture);
        }
        else if (_WritePartIndex == 1)
        {
            s = HumiSetpoint.ToString("F1", CultureInfo.InvariantCulture);
        }
        else if (_WritePartIndex == 2)
        {
            s = TempControl ? "1" : "0";
        }
        else if (_WritePartIndex == 3)
        {
            s = HumiControl ? "1" : "0";
        }
        var b = Encoding.ASCII.GetBytes(s);
        data.Write(b);
    }
    private float ParseFloat(string data)
    {
        float result = float.NaN;
        if (!float.TryParse(data, NumberStyles.Float, CultureInfo.InvariantCulture, out result))
            result = float.NaN;
        return result;
    }
    private bool ParseBool(string data)
    {
        int result = 0;
        // A failed parse leaves 0, so any non-integer reply reads as false; "1" or "2" give true,
        // "0" or "-1" give false.
        int.TryParse(data, out result);
        return result > 0;
    }
}
