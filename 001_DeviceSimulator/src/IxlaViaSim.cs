/*
 * Simulates a measuring device over TCP. StartListener accepts one client at a time on the
 * loopback address, decodes each received chunk as ASCII and passes it to ReceiveData. ReceiveData
 * tests command keywords in a fixed order and returns a brace-wrapped reply tagged with the bus
 * address. Reads are served from the memory-block objects, writes are routed by address, and
 * adjustment commands update the acquired tables and a humidity offset. With EnableRandom set,
 * measurements come from a seeded daily curve. Stop sets Abort and stops the listener so the
 * accept loop can end.
 */
using System.Net;
using System.Net.Sockets;
using System.Text;
using static IxlaVia.HygroClip;

namespace DeviceSimulator;

/// <summary>
/// Precomputes one value for each 10-second slot of a day (8640 slots) from a seed, so the same
/// serial always yields the same curve.
/// </summary>
public class RandomMeasureValue
{
    private float[] _RandomValues;

    public RandomMeasureValue(int serial)
    {
        Random rnd = new Random(serial);
        // The first half-day is a random walk that starts within ±0.5 and moves at most ±0.025 per
        // step.
        float[] tempGap = new float[12 * 60 * 6];
        var t = rnd.NextDouble() - 0.5;
        for (int i = 0; i <= (12 * 60 * 6) - 1; i++)
        {
            t += ((rnd.NextDouble() - 0.5) / 20);
            tempGap[i] = (float)t;
        }

        _RandomValues = new float[24 * 60 * 6];
        for (int i = 0; i <= (24 * 60 * 6) - 1; i++)
        {
            // Cosine baseline running from 17 at i=0 (cos is 1, giving 20-3) up to 23 at i=4320
            // (cos is -1, giving 20+3).
            float baseTemp = (float)(20 + Math.Cos((Math.PI * 2) * (i / (24.0 * 60 * 6))) * -3);
            // The second half replays the walk backwards so the day ends near where it started:
            // i=4320 uses walk index 4319, and i=8639 uses index 0.
            if (i < (12 * 60 * 6))
                _RandomValues[i] = baseTemp + tempGap[i];
            else
                _RandomValues[i] = baseTemp + tempGap[(12 * 60 * 6) - (i - ((12 * 60 * 6) - 1))];
        }
    }

    public float GetValue()
    {
        // The slot is seconds since midnight divided by 10, so 12:00:05 gives 43205/10 = 4320. The
        // clamp keeps the index within the last slot.
        int idx = (int)DateTime.Now.TimeOfDay.TotalSeconds / 10;
        if (idx > (24 * 60 * 6) - 1)
            idx = (24 * 60 * 6) - 1;

        return (_RandomValues[idx]);
    }
}

public class IxlaViaSim
{
    // bus address が無効の場合 92
    private const int BusAddressError = 92;
    /// <summary>
    /// 0x37 renders as "55" in replies.
    /// </summary>
    private byte _BusAddress = 0x37;
    /// <summary>
    /// Added to the random humidity. It is set by the calibrate action in Adjust and cleared by
    /// lock and by ResetHumiAdjust.
    /// </summary>
    public float _HumiOffset = 0;

    public string Name { get; set; } = "HC2ASim";
    public int Serial { get; set; } = 123456;
    public float Humi { get; set; } = 35.00f;
    public float Temp { get; set; } = 23.00f;
    public float Calc { get; set; } = 12.20f;
    public bool Abort { get; set; }
    public bool Running { get; set; }
    public int Port { get; set; } = 13000;
    public string Version { get; set; } = "V1.2-1";
    public bool EnableRandom { get; set; }
    public string BusAddressString => _BusAddress.ToString("00");
    private TcpListener? _Server;

    public HygroClipProperty DeviceProperty { get; set; }
    public HygroClipFactory DeviceFactory { get; set; }
    public HygroClipFda DeviceFda { get; set; }
    public HygroClipAquired DeviceAcquired { get; set; }
    public HygroClipStatus DeviceStatus { get; set; }
    private RandomMeasureValue? _Random;

