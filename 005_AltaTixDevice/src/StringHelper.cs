/*
 * Converts between bytes, bits and text for display: hex strings, bit strings, and spacing helpers
 * that are independent and share no state.
 */
using System.Collections;
using System.Text;

namespace AltaTix.Device
{
    public static class StringHelper
    {
        /// <summary>
        /// Bits as '0'/'1' characters, bit 0 first.
        /// </summary>
        public static string BitArrayToString(BitArray bits)
        {
            var sb = new StringBuilder(bits.Length);
            foreach (bool bit in bits)
            {
                sb.Append(bit ? '1' : '0');
            }

            return sb.ToString();
        }

        /// <summary>
        /// Upper-case hex with no separators: {0x0A, 0x1B} gives "0A1B".
        /// </summary>
        public static string ByteArrayToString(byte[] data) => Convert.ToHexString(data);

        /// <summary>
        /// A space after every two characters: "0A1B2C" gives "0A 1B 2C".
        /// </summary>
        public static string InsertWhitespace(string text) =>
            string.Join(" ", Enumerable.Range(0, (text.Length + 1) / 2).Select(i => text.Substring(i * 2, Math.Min(2, text.Length - i * 2))));

        public static string RemoveWhitespace(string text) => string.Concat(text.Where(c => !char.IsWhiteSpace(c)));

        /// <summary>
        /// Throws FormatException on an odd length or any non-hex character, so spaced text needs
        /// RemoveWhitespace first.
        /// </summary>
        public static byte[] HexStringToByteArray(string hex) => Convert.FromHexString(hex);
    }
}
