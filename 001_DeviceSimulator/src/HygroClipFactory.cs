/*
 * Simulates the factory memory block at addresses 0 to 51. The constructor fixes its identity
 * fields, Read renders Data as three-digit decimal fields, and Write patches Data in place.
 */
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

public class HygroClipFactory : DeviceMFG
{

    public HygroClipFactory()
    {
        IDChar = 'F';
        DeviceID = 0x13;
        AnalogOut1 = true;
        AnalogOut2 = true;
        FixedValues = true;
        HumiMeasure = true;
        TempMeasure = true;
    }

    public bool AddressValid(int address)
    {
        return address is >= 0 and <= 51;
    }

    public string Read()
    {
        var result = new System.Text.StringBuilder();
        foreach (var b in Data)
        {
            result.Append(b.ToString("D3")).Append(';');
        }

        return result.ToString();
    }

    public void Write(string data)
    {
        string[] items = data.Split(";");
        int address = int.Parse(items[1]);
        for (int i = 2; i < items.Length - 1; i++)
        {
            // Field i lands at address plus i minus 2, because fields 0 and 1 hold the command and
            // the address. The last split field is skipped.
            Data[i - 2 + address] = byte.Parse(items[i]);
        }
    }
}