    public IxlaViaSim()
    {
        DeviceProperty = new HygroClipProperty();
        DeviceFactory = new HygroClipFactory();
        DeviceFda = new HygroClipFda();
        DeviceAcquired = new HygroClipAquired();
        DeviceStatus = new HygroClipStatus();
    }

    private string ReceiveData(string rx)
    {
        string result;
        // Contains matches substrings, so order matters. The three acquired-table commands all
        // contain "ERD" and must be tested before the generic ERD branch that calls ReadPart.
        if (rx.Contains(DeviceProperty.ReadCommand))
        {
            // 装置パラメーターRead
            result = "{F" + BusAddressString + "erd " + DeviceProperty.Read() + "}\r";
        }
        else if (rx.Contains(DeviceFactory.ReadCommand))
        {
            // FACTORYメモリ読出し
            result = "{F" + BusAddressString + "erd " + DeviceFactory.Read() + "}\r";
        }
        else if (rx.Contains(DeviceFda.ReadCommand))
        {
            // FDAメモリ読み出し
            result = "{F" + BusAddressString + "erd " + DeviceFda.Read() + "}\r";
        }
        else if (rx.Contains(DeviceAcquired.ReadCommand1))
        {
            // 補正点メモリ読み出し
            DeviceAcquired.ReadMode = AquiredPoints.eReadMode.RawValues;
            // ReadMode is set just before Read so the shared object serializes the table that the
            // command names.
            result = "{F" + BusAddressString + "erd " + DeviceAcquired.Read() + "}\r";
        }
        else if (rx.Contains(DeviceAcquired.ReadCommand2))
        {
            // 補正点メモリ読み出し
            DeviceAcquired.ReadMode = AquiredPoints.eReadMode.AdjValues;
            result = "{F" + BusAddressString + "erd " + DeviceAcquired.Read() + "}\r";
        }
        else if (rx.Contains(DeviceAcquired.ReadCommand3))
        {
            // 補正点メモリ読み出し
            DeviceAcquired.ReadMode = AquiredPoints.eReadMode.TempValues;
            result = "{F" + BusAddressString + "erd " + DeviceAcquired.Read() + "}\r";
        }
        else if (rx.Contains(DeviceStatus.ReadCommand))
        {
            // ステータス情報読み出し
            result = "{F" + BusAddressString + "rds " + DeviceStatus.Read() + "}\r";
        }
        else if (rx.Contains("HCA"))
        {
            // hcaコマンド
            result = Adjust(rx);
        }
        else if (rx.Contains("EWR"))
        {
            // メモリ書き込み
            result = ReceiveWriteCommand(rx);
        }
        else if (rx.Contains("RDD"))
        {
            // 測定値読み出し
            result = GetResultPrefix() + "rdd " + GetMeasureData() + "}\r";
        }
        else if (rx.Contains("TST"))
        {
            // 表示動作
            result = "{F" + BusAddressString + "tst OK}\r";
        }
        else if (rx.Contains("FLA"))
        {
            //フラッシング(？）
            result = "{F" + BusAddressString + "fla OK}\r";
        }
        else if (rx.Contains("ERD"))
        {
            // メモリ読み出し(ブロックの一部）
            result = "{F" + BusAddressString + "erd " + ReadPart(rx) + "}\r";
        }
        else if (rx.Contains("REN"))
        {
            // バスアドレス変更
            _BusAddress = ParseBusAddress(rx);
            // The reply already carries the new address. An unparseable value sets the address to
            // 92.
            result = "{F" + BusAddressString + "ren OK}\r";
        }
        else
        {
            // Any unrecognized command gets a generic error reply that carries the current
            // address.
            result = "{F" + BusAddressString + "xxx ERR}\r";
        }

        return result;
    }

