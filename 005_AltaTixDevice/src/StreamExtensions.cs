using System.Net;
using System.Text;

namespace AltaTix.Device
{
    /// <summary>
    /// Reading and writing the fields of device records: numbers little-endian, Modbus words
    /// big-endian, dates as seconds since 2000-01-01 in a uint, text as fixed-length bytes.
    /// </summary>
    public static class StreamExtensions
    {
        public static byte ReadBYTE(this Stream stream) => (byte)stream.ReadByte();

        public static byte[] ReadByteArray(this Stream stream, long count)
        {
            var buffer = new byte[count];
            stream.ReadExactly(buffer);
            return buffer;
        }

        public static bool ReadBool(this Stream stream) => stream.ReadBYTE() != 0;
        public static short ReadShort(this Stream stream) => BitConverter.ToInt16(stream.ReadByteArray(2));
        public static ushort ReadUShort(this Stream stream) => BitConverter.ToUInt16(stream.ReadByteArray(2));
        public static int ReadInt(this Stream stream) => BitConverter.ToInt32(stream.ReadByteArray(4));
        public static uint ReadUInt(this Stream stream) => BitConverter.ToUInt32(stream.ReadByteArray(4));
        public static ulong ReadULong(this Stream stream) => BitConverter.ToUInt64(stream.ReadByteArray(8));
        public static float ReadFloat(this Stream stream) => BitConverter.ToSingle(stream.ReadByteArray(4));
        public static ushort ReadModbusWord(this Stream stream) => (ushort)((stream.ReadBYTE() << 8) | stream.ReadBYTE());
        public static DateTime ReadDateTime(this Stream stream) => DateTimeExtensions.FromUIntBytes(stream.ReadByteArray(4));
        public static IPAddress ReadIP(this Stream stream) => new(stream.ReadByteArray(4));

        /// <summary>
        /// Text of length bytes (UTF-8); the zero bytes that pad a fixed-length field are dropped.
        /// </summary>
        public static string ReadString(this Stream stream, int length) =>
            Encoding.UTF8.GetString(stream.ReadByteArray(length)).TrimEnd('\0');

        public static void Write(this Stream stream, byte value) => stream.WriteByte(value);
        public static void Write(this Stream stream, char value) => stream.WriteByte((byte)value);
        public static void Write(this Stream stream, bool value) => stream.WriteByte(value ? (byte)1 : (byte)0);
        public static void Write(this Stream stream, ushort value) => stream.Write(BitConverter.GetBytes(value));
        public static void Write(this Stream stream, uint value) => stream.Write(BitConverter.GetBytes(value));
        public static void Write(this Stream stream, ulong value) => stream.Write(BitConverter.GetBytes(value));
        public static void Write(this Stream stream, float value) => stream.Write(BitConverter.GetBytes(value));
        public static void Write(this Stream stream, DateTime value) => stream.Write(DateTimeExtensions.ToUInt(value));
        public static void Write(this Stream stream, IPAddress value) => stream.Write(value.GetAddressBytes());

        public static void WriteModbus(this Stream stream, ushort value)
        {
            stream.WriteByte((byte)(value >> 8));
            stream.WriteByte((byte)value);
        }

        /// <summary>
        /// Text as exactly fixedLength bytes (UTF-8 unless another encoding is given): cut, or padded
        /// with zero bytes.
        /// </summary>
        public static void Write(this Stream stream, string text, int fixedLength, Encoding? encoding = null)
        {
            var buffer = new byte[fixedLength];
            var bytes = (encoding ?? Encoding.UTF8).GetBytes(text ?? "");
            Array.Copy(bytes, buffer, Math.Min(bytes.Length, fixedLength));
            stream.Write(buffer);
        }

        /// <summary>
        /// True when any bit of mask (1, 2, 4, … 128) is set in value.
        /// </summary>
        public static bool Bit(this byte value, int mask) => (value & mask) != 0;
    }

    public static class DateTimeExtensions
    {
        private static readonly DateTime Epoch = new(2000, 1, 1);

        /// <summary>
        /// Date from four bytes holding the seconds since 2000-01-01 (little-endian).
        /// </summary>
        public static DateTime FromUIntBytes(byte[] data) => Epoch.AddSeconds(BitConverter.ToUInt32(data, 0));

        public static uint ToUInt(DateTime value) => value <= Epoch ? 0 : (uint)(value - Epoch).TotalSeconds;
    }

    public static class Ticks
    {
        /// <summary>
        /// True once more than timeoutMs have passed since startTicks (a value of Environment.TickCount).
        /// </summary>
        public static bool TimedOut(int startTicks, int timeoutMs) => unchecked(Environment.TickCount - startTicks) > timeoutMs;
    }
}
