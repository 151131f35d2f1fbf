/*
 * Holds a 513-byte device memory block at 0x4C00 as a list of AcquiredPoint records and converts
 * it to and from the protocol's text lines. SetData parses a reply of semicolon-separated decimal
 * bytes into a private buffer, then decodes a two-byte count followed by 16-byte records. Data
 * writes the count and the records back into that same buffer and cuts it into 32-byte lines, each
 * prefixed with its address. Commands returns one "EWR" per line of Data, so the two arrays line
 * up index by index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
using System.IO;

namespace ZaldaRo.Driver.A3000.PF5
{
    [XmlRootAttribute( "AcquiredDataUser")]
    public class PF5AcquiredDataUser : IReadObject, IWriteObject
    {
        /// <summary>
        /// With these values ReadCommand yields "ERD 0;19456;513;", and the block splits into
        /// ceil(513 / 32) = 17 lines, the last holding one byte.
        /// </summary>
        private static readonly int START = 0x4C00;
        private static readonly int LENGTH = 0x201;
        private static readonly int LINELENGTH = 32;

        private byte[] _Data;
        public List<AcquiredPoint> AcquiredPoints { get; private set; }

        public PF5AcquiredDataUser()
        {
            _Data = new byte[LENGTH];
            AcquiredPoints = new List<AcquiredPoint>();
        }

        public string ReadCommand { get { return string.Format("ERD 0;{0:00000};{1:000};", START, LENGTH); } }
        /// <summary>
        /// Only as many bytes as the reply holds are overwritten; extra values beyond 513 are
        /// ignored, and a value that is not a decimal byte makes Byte.Parse throw.
        /// </summary>
        public void SetData(string data)
        {
            string[] sa = data.Split(new char[]{';'}, StringSplitOptions.RemoveEmptyEntries);
            for(int i = 0; i < sa.Length; i++)
            {
                if (_Data.Length <= i) break;
                _Data[i] = Byte.Parse(sa[i]);
            }

            UInt16 count = BitConverter.ToUInt16(_Data, 0);
            // A stored count of 0xFFFF is read as no points.
            if(count == 0xffff)
            {
                count = 0;
            }
            // The count is capped at 31 because 2 + 31 × 16 = 498 bytes is the most the record
            // area can hold within the 513-byte buffer.
            if(0x1f < count)
            {
                count = 0x1f;
            }
            AcquiredPoints.Clear();
            for( int i = 0; i < count; i++ )
            {
                byte[] ba = new byte[16];
                Array.Copy(_Data, i * 16 + 2, ba, 0, 16);
                AcquiredPoints.Add(new AcquiredPoint(ba));
            }
        }
        public string[] Commands
        {
            get
            {
                
                int n = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                var ss = new string[n];
                for (int i = 0; i < n; i++)
                {
                    ss[i] = "EWR";
                }
                return ss;
            }
        }

        public string[] Data
        { 
            get
            {

                // Points beyond the 31st are not written. Record slots after the last point, and
                // the bytes past the record area, keep whatever the buffer last held.
                ushort count = Convert.ToUInt16( AcquiredPoints.Count );
                if( 0x1f < count )
                {
                    count = 0x1f;
                }
                Array.Copy(BitConverter.GetBytes(count), _Data, 2);
                for ( int i = 0; i < count; i ++)
                {

                    Array.Copy(AcquiredPoints[i].GetBytes(), 0, _Data, i * 16 + 2, 16);
                }



                int n = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                var sa = new string[n];

                for (int i = 0; i < n; i++)
                {
                    string s = string.Format("0;{0:00000};", START + i * LINELENGTH);
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int k = i * LINELENGTH + j;
                        if (k >= _Data.Length) break;
                        s = string.Format("{0}{1:000};", s, _Data[k]);
                    }

                    sa[i] = s;
                }
                return sa;
            }
        }


    }


    /// <summary>
    /// One 16-byte record: four floats at offsets 0, 4, 8 and 12, read with BitConverter in the
    /// machine's byte order.
    /// </summary>
    public class AcquiredPoint
    {
        public float RawValue { get; set; }
        public float MeasuredValue { get; set; }
        public float ReferenceValue { get; set; }
        public float MeasuredAmbiPressure { get; set; }

        public AcquiredPoint() { }
        public AcquiredPoint(byte[] data)
        {
            RawValue = BitConverter.ToSingle(data, 0);
            MeasuredValue = BitConverter.ToSingle(data, 4);
            ReferenceValue = BitConverter.ToSingle(data, 8);
            MeasuredAmbiPressure = BitConverter.ToSingle(data, 12);
        }

        /// <summary>
        /// Writes the four values in the same order the byte constructor reads them; Data copies
        /// exactly 16 bytes from the result.
        /// </summary>
        public byte[] GetBytes()
        {
            using (MemoryStream ms = new MemoryStream())
            {
                ms.Write(RawValue);
                ms.Write(MeasuredValue);
                ms.Write(ReferenceValue);
                ms.Write(MeasuredAmbiPressure);
                return ms.ToArray();
            }
        }

        public override string ToString()
        {
            return $"Ref: {ReferenceValue} / Measured: {MeasuredValue} / Raw: {RawValue} / Press: {MeasuredAmbiPressure}";
        }
    }
}
