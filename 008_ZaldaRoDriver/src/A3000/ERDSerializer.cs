/*
 * Converts between a raw byte buffer and the properties of an object that carry an ERDAttribute.
 * Each attribute's Address and Length mark a slice of the buffer, and its concrete attribute type
 * chooses how those bytes are decoded or encoded. TakeData walks the object's properties, cuts
 * each marked slice out of the buffer and lets GetValue turn it into a typed value for the
 * property. PutData does the reverse through GetBytes and writes the encoded bytes back into the
 * caller's buffer at the same offset, changing it in place. GetSlotBytes is a separate helper that
 * puts encoded text into a zero-filled slot of fixed size.
 */
using System;
using System.Linq;
using System.Text;
using ZaldaRo.Driver.Attributes;
using System.Reflection;

namespace ZaldaRo.Driver.A3000
{
    public static class ERDSerializer
    {
        /// <summary>
        /// Fills every property of ro that has an ERDAttribute from data. Address is an offset into
        /// data, not a device address, so data must already hold the whole block that the offsets
        /// refer to. Properties without the attribute are left untouched.
        /// </summary>
        public static void TakeData(object ro, byte[] data)
        {
            PropertyInfo[] props = ro.GetType().GetRuntimeProperties().ToArray();
            foreach (var pi in props)
            {
                var attr = pi.GetCustomAttribute<ERDAttribute>();
                if (attr != null)
                {
                    int addr = attr.Address;
                    int length = attr.Length;
                    // Each field gets its own copy of Length bytes, so GetValue always reads from
                    // index 0 whatever the field's offset.
                    byte[] ba = new byte[length];
                    Array.Copy(data, addr, ba, 0, length);
                    object value = GetValue(pi, attr, ba);
                    pi.SetValue(ro, value);
                }
            }
        }