    private string ReadPart(string rx)
    {
        string[] items = rx.Split(';');
        // Picks the block that contains the address, skips to the field at the address's offset
        // from the block base, and takes the requested count. For example, address 60 with count 4
        // returns parameter fields 8 to 11. An address outside these blocks yields at most two
        // zero fields.
        int address = int.Parse(items[1]);
        (int start, string data) block = DeviceProperty.AddressValid(address) ? (52, DeviceProperty.Read())
            : DeviceFda.AddressValid(address) ? (1698, DeviceFda.Read())
            : DeviceFactory.AddressValid(address) ? (0, DeviceFactory.Read()) : (address, "000;000;");
        return string.Concat(block.data.Split(';', StringSplitOptions.RemoveEmptyEntries)
            .Skip(address - block.start).Take(int.Parse(items[2])).Select(b => b + ";"));
    }

    private byte ParseBusAddress(string receiveString)
    {
        // Falls back to the error address when the field is missing or is not a number from 0 to
        // 255.
        byte busAddress = BusAddressError;
        string[] items = receiveString.Split(';');
        if (2 <= items.Length)
        {
            if (byte.TryParse(items[1], out var value))
            {
                busAddress = value;
            }
        }

        return busAddress;
    }

    private string GetResultPrefix()
    {
        // Only the measurement reply uses the factory ID character; the other replies use a fixed
        // 'F'.
        return "{" + DeviceFactory.IDChar + BusAddressString;
    }

    private string ReceiveWriteCommand(string rx)
    {
        // メモリ書き込み
        rx = rx.Remove(rx.Length - 2, 1); // the checksum character before CR is no data
        // The four address ranges don't overlap, so at most one branch matches. An unmatched
        // address gets the ERR reply without any memory changing.
        string[] items = rx.Split(';');
        int address = int.Parse(items[1]);
        if (DeviceProperty.AddressValid(address))
        {
            DeviceProperty.Write(rx);
        }
        else if (DeviceFda.AddressValid(address))
        {
            DeviceFda.Write(rx);
        }
        else if (DeviceAcquired.AddressValid(address))
        {
            DeviceAcquired.Write(rx);
            // Copies the new count into the status block so that status reads agree with the
            // acquired tables.
            DeviceStatus.SetAcquired(DeviceAcquired.Count);
        }
        else if (DeviceFactory.AddressValid(address))
        {
            DeviceFactory.Write(rx);
        }
        else
        {
            return "{F" + BusAddressString + "ewr ERR}\r";
        }

        return "{F" + BusAddressString + "ewr OK}\r";
    }

    private string GetMeasureData()
    {
        if (EnableRandom)
        {
            // Created once on first use and seeded with the serial at that moment. Changing Serial
            // later does not rebuild it.
            _Random ??= new RandomMeasureValue(Serial);
            Temp = _Random.GetValue();
            // Humidity and Calc are derived from temperature. For example, Temp 20.0 gives Humi
            // 32.0 plus the offset, and Calc 8.0.
            Humi = Temp + 12.0f + _HumiOffset;
            Calc = Temp - 12.0f;
        }

        // The invariant culture keeps '.' as the decimal separator whatever the host locale, so 35
        // formats as "35.00".
        return $"001;{Humi.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)};" +
               $"%rh;0;=;{Temp.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)};°C;" +
               $"0;=;Dp;{Calc.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)};°C;0;=;" +
               DeviceFactory.DeviceID + ";" +
               Version + ";" +
               Serial + ";" +
               Name + ";0;";
    }

    public void ResetHumiAdjust()
    {
        // Clears the acquired count, the adjust counter, the status copy and the offset together
        // so none of them is left stale.
        DeviceAcquired.Count = 0;
        DeviceFda.HumiAdjustCount = 0;
        DeviceStatus.SetAcquired(0);
        _HumiOffset = 0;
    }

