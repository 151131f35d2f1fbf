/*
 * Simulates the memory block at addresses 1698 to 1821. The constructor seeds the stored humidity
 * and temperature point lists, and Data is serialized as three-digit decimal fields.
 */
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

public class HygroClipFda : DeviceFDAInfo
{
    public HygroClipFda()
    {
        OriginalHumiDate = new DateTime(2022, 3, 30);
        OriginalHumiCount = 3;
        OriginalHumiPoints =
        [
            10,
            35,
            80,
            0, 0, 0, 0, 0, 0, 0
        ];
        OriginalTempDate = new DateTime(2022, 3, 29);
        OriginalTempCount = 1;
        OriginalTempPoints =
        [
            23,
            0
        ];
    }

    public bool AddressValid(int address)
    {
        return address is >= 1698 and <= 1821;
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
        // Subtracting the block base turns the bus address into a Data index. For example, address
        // 1700 writes its first byte to Data[2].
        int address = int.Parse(items[1]) - 1698;
        for (int i = 2; i < items.Length - 1; i++)
        {
            Data[i - 2 + address] = byte.Parse(items[i]);
        }
    }
}