        /// <summary>
        /// Decodes one field's bytes according to the attribute's concrete type. The tests run in
        /// the order written and the first match decides the encoding. Multi-byte numbers use
        /// BitConverter, which reads in the machine's byte order. Any exception during decoding is
        /// caught and the method returns null.
        /// </summary>
        private static object GetValue(PropertyInfo pi, ERDAttribute attr, byte[] data)
        {
            try
            {
                if (attr is ERDBit)
                {
                    var _attr = attr as ERDBit;
                    // Tests a single bit of the first byte; for example, with Index 2 and a byte
                    // of 0x05, 0x05 & 0x04 is nonzero, so the result is true.
                    return ((data[0] & (1 << _attr.Index)) != 0);
                }
                if (attr is ERDByte)
                {
                    return data[0];
                }
                if (attr is ERDChar)
                {
                    return (char)data[0];
                }
                if (attr is ERDString)
                {
                    // Decodes the whole slice as UTF-8 and strips leading and trailing white
                    // space, which removes the space padding that GetBytes adds on write.
                    return UTF8Encoding.UTF8.GetString(data, 0, data.Length).Trim();
                }
                if (attr is ERDFloat)
                {
                    return BitConverter.ToSingle(data, 0);
                }
                if(attr is ERDShort)
                {
                    return BitConverter.ToInt16(data, 0);
                }
                if (attr is ERDUShort)
                {
                    return BitConverter.ToUInt16(data, 0);
                }
                if (attr is ERDInt)
                {
                    return BitConverter.ToInt32(data, 0);
                }
                if(attr is ERDUInt)
                {
                    return BitConverter.ToUInt32(data, 0);
                }
                if(attr is ERDEnum)
                {
                    // Only one byte is read for an enum: it is converted to the enum's underlying
                    // type and checked against the defined members.
                    object _v = Convert.ChangeType(data[0], Enum.GetUnderlyingType(pi.PropertyType));
                    if (Enum.IsDefined(pi.PropertyType, _v))
                    {
                        return Enum.Parse(pi.PropertyType, _v.ToString());
                    }
                    else
                    {
                        // A byte value that matches no member gives the enum's default, the zero
                        // value, instead of an undefined enum value.
                        return Activator.CreateInstance(pi.PropertyType);
                    }
                }
                if(attr is ERDTimeSpanUInt16)
                {
                    // Two bytes hold a whole number of seconds, so durations up to 65535 seconds
                    // can be stored.
                    return TimeSpan.FromSeconds(BitConverter.ToUInt16(data, 0));
                }
                if(attr is ERDDateTimeUInt32_2000)
                {
                    uint _uv = BitConverter.ToUInt32(data, 0);
                    return ERDDateTimeUInt32_2000.BASE_TIME.AddSeconds(_uv);
                }
                if (attr is ERDDateTimeUInt32_2000_5S)
                {
                    uint _uv = BitConverter.ToUInt32(data, 0);
                    // The stored count is in five-second steps from the same base time as
                    // ERDDateTimeUInt32_2000; for example, a raw value of 12 means 60 seconds
                    // after BASE_TIME.
                    return ERDDateTimeUInt32_2000.BASE_TIME.AddSeconds(_uv * 5);
                }
                if (attr is ERDDateTimeUInt32_2007)
                {
                    uint _uv = BitConverter.ToUInt32(data, 0);
                    return ERDDateTimeUInt32_2007.BASE_TIME.AddSeconds(_uv);
                }
                if (attr is ERDDateTimeUInt32_2007_5S)
                {
                    uint _uv = BitConverter.ToUInt32(data, 0);
                    return ERDDateTimeUInt32_2007.BASE_TIME.AddSeconds(_uv * 5);
                }
                if (attr is ERDDateTimeUInt16_2000_MIN)
                {
                    ushort _uv = BitConverter.ToUInt16(data, 0);
                    // Two bytes count whole minutes from this attribute's own BASE_TIME.
                    return ERDDateTimeUInt16_2000_MIN.BASE_TIME.AddMinutes(_uv);
                }
                if(attr is ERDIPAddress)
                {
                    return new wDevicePortable.Model.IPAddress(data);
                }
                if(attr is ERDPhysicalAddress)
                {
                    return new wDevicePortable.Model.PhysicalAddress(data);
                }
                if(attr is ERDUShortColor)
                {
                    ushort d = BitConverter.ToUInt16(data, 0);
                    // Unpacks 5-6-5 packed color bits into 8-bit channels with their low bits
                    // zero. For example, 0xFFFF gives r = 0xF800 >> 8 = 248, g = 0x07E0 >> 3 = 252
                    // and b = 0x1F << 3 = 248.
                    int r = (d & (31 << 11)) >> 8;
                    int g = (d & (63 << 5)) >> 3;
                    int b = (d & (31 << 0)) << 3;
                    return wDevicePortable.Model.Color.FromArgb((byte)r, (byte)g, (byte)b);
                }
                if(attr is ERDSerialString)
                {
                    return UTF8Encoding.UTF8.GetString(data, 0, data.Length).Trim();

                }
                if(attr is ERDShortAsFloatFact10)
                {
                    // A signed fixed-point value in tenths; for example, a raw 25 becomes 2.5f.
                    return BitConverter.ToInt16(data, 0) / 10.0f;
                }
                if(  attr is ERDShortAsFloatFact100)
                {
                    return BitConverter.ToInt16(data, 0) / 100.0f;
                }
                if(  attr is ERDByteAsFloatFact10)
                {
                    // An unsigned byte in tenths, so the range is 0 to 25.5.
                    return data[0] / 10.0f;
                }
                if (attr is ERDByteAsFloatFact20)
                {
                    // An unsigned byte in twentieths; for example, a raw 50 becomes 2.5f.
                    return data[0] / 20.0f;
                }

                // Reached when the attribute matches none of the kinds above; the property then
                // receives null.
                System.Diagnostics.Debugger.Break();
                return null;
            }
            catch(Exception)
            {
                if (System.Diagnostics.Debugger.IsAttached)
                    System.Diagnostics.Debugger.Break();

                return null;
            }
        }

        /// <summary>
        /// Writes every ERD-marked property of wo into data at its Address, overwriting exactly
        /// Length bytes per field. Bytes that no attribute covers keep whatever data held before
        /// the call.
        /// </summary>
        public static void PutData(object wo, byte[] data)
        {
            PropertyInfo[] props = wo.GetType().GetRuntimeProperties().ToArray();
            foreach (var pi in props)
            {
                var attr = pi.GetCustomAttribute<ERDAttribute>();
                if (attr != null)
                {
                    object value = pi.GetValue(wo);

                    int addr = attr.Address;
                    int length = attr.Length;
                    // The field's current bytes are copied out first so that GetBytes can change
                    // single bits (ERDBit) and keep the other bits of the same byte.
                    byte[] ba = new byte[length];
                    Array.Copy(data, addr, ba, 0, length);
                    byte[] newData = GetBytes(attr, value, ba);
                    // Only Length bytes are copied back, so the array from GetBytes must hold at
                    // least that many. Longer results, for example a longer UTF-8 string, are cut
                    // to Length.
                    Array.Copy(newData, 0, data, addr, length);
                }
            }
        }

