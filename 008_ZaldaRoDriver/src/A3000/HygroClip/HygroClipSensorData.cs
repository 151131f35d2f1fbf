/*
 * Keeps a 1392-byte image of device memory that starts at address 0x100, and exposes typed views
 * over it: control registers, four calibration curves, some scalar settings, PT100 coefficients
 * and a signed table of 31 rows by 11 columns that CalcTK interpolates. SetData fills the image
 * from a semicolon-separated list of decimal bytes and then passes it to ERDSerializer. Every
 * array property decodes from the image on each get and encodes into it on each set. Data first
 * passes the image to ERDSerializer.PutData, then cuts the address ranges chosen by WriteMode into
 * lines of at most 26 bytes. Commands returns an array of the same length for each mode, so read
 * Data only after all property changes have been made.
 */
using ZaldaRo.Driver.Attributes;
using System;
using System.Text;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    /// <summary>
    /// XmlSerializer writes this type under the element name DeviceSensorData instead of the class
    /// name.
    /// </summary>
    [XmlRoot("DeviceSensorData")]
    public class HygroClipSensorData : IReadObject, IWriteObject
    {
        /// <summary>
        /// Device address of _Data[0]. Every buffer offset in this class is the device address
        /// minus START, so address 0x50F is offset 0x40F.
        /// </summary>
        private static readonly int START = 0x100;
        /// <summary>
        /// Buffer size: 1392 bytes, covering device addresses 0x100 up to but not including 0x670.
        /// </summary>
        private static readonly int LENGTH = 0x570;
        /// <summary>
        /// Number of bytes formatted into one write line. Every line count below is a range length
        /// divided by 26 and rounded up.
        /// </summary>
        private static readonly int LINELENGTH = 0x1A;

        /// <summary>
        /// PART1 starts at offset 0x0E (SensorTyp) and, by its length, runs to offset 0x402
        /// (AquireCount). It skips the 14 control-register bytes.
        /// </summary>
        private static readonly int PART1_ADDRESS = 0x10E;
        private static readonly int PART1_LENGTH = 0x3F5;
        private static readonly int PART1_OFFSET = PART1_ADDRESS - START;
        /// <summary>
        /// PART2 starts at offset 0x40F and runs to the end of the buffer: 12 bytes of PT100
        /// coefficients plus the 341-byte table, 353 bytes in all.
        /// </summary>
        private static readonly int PART2_ADDRESS = 0x50F;
        private static readonly int PART2_LENGTH = 0x161;
        private static readonly int PART2_OFFSET = PART2_ADDRESS - START;

        /// <summary>
        /// This range is exactly the table: offset 0x41B, 31 rows of 11 bytes (341 = 0x155), ending
        /// at LENGTH.
        /// </summary>
        private static readonly int TK_ONLY_ADDRESS = 0x51B;
        private static readonly int TK_ONLY_LENGTH = 0x155;
        private static readonly int TK_ONLY_OFFSET = TK_ONLY_ADDRESS - START;

        /// <summary>
        /// Offsets 0x10 to 0xDB: VersionDefaultValues, VersionTempKomp and the 101 DefaultValues
        /// shorts (2 + 202 = 204 = 0xCC bytes).
        /// </summary>
        private static readonly int DEFAULT_ADDRESS = 0x110;
        private static readonly int DEFAULT_LENGTH = 0xCC;
        private static readonly int DEFAULT_OFFSET = DEFAULT_ADDRESS - START;

        /// <summary>
        /// The first range is offsets 0 to 0x1A5: control registers, version bytes, DefaultValues
        /// and AdjustValues. The second starts at TempOffset (offset 0x3FE) and runs to the end.
        /// RawValues, NominalValues and TemperatureValues (offsets 0x1A6 to 0x3FD) lie in neither
        /// range.
        /// </summary>
        private static readonly int OHNE_ERFASSTE1_ADDRESS = 0x100;
        private static readonly int OHNE_ERFASSTE1_LENGTH = 0x1A6;
        private static readonly int OHNE_ERFASSTE1_OFFSET = OHNE_ERFASSTE1_ADDRESS - START;
        private static readonly int OHNE_ERFASSTE2_ADDRESS = 0x4FE;
        private static readonly int OHNE_ERFASSTE2_LENGTH = 0x172;
        private static readonly int OHNE_ERFASSTE2_OFFSET = OHNE_ERFASSTE2_ADDRESS - START;


        /// <summary>
        /// Chooses which address ranges Commands and Data emit. The constructor sets
        /// OHNE_GEW_UND_TRIM.
        /// </summary>
        public enum eWriteMode { OHNE_GEW_UND_TRIM, WRITE_ALL, WRITE_TK, WRITE_DEFAULT, OHNE_ERFASSTE_PUNKTE }

        /// <summary>
        /// The only backing store for the array properties. It is assigned only in the constructor,
        /// so its length stays LENGTH, which the offsets and bounds checks below rely on.
        /// </summary>
        private byte[] _Data;

        public HygroClipSensorData()
        {
            // A new buffer is all zeros, so every decoded value reads as 0 until SetData or a
            // setter writes it.
            _Data = new byte[LENGTH];
            WriteMode = eWriteMode.OHNE_GEW_UND_TRIM;
        }

        /// <summary>
        /// Gibt oder setzt den zu verwendenden Schreibmodus
        /// </summary>
        public eWriteMode WriteMode { get; set; }

        /// <summary>
        /// Seven 16-bit values at offsets 0 to 13, in the host byte order used by BitConverter. The
        /// getter builds a new array each time, so changing an element of the returned array does
        /// not change _Data; assign a whole array instead. The setter writes 0 for missing elements
        /// and ignores extra ones; a null value throws NullReferenceException. The other array
        /// properties follow the same rules.
        /// </summary>
        public ushort[] ControlRegister
        {
            get
            {
                var result = new ushort[7];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToUInt16(_Data, i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 7; i++)
                {
                    ushort val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, i * 2, 2);
                }
            }
        }

        /// <summary>
        /// The argument works out to offset 14, the first byte after the control registers. The
        /// next three attributes give offsets 15, 16 and 17. These are auto-properties, so this
        /// class's own code never reads or writes them in _Data.
        /// </summary>
        [ERDByte(0x100 + 14 - 0x100)]
        public byte SensorTyp { get; set; }

        [ERDByte(0x100 + 15 - 0x100)]
        public byte VersionTrimmData { get; set; }

        [ERDByte(0x100 + 16 - 0x100)]
        public byte VersionDefaultValues { get; set; }

        [ERDByte(0x100 + 17 - 0x100)]
        public byte VersionTempKomp { get; set; }

        /// <summary>
        /// Joins the four version bytes with dashes; for example the bytes 3, 1, 2, 4 give
        /// "3-1-2-4".
        /// </summary>
        public string Version
        {
            get
            {
                return $"{SensorTyp}-{VersionTrimmData}-{VersionDefaultValues}-{VersionTempKomp}";
            }
        }

        /// <summary>
        /// 101 signed shorts from offset 0x12 (address 0x112) to 0xDB, ending right where
        /// AdjustValues begins. CalcA1 reads each entry divided by 100.
        /// </summary>
        public short[] DefaultValues
        {
            get
            {
                var result = new short[101];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToInt16(_Data, 0x112 - 0x100 + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 101; i++)
                {
                    short val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x112 - 0x100 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// 101 signed shorts from offset 0xDC to 0x1A5. CalcA2 reads each entry divided by 100.
        /// </summary>
        public short[] AdjustValues
        {
            get
            {
                var result = new short[101];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToInt16(_Data, 0x1DC - 0x100 + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 101; i++)
                {
                    short val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x1DC - 0x100 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Offset 0x1A6 is the first byte after the last AdjustValues entry. Its 100 shorts run to
        /// offset 0x26D.
        /// </summary>
        public short[] RawValues
        {
            get
            {
                var result = new short[100];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToInt16(_Data, 0x1A6 + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 100; i++)
                {
                    short val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x1A6 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// Unsigned, unlike its neighbours. The 100 values fill offsets 0x26E to 0x335.
        /// </summary>
        public ushort[] NominalValues
        {
            get
            {
                var result = new ushort[100];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToUInt16(_Data, 0x26E + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 100; i++)
                {
                    ushort val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x26E + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// 100 shorts at offsets 0x336 to 0x3FD. The next byte, 0x3FE, is where TempOffset's
        /// attribute points.
        /// </summary>
        public short[] TemperatureValues
        {
            get
            {
                var result = new short[100];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToInt16(_Data, 0x336 + i * 2);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 100; i++)
                {
                    short val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x336 + i * 2, 2);
                }
            }
        }

        /// <summary>
        /// 0x4F8 - 0x100 + 6 = 0x3FE. Reading down: TempOffset fills 0x3FE to 0x401, the single
        /// byte AquireCount sits at 0x402, and the three 4-byte floats start at 0x403, 0x407 and
        /// 0x40B, ending at 0x40E, just before the PT100 coefficients.
        /// </summary>
        [ERDFloat(0x4F8 - 0x100 + 6)]
        public float TempOffset { get; set; }

        [ERDByte(0x4F8 - 0x100 + 10)]
        public Byte AquireCount { get; set; }

        [ERDFloat(0x4F8 - 0x100 + 11)]
        public float HumiImportance { get; set; }

        [ERDFloat(0x4F8 - 0x100 + 15)]
        public float TempImportance { get; set; }

        [ERDFloat(0x4F8 - 0x100 + 19)]
        public float ChipTempImportance { get; set; }

        /// <summary>
        /// Three 4-byte floats at offsets 0x40F to 0x41A. The table used by CalcTK starts right
        /// after them at 0x41B.
        /// </summary>
        public float[] PT100Koefficients
        {
            get
            {
                var result = new float[3];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = BitConverter.ToSingle(_Data, 0x50F - 0x100 + i * 4);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 3; i++)
                {
                    float val = 0;
                    if (value.Length > i)
                    {
                        val = value[i];
                    }
                    Array.Copy(BitConverter.GetBytes(val), 0, _Data, 0x50F - 0x100 + i * 4, 4);
                }
            }
        }

        /// <summary>
        /// Returns a new array on each call. Assigning it to PT100Koefficients writes the three
        /// values into _Data.
        /// </summary>
        public static float[] GetDefaultPT100Coefficients()
        {
            return new float[] { (float)3.9083e-03, (float)-5.775e-07, (float)-4.183e-12 };
        }

        /// <summary>
        /// Treats entry i of DefaultValues as the point (x = i - c, c), where c = DefaultValues[i]
        /// / 100. It finds the first segment whose right end reaches h0 and interpolates c there.
        /// Example: entries 0 and 20 give x0 = 0 and x1 = 0.8. For h0 = 0.3, i = 1 matches, so the
        /// result is 0.2 / 0.8 × 0.3 = 0.075. Each DefaultValues access decodes all 101 entries
        /// from _Data again.
        /// </summary>
        public float CalcA1(float h0)
        {
            float a = 0, b = 0, ca = 0, cb = 0;

            for (int i = 0; i < 101; i++)
            {
                // The non-short-circuit | evaluates both sides, which has no side effects here.
                // The i == 100 test makes the loop always end with a segment, so an h0 beyond
                // every point is extrapolated along the segment from 99 to 100.
                if (i - (DefaultValues[i] / 100.0f) >= h0 | i == 100)
                {
                    // If entry 0 already reaches h0, i is moved to 1 so that i - 1 is a valid
                    // index; h0 is then extrapolated along the segment from 0 to 1.
                    if (i == 0)
                    {
                        i = 1;
                    }
                    a = i - 1 - (DefaultValues[i - 1] / 100.0f);
                    b = i - (DefaultValues[i] / 100.0f);
                    ca = DefaultValues[i - 1] / 100.0f;
                    cb = DefaultValues[i] / 100.0f;
                    break;
                }
            }

            // Linear interpolation between (a, ca) and (b, cb). If a equals b, this float division
            // gives infinity or NaN instead of throwing.
            return (cb - ca) / (b - a) * (h0 - a) + ca;
        }

        /// <summary>
        /// Treats AdjustValues as a curve sampled at whole numbers 0 to 100, in hundredths, and
        /// interpolates linearly at h0. Example: entries 42 = 120 and 43 = 140 with h0 = 42.5 give
        /// (1.40 - 1.20) × 0.5 + 1.20 = 1.30.
        /// </summary>
        public float CalcA2(float h0)
        {
            int a = 0;
            int b = 0;
            float c = 0;

            // The lower index is kept between 0 and 99 so that b = a + 1 is at most 100. Outside
            // (0, 100), c falls outside [0, 1] and the first or last segment is extrapolated; for
            // example h0 = 150 gives a = 99 and c = 51. A NaN h0 matches no branch, leaves a = 0
            // and returns NaN.
            if (h0 > 0 & h0 < 100)
            {
                a = Convert.ToInt32(Math.Floor(h0));
            }
            else
            {
                if (h0 >= 100)
                {
                    a = 99;
                }
                if (h0 <= 0)
                {
                    a = 0;
                }
            }
            b = a + 1;
            c = h0 - a;
            return (AdjustValues[b] / 100.0f - AdjustValues[a] / 100.0f) * c + AdjustValues[a] / 100.0f;
        }

        /// <summary>
        /// Bilinear interpolation in the 31 × 11 table at offset 0x41B. Rows step 10 in temp from
        /// -100; columns step 10 in h1 from 0. Example: h1 = 35 and temp = 22 give column 3, row
        /// 12, xu = 0.5 and zr1 = 0.2. With corner values 1.0, 2.0, 3.0 and 4.0 this gives 1.5,
        /// then 3.5, then 1.5 + 0.2 × 2 = 1.9.
        /// </summary>
        public float CalcTK(float h1, float temp)
        {
            float u00 = 0, u10 = 0, u01 = 0, u11 = 0;
            int l00 = 0, l10 = 0;
            float xu = 0, zr1 = 0, zr2 = 0;
            float rueck = 0;

            // nicht ueber den berechneten Bereich hinausgehen
            temp = Math.Min(temp, 200);
            temp = Math.Max(temp, -100);
            h1 = Math.Min(h1, 100);
            h1 = Math.Max(h1, 0);

            // finde Stuetzpunkte fuer Interpolation
            l00 = Math.Max(0, Convert.ToInt32(Math.Floor(h1 / 10)));
            // The column is capped at 9 so that l00 + 1 is at most column 10, the last of 11. h1 =
            // 100 gives 10, which becomes 9, with xu = 1.
            l00 = Math.Min(l00, 9);
            l10 = Math.Max(0, Convert.ToInt32(Math.Floor((temp + 100f) / 10f)));
            // The row is capped at 29 so that l10 + 1 is at most row 30, the last of 31. temp =
            // 200 gives 30, which becomes 29, with zr1 = 1.
            l10 = Math.Min(l10, 29);

            // lade Stuetzpunkte 
            u00 = TKByteToFloat(_Data[0x50F - 0x100 + 12 + 11 * l10 + l00]);
            // The index is table start + 11 × row + column. u10 and u11 take the next column; u01
            // and u11 take the next row.
            u10 = TKByteToFloat(_Data[0x50F - 0x100 + 12 + 11 * l10 + (l00 + 1)]);
            u01 = TKByteToFloat(_Data[0x50F - 0x100 + 12 + 11 * (l10 + 1) + l00]);
            u11 = TKByteToFloat(_Data[0x50F - 0x100 + 12 + 11 * (l10 + 1) + l00 + 1]);

            // Berechne Interpolationsfaktoren
            xu = (h1 - l00 * 10f) / 10f;
            // Fraction of the way from row l10 to row l10 + 1.
            zr1 = (temp + 100f - l10 * 10f) / 10f;
            if (zr1 < 0)
            {
                zr1++;
            }

            // Interpoliere Wert
            zr2 = u00 + xu * (u10 - u00);
            // zr2 and rueck interpolate along h1 in the lower and upper rows; the last step blends
            // them by zr1.
            rueck = u01 + xu * (u11 - u01);
            return zr2 + zr1 * (rueck - zr2);
        }

        /// <summary>
        /// Stores tenths as a signed byte in two's complement. Convert.ToInt32 rounds to nearest
        /// with halves to even, and the result is clamped to ±127. Examples: -2.5 → -25 → 231, and
        /// 20 → 200 → clamped to 127.
        /// </summary>
        private byte TKFloatToByte(float floatVal)
        {
            sbyte rueck = Convert.ToSByte(Math.Min(Math.Max(Convert.ToInt32(floatVal * 10), -127), 127));
            if (rueck >= 0)
            {
                return (byte)rueck;
            }
            return (byte)(256 + rueck);
        }

        /// <summary>
        /// Inverse of TKFloatToByte: bytes 0 to 127 give 0.0 to 12.7 and bytes 128 to 255 give
        /// -12.8 to -0.1; 231 gives -2.5. Byte 128 can be read as -12.8, but the setters never
        /// write it.
        /// </summary>
        private float TKByteToFloat(byte byteVal)
        {
            if (byteVal < 128)
            {
                return byteVal / 10.0f;
            }
            return (byteVal - 256.0f) / 10.0f;
        }

        /// <summary>
        /// Row 0 of the table starts at offset 0x41B, address 1307. CalcTK uses it as the lower row
        /// for temp below -90. Each TempKomp property maps one row of 11 values, one per column;
        /// setters pass each value through TKFloatToByte, so values are rounded to tenths and
        /// clamped.
        /// </summary>
        public float[] TempKompMinus100
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (0 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (0 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 1, offset 1062 (address 1318). CalcTK uses it as the lower row for temp in [-90,
        /// -80) and as the upper row below -90.
        /// </summary>
        public float[] TempKompMinus90
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (1 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (1 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 2, offset 1073 (address 1329). Its table bytes 22 to 32 span the first two WRITE_TK
        /// lines, since each line holds 26 table bytes.
        /// </summary>
        public float[] TempKompMinus80
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (2 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (2 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 3, offset 1084 (address 1340). It is the lower CalcTK row for temp in [-70, -60).
        /// </summary>
        public float[] TempKompMinus70
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (3 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (3 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 4, offset 1095 (address 1351). It is the upper CalcTK row for temp in [-70, -60).
        /// </summary>
        public float[] TempKompMinus60
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (4 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (4 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 5, offset 1106 (address 1362). It is the lower CalcTK row for temp in [-50, -40).
        /// </summary>
        public float[] TempKompMinus50
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (5 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (5 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 6, offset 1117 (address 1373). It is the lower CalcTK row for temp in [-40, -30).
        /// </summary>
        public float[] TempKompMinus40
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (6 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (6 * 11) + i] = valB;
                }
            }
        }
        public float[] TempKompMinus30
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (7 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (7 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 8, offset 1139 (address 1395). It is the lower CalcTK row for temp in [-20, -10).
        /// </summary>
        public float[] TempKompMinus20
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (8 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (8 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 9, offset 1150 (address 1406). It is the upper CalcTK row for temp in [-20, -10).
        /// </summary>
        public float[] TempKompMinus10
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (9 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (9 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 10, offset 1161 (address 1417). CalcTK uses it as the lower row for temp in [0, 10);
        /// temp = 0 gives l10 = 10 and zr1 = 0.
        /// </summary>
        public float[] TempKomp00
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (10 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (10 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 11, offset 1172 (address 1428). It is the upper CalcTK row for temp in [0, 10).
        /// </summary>
        public float[] TempKomp10
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (11 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (11 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 12, offset 1183 (address 1439). It is the lower CalcTK row in the worked example
        /// with temp = 22.
        /// </summary>
        public float[] TempKomp20
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (12 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (12 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 13, offset 1194 (address 1450). It is the upper CalcTK row for temp in [20, 30).
        /// </summary>
        public float[] TempKomp30
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (13 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (13 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 14, offset 1205 (address 1461). It is the lower CalcTK row for temp in [40, 50).
        /// </summary>
        public float[] TempKomp40
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (14 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (14 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 15, offset 1216 (address 1472). It is the lower CalcTK row for temp in [50, 60).
        /// </summary>
        public float[] TempKomp50
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (15 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (15 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 16, offset 1227 (address 1483). It is the lower CalcTK row for temp in [60, 70).
        /// </summary>
        public float[] TempKomp60
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (16 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (16 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 17, offset 1238 (address 1494). It is the lower CalcTK row for temp in [70, 80).
        /// </summary>
        public float[] TempKomp70
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (17 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (17 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 18, offset 1249 (address 1505). It is the lower CalcTK row for temp in [80, 90).
        /// </summary>
        public float[] TempKomp80
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (18 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (18 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 19, offset 1260 (address 1516). It is the lower CalcTK row for temp in [90, 100).
        /// </summary>
        public float[] TempKomp90
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (19 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (19 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 20, offset 1271 (address 1527). It is the lower CalcTK row for temp in [100, 110).
        /// </summary>
        public float[] TempKomp100
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (20 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (20 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 21, offset 1282 (address 1538). It is the lower CalcTK row for temp in [110, 120).
        /// </summary>
        public float[] TempKomp110
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (21 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (21 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 22, offset 1293 (address 1549). It is the lower CalcTK row for temp in [120, 130).
        /// </summary>
        public float[] TempKomp120
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (22 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (22 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 23, offset 1304 (address 1560). It is the lower CalcTK row for temp in [130, 140).
        /// </summary>
        public float[] TempKomp130
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (23 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (23 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 24, offset 1315 (address 1571). It is the lower CalcTK row for temp in [140, 150).
        /// </summary>
        public float[] TempKomp140
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (24 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (24 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 25, offset 1326 (address 1582). It is the lower CalcTK row for temp in [150, 160).
        /// </summary>
        public float[] TempKomp150
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (25 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (25 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 26, offset 1337 (address 1593). It is the lower CalcTK row for temp in [160, 170).
        /// </summary>
        public float[] TempKomp160
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (26 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (26 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 27, offset 1348 (address 1604). It is the lower CalcTK row for temp in [170, 180).
        /// </summary>
        public float[] TempKomp170
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (27 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (27 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 28, offset 1359 (address 1615). It is the lower CalcTK row for temp in [180, 190).
        /// </summary>
        public float[] TempKomp180
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (28 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (28 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 29, offset 1370 (address 1626). It is the lowest lower row CalcTK can reach from the
        /// top, covering temp from 190 to 200.
        /// </summary>
        public float[] TempKomp190
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (29 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (29 * 11) + i] = valB;
                }
            }
        }
        /// <summary>
        /// Row 30, offset 1381 (address 1637). Its last byte is offset 1391, the end of the buffer.
        /// CalcTK reads it only as the upper row, when temp is 190 or more.
        /// </summary>
        public float[] TempKomp200
        {
            get
            {
                var result = new float[11];
                for (int i = 0; i < result.Length; i++)
                {
                    result[i] = TKByteToFloat(_Data[0x50F - 0x100 + 12 + (30 * 11) + i]);
                }
                return result;
            }
            set
            {
                for (int i = 0; i < 11; i++)
                {
                    float tkv = 0;
                    if (value.Length > i)
                    {
                        tkv = value[i];
                    }
                    byte valB = TKFloatToByte(tkv);
                    _Data[0x50F - 0x100 + 12 + (30 * 11) + i] = valB;
                }
            }
        }

        /// <summary>
        /// Produces "ERD 0;256;1392;". The 000 format pads to at least three digits, so START and
        /// LENGTH appear in decimal.
        /// </summary>
        public string ReadCommand => $"ERD 0;{START:000};{LENGTH:000};";

        /// <summary>
        /// Expects only decimal byte values, in address order from START. Empty entries are
        /// dropped, so "1;;2" fills bytes 0 and 1, and a missing value shifts later bytes down.
        /// Bytes beyond the count given keep their old values. byte.Parse accepts surrounding
        /// whitespace but throws on text or values above 255; bytes already written stay changed
        /// and TakeData is not reached.
        /// </summary>
        public void SetData(string data)
        {
            string[] vals = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < vals.Length; i++)
            {
                // Input longer than the buffer is cut off at 1392 values.
                if (_Data.Length <= i)
                {
                    break;
                }
                _Data[i] = byte.Parse(vals[i]);
            }
            // Runs after every parsed byte is in _Data, so ERDSerializer receives the complete new
            // image.
            ERDSerializer.TakeData(this, _Data);
        }

        /// <summary>
        /// Returns one "EWR" per line that Data produces for the same WriteMode, using the same
        /// formulas. The counts are: WRITE_ALL 54, OHNE_GEW_UND_TRIM 39 + 14 = 53, WRITE_TK 14,
        /// WRITE_DEFAULT 8 and OHNE_ERFASSTE_PUNKTE 17 + 15 = 32.
        /// </summary>
        public string[] Commands
        {
            get
            {
                int length = 0;
                // A WriteMode value outside the five cases leaves length at 0, so the result is an
                // empty array.
                switch (WriteMode)
                {
                    case eWriteMode.WRITE_ALL:
                        length = Convert.ToInt32(Math.Ceiling((double)LENGTH / (double)LINELENGTH));
                        break;
                    case eWriteMode.OHNE_GEW_UND_TRIM:
                        int len1 = Convert.ToInt32(Math.Ceiling((double)PART1_LENGTH / (double)LINELENGTH));
                        int len2 = Convert.ToInt32(Math.Ceiling((double)PART2_LENGTH / (double)LINELENGTH));
                        length = len1 + len2;
                        break;
                    case eWriteMode.WRITE_TK:
                        length = Convert.ToInt32(Math.Ceiling((double)TK_ONLY_LENGTH / (double)LINELENGTH));
                        break;
                    case eWriteMode.WRITE_DEFAULT:
                        length = Convert.ToInt32(Math.Ceiling((double)DEFAULT_LENGTH / (double)LINELENGTH));
                        break;
                    case eWriteMode.OHNE_ERFASSTE_PUNKTE:
                        int lenm1 = Convert.ToInt32(Math.Ceiling((double)OHNE_ERFASSTE1_LENGTH / (double)LINELENGTH));
                        int lenm2 = Convert.ToInt32(Math.Ceiling((double)OHNE_ERFASSTE2_LENGTH / (double)LINELENGTH));
                        length = lenm1 + lenm2;
                        break;
                }

                var arr = new string[length];
                for (int i = 0; i < length; i++)
                {
                    arr[i] = "EWR";
                }
                return arr;
            }
        }

        /// <summary>
        /// Builds one string per write line: "0;", the four-digit decimal start address, then up to
        /// 26 bytes, each as three decimal digits followed by ";". Two-range modes return all lines
        /// of the first range, then all lines of the second. Each get calls ERDSerializer.PutData
        /// first.
        /// </summary>
        public string[] Data
        {
            get
            {
                // Called before any formatting, so every line is built from the buffer as left by
                // this call.
                ERDSerializer.PutData(this, _Data);

                string[]? arr = null;
                switch (WriteMode)
                {
                    case eWriteMode.WRITE_ALL:
                        arr = new string[Convert.ToInt32(Math.Ceiling((double)LENGTH / (double)LINELENGTH))];
                        for (int i = 0; i < arr.Length; i++)
                        {
                            // The first line is "0;0256;" followed by bytes from offset 0. The
                            // last of the 54 lines starts at offset 1378 (address 1634) and holds
                            // 14 bytes.
                            string res = $"0;{START + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = i * LINELENGTH + j;
                                // The buffer end is the only limit, so the last line is shorter
                                // when the length is not a multiple of 26.
                                if (pos >= _Data.Length)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[i] = res;
                        }
                        break;
                    case eWriteMode.OHNE_GEW_UND_TRIM:
                        int len1 = Convert.ToInt32(Math.Ceiling((double)PART1_LENGTH / (double)LINELENGTH));
                        int len2 = Convert.ToInt32(Math.Ceiling((double)PART2_LENGTH / (double)LINELENGTH));
                        arr = new string[len1 + len2];
                        for (int i = 0; i < len1; i++)
                        {
                            // The 39 lines start at address 270 (0x10E) and step by 26.
                            string res = $"0;{PART1_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = PART1_OFFSET + i * LINELENGTH + j;
                                if (pos >= _Data.Length)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[i] = res;
                        }
                        for (int i = 0; i < len2; i++)
                        {
                            // The 14 lines start at address 1295. The last starts at offset 1377
                            // and holds 15 bytes, stopped by the buffer end.
                            string res = $"0;{PART2_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = PART2_OFFSET + i * LINELENGTH + j;
                                if (pos >= _Data.Length)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[len1 + i] = res;
                        }
                        break;
                    case eWriteMode.WRITE_TK:
                        arr = new string[Convert.ToInt32(Math.Ceiling((double)TK_ONLY_LENGTH / (double)LINELENGTH))];
                        for (int i = 0; i < arr.Length; i++)
                        {
                            // The 14 lines start at address 1307. The last holds 3 bytes, offsets
                            // 1389 to 1391.
                            string res = $"0;{TK_ONLY_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = TK_ONLY_OFFSET + i * LINELENGTH + j;
                                if (pos >= _Data.Length)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[i] = res;
                        }
                        break;
                    case eWriteMode.WRITE_DEFAULT:
                        arr = new string[Convert.ToInt32(Math.Ceiling((double)DEFAULT_LENGTH / (double)LINELENGTH))];
                        for (int i = 0; i < arr.Length; i++)
                        {
                            string res = $"0;{DEFAULT_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = DEFAULT_OFFSET + i * LINELENGTH + j;
                                // The second bound stops at offset 220, the end of the DEFAULT
                                // range. The eighth line, at address 454, therefore holds 22
                                // bytes.
                                if (pos >= _Data.Length || pos >= DEFAULT_OFFSET + DEFAULT_LENGTH)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[i] = res;
                        }
                        break;
                    case eWriteMode.OHNE_ERFASSTE_PUNKTE:
                        int mlen1 = Convert.ToInt32(Math.Ceiling((double)OHNE_ERFASSTE1_LENGTH / (double)LINELENGTH));
                        int mlen2 = Convert.ToInt32(Math.Ceiling((double)OHNE_ERFASSTE2_LENGTH / (double)LINELENGTH));
                        arr = new string[mlen1 + mlen2];
                        for (int i = 0; i < mlen1; i++)
                        {
                            string res = $"0;{OHNE_ERFASSTE1_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = OHNE_ERFASSTE1_OFFSET + i * LINELENGTH + j;
                                // The range bound stops at offset 422, so the seventeenth line, at
                                // address 672, holds 6 bytes and RawValues is not reached.
                                if (pos >= _Data.Length || pos >= OHNE_ERFASSTE1_OFFSET + OHNE_ERFASSTE1_LENGTH)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[i] = res;
                        }
                        for (int i = 0; i < mlen2; i++)
                        {
                            // The 15 lines start at address 1278. The last starts at offset 1386
                            // and holds 6 bytes, up to the buffer end.
                            string res = $"0;{OHNE_ERFASSTE2_ADDRESS + i * LINELENGTH:0000};";
                            for (int j = 0; j < LINELENGTH; j++)
                            {
                                int pos = OHNE_ERFASSTE2_OFFSET + i * LINELENGTH + j;
                                if (pos >= _Data.Length)
                                {
                                    break;
                                }
                                res = $"{res}{_Data[pos]:000};";
                            }
                            arr[mlen1 + i] = res;
                        }
                        break;
                }
                // For a WriteMode value outside the five cases no branch assigns arr, so null is
                // returned despite the ! operator.
                return arr!;
            }
        }
    }
}
