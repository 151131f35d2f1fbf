/*
 * Simulates the parameter block at addresses 52 to 207. Data is rendered as three-digit decimal
 * fields, and incoming bytes are written at their offset from base 52.
 */
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

public class HygroClipProperty : DeviceProperties
{
    public bool AddressValid(int address)
    {
        return address is >= 52 and <= 207;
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
        // For example, address 60 maps to Data[8].
        int address = int.Parse(items[1]) - 52; 
        for (int i = 2; i < items.Length - 1; i++)
        {
            Data[i - 2 + address] = byte.Parse(items[i]);
        }
    }
}
