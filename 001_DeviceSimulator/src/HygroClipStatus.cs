/*
 * Holds status fields as strings that Read joins with ';'. SetAcquired overwrites the third field
 * with the acquired-point count.
 */
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

public class HygroClipStatus : DeviceStatusInfo
{

    public void SetAcquired(int value)
    {
        Data[2] = value.ToString();
    }

    public string Read()
    {
        var result = new System.Text.StringBuilder();
        foreach (var b in Data)
        {
            result.Append(b).Append(';');
        }

        return result.ToString();
    }
}
