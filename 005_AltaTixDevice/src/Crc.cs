namespace AltaTix.Device
{
    /// <summary>
    /// CRC-32/MPEG-2: polynomial 0x04C11DB7, initial value 0xFFFFFFFF, no reflection, no final XOR.
    /// </summary>
    public class Crc32
    {
        /// <summary>
        /// CRC of the first length entries of data, each holding one byte.
        /// </summary>
        public uint CRC32_MPEG_2(uint[] data, int length)
        {
            uint crc = 0xFFFFFFFF;
            for (int i = 0; i < length; i++)
            {
                crc ^= (data[i] & 0xFF) << 24;
                for (int bit = 0; bit < 8; bit++)
                {
                    crc = (crc & 0x80000000) != 0 ? (crc << 1) ^ 0x04C11DB7 : crc << 1;
                }
            }

            return crc;
        }
    }

    /// <summary>
    /// Modbus CRC-16: polynomial 0xA001 (reflected), initial value 0xFFFF, sent low byte first.
    /// </summary>
    public static class Crc16
    {
        /// <summary>
        /// CRC of the whole stream.
        /// </summary>
        public static ushort CalcCRC16(Stream data)
        {
            data.Position = 0;
            return CalcCRC16(data, 0xFFFF, (int)data.Length);
        }

        /// <summary>
        /// CRC of the next length bytes from the stream's position, continuing from seed.
        /// </summary>
        public static ushort CalcCRC16(Stream data, ushort seed, int length)
        {
            int crc = seed;
            for (int i = 0; i < length; i++)
            {
                crc ^= data.ReadByte();
                for (int bit = 0; bit < 8; bit++)
                {
                    crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xA001 : crc >> 1;
                }
            }

            return (ushort)crc;
        }

        /// <summary>
        /// Appends the CRC of the whole stream to its end.
        /// </summary>
        public static void AppendCRC16(Stream data)
        {
            var crc = CalcCRC16(data);
            data.Position = data.Length;
            data.WriteByte((byte)crc);
            data.WriteByte((byte)(crc >> 8));
        }
    }
}