        /// <summary>
        /// Encodes one property value into bytes for its field. currentData is the field's existing
        /// content, and only the bit case uses it. The order of the tests and the catch-all that
        /// returns null mirror GetValue.
        /// </summary>
        private static byte[] GetBytes(ERDAttribute attr, object value, byte[] currentData)
        {
            try
            {
                if (attr is ERDBit)
                {
                    var _attr = attr as ERDBit;
                    if (Convert.ToBoolean(value))
                    {
                        // Sets bit Index and leaves the other bits; for example, 0x01 with Index 3
                        // becomes 0x09.
                        currentData[0] = Convert.ToByte(currentData[0] | (1 << _attr.Index));
                    }
                    else
                    {
                        // Clears bit Index and leaves the other bits; for example, 0x0F with Index
                        // 0 becomes 0x0E.
                        currentData[0] = Convert.ToByte(currentData[0] & ( ~ (1 << _attr.Index)));
                    }
                    return currentData;
                }
                if (attr is ERDByte)
                {
                    return new byte[] { (byte)value };
                }
                if (attr is ERDChar)
                {
                    return new byte[] { Convert.ToByte(value) };
                }
                if (attr is ERDString)
                {
                    // A null string is written as all spaces: it is padded on the right to Length
                    // characters and then cut to Length.
                    value = value ?? "";
                    string s = value.ToString();

                    s = s.PadRight(attr.Length);
                    s = s.Substring(0, attr.Length);
                    return UTF8Encoding.UTF8.GetBytes(s);
                }
                if (attr is ERDFloat)
                {
                    return BitConverter.GetBytes((float)value);
                }
                if (attr is ERDShort)
                {
                    return BitConverter.GetBytes((short)value);
                }
                if (attr is ERDUShort)
                {
                    return BitConverter.GetBytes((ushort)value);
                }
                if (attr is ERDInt)
                {
                    return BitConverter.GetBytes((int)value);
                }
                if (attr is ERDUInt)
                {
                    return BitConverter.GetBytes((uint)value);
                }
                if (attr is ERDEnum)
                {
                    // Convert.ToByte takes the enum's numeric value, the counterpart of the
                    // one-byte read in GetValue.
                    return new byte[] { Convert.ToByte(value) };
                }
                if (attr is ERDTimeSpanUInt16)
                {
                    // TotalSeconds is rounded to the nearest whole second by Convert.ToUInt16.
                    return BitConverter.GetBytes( Convert.ToUInt16( ((TimeSpan)value).TotalSeconds));
                }
                if (attr is ERDDateTimeUInt32_2000)
                {
                    double _v = ((DateTime)value - ERDDateTimeUInt32_2000.BASE_TIME).TotalSeconds;
                    // Seconds since the base are clamped to the uint range before conversion, so
                    // dates before BASE_TIME are written as 0.
                    return BitConverter.GetBytes(Convert.ToUInt32(Math.Max(Math.Min(_v, uint.MaxValue), 0)));
                }
                if (attr is ERDDateTimeUInt32_2000_5S)
                {
                    // Divides by 5 to get five-second steps, and Convert.ToUInt32 rounds to the
                    // nearest step; for example, 7 seconds gives 1.4, which is written as 1.
                    double _v = ((DateTime)value - ERDDateTimeUInt32_2000.BASE_TIME).TotalSeconds / 5;
                    return BitConverter.GetBytes(Convert.ToUInt32(Math.Max(Math.Min(_v, uint.MaxValue), 0)));
                }
                if (attr is ERDDateTimeUInt32_2007)
                {
                    double _v = ((DateTime)value - ERDDateTimeUInt32_2007.BASE_TIME).TotalSeconds;
                    return BitConverter.GetBytes(Convert.ToUInt32(Math.Max(Math.Min(_v, uint.MaxValue), 0)));
                }
                if (attr is ERDDateTimeUInt32_2007_5S)
                {
                    double _v = ((DateTime)value - ERDDateTimeUInt32_2007.BASE_TIME).TotalSeconds / 5;
                    return BitConverter.GetBytes(Convert.ToUInt32(Math.Max(Math.Min(_v, uint.MaxValue), 0)));
                }
                if (attr is ERDDateTimeUInt16_2000_MIN)
                {
                    double _v = ((DateTime)value - ERDDateTimeUInt16_2000_MIN.BASE_TIME).TotalMinutes;

                    // Minutes are clamped to the ushort range, so dates before BASE_TIME are
                    // written as 0 and dates beyond the range are written as 65535.
                    _v = Math.Max(Math.Min(_v, ushort.MaxValue), 0);
                    return BitConverter.GetBytes(Convert.ToUInt16(_v));
                }
                if (attr is ERDIPAddress)
                {
                    return ((wDevicePortable.Model.IPAddress)value).GetAddressBytes();
                }
                if(attr is ERDPhysicalAddress)
                {
                    return ((wDevicePortable.Model.PhysicalAddress)value).GetAddressBytes();
                }
                if(attr is ERDUShortColor)
                {
                    var c = (wDevicePortable.Model.Color)value;
                    ushort r = c.R;
                    ushort g = c.G;
                    ushort b = c.B;
                    // Packs the top 5, 6 and 5 bits of red, green and blue into one ushort; for
                    // example, (248, 252, 248) gives 0xF800 + 0x07E0 + 0x001F = 0xFFFF.
                    return BitConverter.GetBytes( (ushort)( 0 + 
                        ((r << 8) & (31 << 11)) + 
                        ((g << 3) & (63 << 5)) + 
                        ((b >> 3) & (31 << 0))  
                        ) );
                }
                if (attr is ERDSerialString)
                {
                    value = value ?? "";
                    string s = value.ToString();
                    int v = 0;
                    // A numeric string is normalized first, so "0042" becomes "42" before padding.
                    if( int.TryParse( s, out v ) )
                    {
                        s = v.ToString();
                    }
                    // Zeros are added on the left up to Length, and the string is cut to Length
                    // from its start; for example, with Length 8, "123" becomes "00000123".
                    s = s.PadLeft(attr.Length, '0');
                    s = s.Substring(0, attr.Length);
                    return UTF8Encoding.UTF8.GetBytes(s);
                }
                if (attr is ERDShortAsFloatFact10)
                {
                    // Convert.ToInt16 rounds the scaled value to the nearest integer; for example,
                    // 2.5f becomes 25.
                    return BitConverter.GetBytes(Convert.ToInt16((float)value * 10.0f));
                }
                if (attr is ERDShortAsFloatFact100)
                {
                    return BitConverter.GetBytes(Convert.ToInt16((float)value * 100.0f));
                }
                if (attr is ERDByteAsFloatFact10)
                {
                    float v = (float)value;
                    // The scaled value is capped at 255 on the high side, so 30.0f with factor 10
                    // is written as 255.
                    return new byte[] { Convert.ToByte(Math.Min(v * 10, 255)) };
                }
                if (attr is ERDByteAsFloatFact20)
                {
                    float v = (float)value;
                    return new byte[] { Convert.ToByte(Math.Min(v * 20, 255)) };
                }

                System.Diagnostics.Debugger.Break();

                return null;
            }
            catch (Exception)
            {
                if (System.Diagnostics.Debugger.IsAttached)
                    System.Diagnostics.Debugger.Break();

                return null;
            }
        }

        /// <summary>
        /// The text's UTF-8 bytes in a slot of fixed length: cut before a character that does not fit whole, padded with zeros.
        /// </summary>
        public static byte[] GetSlotBytes(Encoding encoding, string text, int length)
        {
            // Bytes past the text stay zero, which pads the slot.
            byte[] slot = new byte[length];
            byte[] bytes = encoding.GetBytes(text);
            int count = Math.Min(bytes.Length, length);
            // A byte whose top two bits are 10 is a UTF-8 continuation byte. While the cut would
            // fall on one, the cut moves back so no character is split; for example, "é" (C3 A9)
            // in a one-byte slot keeps nothing and the slot stays a single zero.
            while (count > 0 && count < bytes.Length && (bytes[count] & 0xC0) == 0x80)
            {
                count--;
            }
            Array.Copy(bytes, slot, count);
            return slot;
        }
    }
}
