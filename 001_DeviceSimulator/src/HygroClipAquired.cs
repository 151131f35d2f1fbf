/*
 * Holds three parallel 100-entry tables of 16-bit values (raw, adjusted and temperature) and
 * converts them to and from the device's semicolon-separated text form. Read serializes the first
 * Count entries of whichever table ReadMode selects. Write picks the table from the start address
 * in the message, while address 1282 sets Count instead. The simulator sets ReadMode just before
 * each Read, based on the command it matched, so the mode is state shared between calls.
 */
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

public class HygroClipAquired : AquiredPoints
{
    public HygroClipAquired()
    {
        // Count must stay at or below 100, because Read walks the first Count entries of these
        // fixed-size tables.
        ReadMode = eReadMode.AdjValues;
        RawValues = new short[100];
        AdjValues = new ushort[100];
        TempValues = new short[100];
    }

    public string ReadCommand1 => "ERD 0;678;";

    public string ReadCommand2 => "ERD 0;878;";

    public string ReadCommand3 => "ERD 0;1078;";

    public bool AddressValid(int address)
    {
        return address is >= 678 and <= 1282;
    }

    public string Read()
    {
        var result = new System.Text.StringBuilder();
        if (ReadMode == eReadMode.RawValues)
        {
            for (int i = 0; i < Count; i++)
            {
                // Each value becomes two three-digit decimal byte fields in the host's byte order.
                // For example, 3500 on a little-endian host gives bytes 172 and 13, written as
                // "172;013;".
                var value = BitConverter.GetBytes(RawValues[i]);
                result.Append(value[0].ToString("D3")).Append(';');
                result.Append(value[1].ToString("D3")).Append(';');
            }
        }
        else if (ReadMode == eReadMode.AdjValues)
        {
            for (int i = 0; i < Count; i++)
            {
                var value = BitConverter.GetBytes(AdjValues[i]);
                result.Append(value[0].ToString("D3")).Append(';');
                result.Append(value[1].ToString("D3")).Append(';');
            }
        }
        else if (ReadMode == eReadMode.TempValues)
        {
            for (int i = 0; i < Count; i++)
            {
                var value = BitConverter.GetBytes(TempValues[i]);
                result.Append(value[0].ToString("D3")).Append(';');
                result.Append(value[1].ToString("D3")).Append(';');
            }
        }

        return result.ToString();
    }

    public void Write(string data)
    {
        string[] items = data.Split(";");
        int address = int.Parse(items[1]);
        // Address 1282 holds the single count byte. Other addresses are checked from the highest
        // block base downward, so each one falls into the block whose base is at or below it.
        if (address == 1282)
        {
            Count = byte.Parse(items[2]);
        }
        else if (address >= 1078)
        {
            var delta = 0;
            // Pairs of fields starting at index 2 are rebuilt into 16-bit values. The first table
            // index is half the byte offset from the block base, so address 882 starts at entry 2.
            for (int i = 2; i < items.Length - 2; i += 2)
            {
                byte[] buf = new byte[2];
                buf[0] = byte.Parse(items[i]);
                buf[1] = byte.Parse(items[i + 1]);
                TempValues[(address - 1078) / 2 + delta] = BitConverter.ToInt16(buf);
                delta++;
            }
        }
        else if (address >= 878)
        {
            var delta = 0;
            for (int i = 2; i < items.Length - 2; i += 2)
            {
                byte[] buf = new byte[2];
                buf[0] = byte.Parse(items[i]);
                buf[1] = byte.Parse(items[i + 1]);
                AdjValues[(address - 878) / 2 + delta] = BitConverter.ToUInt16(buf);
                delta++;
            }
        }
        else if (address >= 678)
        {
            var delta = 0;
            for (int i = 2; i < items.Length - 2; i += 2)
            {
                byte[] buf = new byte[2];
                buf[0] = byte.Parse(items[i]);
                buf[1] = byte.Parse(items[i + 1]);
                RawValues[(address - 678) / 2 + delta] = BitConverter.ToInt16(buf);
                delta++;
            }
        }
    }
}