    private string Adjust(string rx)
    {
        try
        {
            string[] items = rx.Split(';');
            // The fields are type, action and value. Only type 1 changes state; any other type,
            // and any parse failure, still gets the OK reply.
            int type = int.Parse(items[1]);
            int action = int.Parse(items[2]);
            float value = float.Parse(items[3]);
            if (type == 1)
            {
                // 湿度
                if (action == 0)
                {
                    // sync
                    DeviceAcquired.RawValues[DeviceAcquired.Count] = (short)(Humi * 100);
                    DeviceAcquired.TempValues[DeviceAcquired.Count] = (short)(Temp * 100);
                    DeviceAcquired.AdjValues[DeviceAcquired.Count] = (ushort)(value * 100);
                    // Each sync stores the current readings and the reference value, scaled by
                    // 100, at slot Count and then advances Count. For example, Humi 35.5 is stored
                    // as 3550.
                    DeviceAcquired.Count++;
                    // The status count is advanced from its own stored field, not from
                    // DeviceAcquired.Count.
                    DeviceStatus.SetAcquired(DeviceStatus.Aquired + 1);
                }
                else if (action == 1)
                {
                    // calibrate
                    DeviceAcquired.Count = 0;
                    DeviceStatus.SetAcquired(0);
                    // The offset uses only the first stored pair; for example, reference 4000 and
                    // raw 3550 give 4.5. Count is reset, but the table contents remain.
                    _HumiOffset = (float)(DeviceAcquired.AdjValues[0] - DeviceAcquired.RawValues[0]) / 100;
                    // Applies the offset immediately to the fixed humidity. When EnableRandom is
                    // set, GetMeasureData instead adds the offset each time it computes humidity.
                    Humi += _HumiOffset;
                }
                else if (action == 2)
                {
                    //lock
                    _HumiOffset = 0;
                }
                else if (action == 3)
                {
                    // reset
                    DeviceAcquired.Count = 0;
                    DeviceStatus.SetAcquired(0);
                }
            }
        }
        catch (Exception ex)
        {
        }

        return "{F" + BusAddressString + "hca OK}\r";
    }

    public void Stop()
    {
        // Abort must be set before the listener stops, so that the loop exits after the
        // interrupted accept instead of waiting again.
        Abort = true;
        if (_Server != null)
        {
            _Server.Stop();
        }
    }

    public void StartListener()
    {
        try
        {
            // Set the TcpListener on the loopback address.
            IPAddress address = IPAddress.Parse("127.0.0.1");

            // Bound to the loopback address only, so only local clients can connect on Port.
            _Server = new TcpListener(address, Port);

            // Start listening for client requests.
            _Server.Start();

            // Buffer for reading data
            Byte[] bytes = new Byte[2 * 1024];

            // Enter the listening loop.
            Running = true;
            // Serves one client at a time. The next accept waits until the current client closes
            // its side and Read returns 0.
            while (!Abort)
            {
                try
                {
                    Console.Write("Waiting for a connection... ");

                    // Perform a blocking call to accept requests.
                    TcpClient client = _Server.AcceptTcpClient();
                    Console.WriteLine("Connected!");
                    NetworkStream stream = client.GetStream();

                    // Loop to receive all the data sent by the client.
                    int size;
                    // Each chunk goes straight to ReceiveData, so every Read is expected to hold
                    // exactly one complete command.
                    while ((size = stream.Read(bytes, 0, bytes.Length)) != 0)
                    {
                        // Translate data bytes to a ASCII string.
                        string receiveString = System.Text.Encoding.ASCII.GetString(bytes, 0, size);
                        Console.Write("Sent: {0}", receiveString);

                        string sendString = ReceiveData(receiveString);
                        // Process the data sent by the client.

                        byte[] msg = System.Text.Encoding.UTF8.GetBytes(sendString);

                        // Send back a response.
                        stream.Write(msg, 0, msg.Length);
                        Console.WriteLine("Response: {0}", sendString);
                    }
                }
                catch (Exception ex)
                {
                    // An error ends only this client's session. The loop goes back to accepting
                    // unless Abort is set, and Stop makes a pending accept throw.
                    Console.WriteLine("SocketException: Connection aborted");
                }
            }
        }
        catch (Exception ex)
        {
            Console.WriteLine("SocketException: {0}", ex);
        }
        finally
        {
            if (_Server != null)
            {
                // Stops the listener however the loop exits, including when the initial Start
                // fails.
                _Server.Stop();
            }
        }
    }

}
