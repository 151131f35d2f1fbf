/*
 * Edits two 1024-byte lookup tables in device memory, each holding 128 slots of 8 bytes, and each
 * slot is a LutEntry pair of single-precision Index and Value. SetData parses semicolon-separated
 * decimal bytes into a buffer, slices it into slots and keeps only those whose Index is below
 * INVALID_VALUE, which compacts the used slots into Entries. Data reverses this by writing Entries
 * into the leading slots, filling the rest with INVALID_VALUE markers and formatting 32
 * address-prefixed lines of 32 bytes. Commands returns one "EWR" per line, so it pairs with Data
 * by index. The two classes differ only in base address and XML root.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;


namespace ZaldaRo.Driver.A3000.PF5
{
    /// <summary>
    /// One table slot; its 8-byte form is the Index float followed by the Value float.
    /// </summary>
    public class LutEntry
    {
        public float Index { get; set; }

        public float Value { get; set; }

        public LutEntry() { }

        /// <summary>
        /// Needs at least 8 bytes; BitConverter decodes in the machine's byte order.
        /// </summary>
        public LutEntry(byte[] data)
        {
            Index = BitConverter.ToSingle(data, 0);
            Value = BitConverter.ToSingle(data, 4);
        }

        /// <summary>
        /// Data copies exactly 8 bytes from the result, so it must return at least 8 bytes or
        /// Array.Copy throws.
        /// </summary>
        public byte[] GetBytes()
        {
            using (var stream = new MemoryStream())
            {
                stream.Write(Index);
                stream.Write(Value);

                return stream.ToArray();
            }
        }

        public override string ToString()
        {
            return $"{Index}: {Value}";
        }
    }

    [XmlRoot("LookUpOrigAdjust")]
    public class PF5LookUpOrigAdjust : IReadObject, IWriteObject
    {
        /// <summary>
        /// A slot whose Index is not below this marker counts as empty; Data writes it into both
        /// floats of every unused slot.
        /// </summary>
        public static readonly float INVALID_VALUE = 65536.0f;

        /// <summary>
        /// 16384 is 0x4000; ReadCommand yields "ERD 0;16384;1024;" because the 000 format only sets
        /// a minimum width.
        /// </summary>
        private static readonly Int32 START = 16384;
        private static readonly Int32 LENGTH = 1024;
        private static readonly Int32 LINELENGTH = 32;

        private byte[] _Data;

        public List<LutEntry> Entries { get; private set; }

        public PF5LookUpOrigAdjust()
        {
            _Data = new Byte[LENGTH];
            Entries = new List<LutEntry>();
        }

        public string ReadCommand => $"ERD 0;{START:00000};{LENGTH:000};";

        public void SetData(string data)
        {
            var arr = data.Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            for (Int32 i = 0; i < arr.Length; i++)
            {
                // Values beyond 1024 are ignored; missing values leave the old bytes in place, so
                // those slots are decoded from stale data.
                if (_Data.Length <= i) break;

                _Data[i] = Byte.Parse(arr[i]);
            }

            var temp = new List<LutEntry>();

            // 1024 / 8 gives 128 slots.
            Int32 lutCount = _Data.Length / 8;
            for (Int32 i = 0; i < lutCount; i++)
            {
                var buffer = new byte[8];
                Array.Copy(_Data, i * 8, buffer, 0, buffer.Length);

                var l = new LutEntry(buffer);
                // A NaN Index also fails this test and is dropped. Filtering shifts positions: if
                // slots 0 to 4 are empty and slot 5 is used, the entry from slot 5 becomes
                // Entries[0] and Data writes it back to slot 0.
                if (l.Index < INVALID_VALUE)
                    temp.Add(l);
            };

            // Entries is replaced only after the new list is complete, so its instance stays the
            // same for callers that hold a reference.
            Entries.Clear();
            Entries.AddRange(temp);
        }


        public string[] Commands
        {
            get
            {
                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                    commands[i] = "EWR";

                return commands;
            }
        }

        public string[] Data
        {
            get
            {

                Int32 lutCount = _Data.Length / 8;
                for (Int32 i = 0; i < lutCount; i++)
                {
                    // Only the first 128 entries fit; any further entries are not written.
                    if (Entries.Count > i)
                    {
                        var buffer = (Entries[i]).GetBytes();
                        Array.Copy(buffer, 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        // Both floats get the marker, so a later SetData treats the slot as empty.
                        var buffer = BitConverter.GetBytes(INVALID_VALUE);
                        Array.Copy(buffer, 0, _Data, i * 8, 4);
                        Array.Copy(buffer, 0, _Data, i * 8 + 4, 4);
                    }
                }

                // 1024 / 32 gives 32 lines at addresses 16384, 16416 and so on up to 17376.
                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                {
                    string temp = $"0;{START + i * LINELENGTH:00000};";

                    for (Int32 j = 0; j < LINELENGTH; j++)
                    {
                        Int32 adr = i * LINELENGTH + j;
                        if (adr >= _Data.Length) break;

                        temp = $"{temp}{_Data[adr]:000};";
                    }

                    commands[i] = temp;
                }

                return commands;
            }
        }
    }

    /// <summary>
    /// Same layout as PF5LookUpOrigAdjust, placed directly after it: 16384 + 1024 = 17408.
    /// </summary>
    [XmlRoot("LookUpUserAdjust")]
    public class PF5LookUpUserAdjust : IReadObject, IWriteObject
    {
        /// <summary>
        /// Equal to the marker of PF5LookUpOrigAdjust, which is the one that SetData and Data in
        /// this class compare against and write.
        /// </summary>
        public static readonly float INVALID_VALUE = 65536.0f;

        private static readonly Int32 START = 17408;
        private static readonly Int32 LENGTH = 1024;
        private static readonly Int32 LINELENGTH = 32;

        private byte[] _Data;

        public List<LutEntry> Entries { get; private set; }

        public PF5LookUpUserAdjust()
        {
            _Data = new Byte[LENGTH];
            Entries = new List<LutEntry>();
        }

        public string ReadCommand => $"ERD 0;{START:00000};{LENGTH:000};";

        public void SetData(string data)
        {
            var arr = data.Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            for (Int32 i = 0; i < arr.Length; i++)
            {
                if (_Data.Length <= i) break;

                _Data[i] = Byte.Parse(arr[i]);
            }

            var temp = new List<LutEntry>();

            Int32 lutCount = _Data.Length / 8;
            for (Int32 i = 0; i < lutCount; i++)
            {
                var buffer = new Byte[8];
                Array.Copy(_Data, i * 8, buffer, 0, buffer.Length);

                var l = new LutEntry(buffer);
                if (l.Index < PF5LookUpOrigAdjust.INVALID_VALUE)
                    temp.Add(l);
            };

            Entries.Clear();
            Entries.AddRange(temp);
        }


        public string[] Commands
        {
            get
            {
                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                    commands[i] = "EWR";

                return commands;
            }
        }

        public string[] Data
        {
            get
            {

                Int32 lutCount = _Data.Length / 8;
                for (Int32 i = 0; i < lutCount; i++)
                {
                    if (Entries.Count > i)
                    {
                        var buffer = (Entries[i]).GetBytes();
                        Array.Copy(buffer, 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        var buffer = BitConverter.GetBytes(PF5LookUpOrigAdjust.INVALID_VALUE);
                        Array.Copy(buffer, 0, _Data, i * 8, 4);
                        Array.Copy(buffer, 0, _Data, i * 8 + 4, 4);
                    }
                }

                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                {
                    string temp = $"0;{START + i * LINELENGTH:00000};";

                    for (Int32 j = 0; j < LINELENGTH; j++)
                    {
                        Int32 adr = i * LINELENGTH + j;
                        if (adr >= _Data.Length) break;

                        temp = $"{temp}{_Data[adr]:000};";
                    }

                    commands[i] = temp;
                }

                return commands;
            }
        }

    }
}
