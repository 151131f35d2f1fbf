/*
 * Maps fixed-size blocks of device memory onto .NET objects that are read with one ERD command and
 * written back as EWR lines. Each class owns a byte buffer the size of its block. SetData parses a
 * semicolon-separated list of decimal bytes into that buffer and then decodes it, and the Data
 * getter encodes the object back into the buffer before cutting it into 32-byte lines, each
 * prefixed with its absolute address. AF4FDA and AF4InternalData decode through ERDSerializer
 * using offsets attached to their properties. The lookup-table classes split the buffer into
 * 8-byte LutEntry pairs and fill unused slots with a float sentinel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using System.IO;
using System.Globalization;

namespace ZaldaRo.Driver.A3000.AF4
{
    using ZaldaRo.Driver.Attributes;

    using System.Xml.Serialization;

    /// <summary>
	/// ERD0; 512; xxx; - 256
	/// </summary>
	[XmlRoot("DeviceFDAInfo")]
	public class AF4FDA : IReadObject, IWriteObject   // initial user rd ER | wr EW
	{
		/// <summary>
		/// Byte offsets of the fields inside the 256-byte block, counted from _Data[0] rather than
		/// from the device address START. Each step of 4 gives every date and every ID four bytes,
		/// with dates and IDs alternating.
		/// </summary>
		private enum eAdr
		{
			FDA_UpdateDate = 0,
			FDA_UpdateID = 4,
			FDA_OriginalFlowDate = 8,
			FDA_OriginalFlowID = 12,
			FDA_UserFlowDate = 16,
			FDA_UserFlowID = 20,
			FDA_OriginalPT1200Date = 24,
			FDA_OriginalPT1200Id = 28,
			FDA_UserPT1200Date = 32,
			FDA_UserPT1200ID = 36,
			FDA_Reserve1 = 40,
		}

		/// <summary>
		/// Device address of the block's first byte; ReadCommand asks for data from here, and Data
		/// numbers each write line from here upward.
		/// </summary>
		private static readonly int START = 512;
		/// <summary>
		/// Size of the block in bytes and of _Data; ReadCommand requests exactly this many values
		/// and SetData keeps at most this many.
		/// </summary>
		private static readonly int LENGTH = 256;
		/// <summary>
		/// Bytes per write line; 256 / 32 gives 8 lines.
		/// </summary>
		private static readonly int LINELENGTH = 32;

		/// <summary>
		/// Raw image of the device block, shared by SetData and the Data getter. It persists
		/// between calls, so bytes not covered by any property survive a read-then-write round
		/// trip.
		/// </summary>
		private byte[] _Data;

		/// <summary>
		/// The buffer starts as all zeros, which is what a write sends for any byte that no read or
		/// property has set.
		/// </summary>
		public AF4FDA()
		{
			this._Data = new byte[LENGTH];
		}

		/// <summary>
		/// The attribute carries the eAdr offset that links this property to its four bytes in
		/// _Data; ERDSerializer is handed this object together with the buffer.
		/// </summary>
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UpdateDate)]
		public DateTime UpdateDate { get; set; }
		/// <summary>
		/// Each ID sits 4 bytes after its date, so the pairs follow one another in 8-byte steps.
		/// </summary>
		[ERDInt((int)eAdr.FDA_UpdateID)]
		public int UpdateID { get; set; }
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalFlowDate)]
		public DateTime OriginalFlowAdjustDate { get; set; }
		[ERDInt((int)eAdr.FDA_OriginalFlowID)] 
		public int OriginalFlowAdjustID { get; set; }
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UserFlowDate)]
		public DateTime FlowAdjustDate { get; set; }
		[ERDInt((int)eAdr.FDA_UserFlowID)]
		public int FlowAdjustID { get; set; }
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_OriginalPT1200Date)]
		public DateTime OriginalPT1200AdjustDate { get; set; }
		[ERDInt((int)eAdr.FDA_OriginalPT1200Id)]
		public int OriginalPT1200AdjustID { get; set; }
		[ERDDateTimeUInt32_2000_5S((int)eAdr.FDA_UserPT1200Date)]
		public DateTime PT1200AdjustDate { get; set; }
		[ERDInt((int)eAdr.FDA_UserPT1200ID)]
		public int PT1200AdjustID { get; set; }

		#region IERD/IEWR Implementation
		/// <summary>
		/// Builds the read request with zero-padded numbers under the invariant culture, giving
		/// "ERD 0;00512;256;" for this block.
		/// </summary>
		public string ReadCommand
		{
			get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
		}

		// data is the response part after trennzeichen (';') without nummern on pos 0
		public void SetData(string data)
		{
			// RemoveEmptyEntries drops the empty piece after a trailing ';' and any doubled
			// separators, so values holds only the numbers; an empty string leaves _Data unchanged
			// before decoding.
			string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			for (int i = 0; i < values.Length; i++)
			{
				// Values beyond LENGTH are ignored; if fewer than LENGTH arrive, the rest of _Data
				// keeps its earlier contents (zeros after construction).
				if (_Data.Length <= i)
					break;
				// Each value must be a decimal 0 to 255; byte.Parse throws on anything else, after
				// the earlier bytes of this call have already been stored in _Data.
				_Data[i] = byte.Parse(values[i]);
			}
			// Decoding runs only after the whole buffer is updated, so every property comes from
			// the same snapshot.
			ERDSerializer.TakeData(this, _Data);
		}

		/// <summary>
		/// One "EWR" keyword per write line, with the same length as Data so that index j of both
		/// arrays refers to the same line.
		/// </summary>
		public string[] Commands
		{
			get 
			{
				// Ceiling division of the block into lines: 256 / 32 = 8; a remainder would add
				// one shorter line.
				int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
				string[] cmds = new string[NoCmd];
				for (int i = 0; i < NoCmd; i++)
				{
					cmds[i] = "EWR";
				}
				return cmds;
			}
		}

		/// <summary>
		/// Encodes the current property values and returns the block as write lines of the form
		/// "0;&lt;address&gt;;&lt;byte&gt;;&lt;byte&gt;;...".
		/// </summary>
		public string[] Data
		{
			get
			{
				// Properties are written into _Data first so the lines carry the latest values;
				// bytes outside attributed offsets keep whatever the last SetData loaded.
				ERDSerializer.PutData(this, this._Data);
				int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
				string[] cmds = new string[NoCmd];
				for (int j = 0; j < NoCmd; j++)
				{
					string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
					for (int i = 0; i < LINELENGTH; i++)
					{
						int pos = j * LINELENGTH + i;
						// Stops a final partial line at the end of the buffer; because 256 = 8 ×
						// 32, it never triggers for this block.
						if (pos >= _Data.Length)
							break;
						// Each byte becomes three digits plus ';', so 5 becomes "005;", and a full
						// line carries 32 such fields.
						erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
					}
					cmds[j] = erd;
				}
				return cmds;
			}
		}
		#endregion
	}

    /// <summary>
    /// Lookup table of up to 128 float pairs stored as 8-byte slots in a 1024-byte block; Entries
    /// is the editable view and _Data is the raw image exchanged with the device.
    /// </summary>
    [XmlRoot("LookUpFlow")]
    public class AF4LookUpFlow : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// Sentinel written into both halves of unused slots on write; on read, any slot whose
        /// Index is not below it is left out of Entries. The other lookup classes use this same
        /// constant.
        /// </summary>
        public static readonly float INVALID_VALUE = 131072.0f;

        /// <summary>
        /// Device address of the table; the other lookup tables sit at 17408, 18432, 19456, 21504
        /// and 22528, so the blocks from here up to 19456 follow each other in 1024-byte steps.
        /// </summary>
        private static readonly int START = 16384;
        /// <summary>
        /// 1024 bytes make 128 slots of 8 bytes and 32 write lines of 32 bytes.
        /// </summary>
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        /// <summary>
        /// Valid entries in slot order; the list object is created once and refilled in place by
        /// SetData, so a reference obtained earlier sees the new contents.
        /// </summary>
        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpFlow()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        /// <summary>
        /// Gives "ERD 0;16384;1024;"; the {1:000} format only sets a minimum width, so the
        /// four-digit length is written in full.
        /// </summary>
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            // Same parsing rules as AF4FDA.SetData: extra values are ignored, missing ones leave
            // older bytes in place, and non-byte text throws before Entries is touched.
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            // Entries are collected separately and swapped in only after every slot has been
            // decoded.
            List<LutEntry> ens = new List<LutEntry>();

            // 1024 / 8 = 128 slots, each holding Index in bytes 0 to 3 and Value in bytes 4 to 7.
            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                // Slot i starts at byte i * 8; for example, slot 3 covers bytes 24 to 31.
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);

                // Keeps only slots whose Index is below the sentinel; a NaN Index also fails this
                // comparison and is dropped. A slot of eight zero bytes decodes to 0: 0 and is
                // kept.
                if (entry.Index < INVALID_VALUE)
                    ens.Add(entry);
            }

            // Clear followed by AddRange keeps the same list instance, so Entries holds only this
            // read's entries and earlier ones are removed.
            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                // 32 "EWR" keywords, one per line of Data.
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        /// <summary>
        /// Rebuilds every slot of the buffer from Entries before formatting, so, unlike AF4FDA,
        /// nothing from the last read is carried over.
        /// </summary>
        public string[] Data
        {
            get
            {
                // Same 128 slots as in SetData.
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    // The first Entries.Count slots take the entries in list order; only the first
                    // 128 entries fit, and any beyond that are not written.
                    if (this.Entries.Count > i)
                    {
                        // Copies exactly 8 bytes, so GetBytes has to return at least 8 bytes, in
                        // the layout that the byte[] constructor reads back.
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        // Free slots get the sentinel in both Index and Value, so a later SetData
                        // skips them; with 3 entries, slots 3 to 127 are filled this way.
                        byte[] ba = BitConverter.GetBytes(INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                // 1024 / 32 = 32 lines.
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
	}

    /// <summary>
    /// ERD 0, 768, 256
    /// </summary>
    [XmlRoot("DeviceInternalData")]
    public class AF4InternalData : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// Offsets inside the 256-byte block. The gaps between them give each field its width: 2
        /// bytes for the UInt16 fields and 4 for the floats, while WriteProtection at 0x48 is one
        /// byte and the next field starts at 0x4A.
        /// </summary>
        private enum eAdr
        {
            /// <summary>
            /// Three UInt16 values at 0x00, 0x02 and 0x04; 0x04 + 2 = 0x06, where the first float
            /// begins.
            /// </summary>
            ID_FlowGewichtung = 0x00,
            ID_FlowCountStop = 0x02,
            ID_FlowOffset = 0x04,

            /// <summary>
            /// The floats step by 4 (0x06, 0x0A, 0x0E), and the UInt16 at 0x12 ends at 0x14, where
            /// the temperature floats start.
            /// </summary>
            ID_ProcPressOffset = 0x06,
            ID_ProcPressGain = 0x0A,
            ID_ProcPressRes = 0x0E,
            ID_ProcPressRefVolt = 0x12,

            /// <summary>
            /// Eight floats fill 0x14 to 0x33 (0x14 + 8 × 4 = 0x34), followed by two UInt16
            /// intervals ending at 0x37.
            /// </summary>
            ID_TempGewichtungCount = 0x14,
            ID_TempGewichtungRes = 0x18,
            ID_TempOffsetOrig = 0x1C,
            ID_TempGainOrig = 0x20,
            ID_TempOffsetUser = 0x24,
            ID_TempGainUser = 0x28,
            ID_TempMin = 0x2C,
            ID_TempMax = 0x30,
            ID_IntervalFlow = 0x34,
            ID_IntervalTemp = 0x36,

            /// <summary>
            /// Bytes 0x38 to 0x47 have no property; they pass through unchanged on a
            /// read-then-write round trip because _Data keeps them.
            /// </summary>
            ID_WriteProtection = 0x48,

            /// <summary>
            /// Ten consecutive UInt16 scale factors occupy 0x4A to 0x5D.
            /// </summary>
            ID_FlowScale = 0x4A,
            ID_VFlowScale = 0x4C,
            ID_MFlowScale = 0x4E,
            ID_CVolScale = 0x50,
            ID_CMassScale = 0x52,
            ID_TempScale = 0x54,
            ID_ProcPScale = 0x56,
            ID_AmbiPScale = 0x58,
            ID_OpTimeScale = 0x5A,
            ID_ITempScale = 0x5C,
            /// <summary>
            /// Last mapped field; bytes from 0x72 to 0xFF are carried in _Data without a property.
            /// </summary>
            ID_OffsetExtRam = 0x70
        }

        /// <summary>
        /// Device address 768, so the eight write lines start at 768 through 992 in steps of 32.
        /// </summary>
        private static readonly int START = 768;
        private static readonly int LENGTH = 256;
        private static readonly int LINELENGTH = 32;

        private byte[] _Data;

        /// <summary>
        /// Zero-filled buffer, as in AF4FDA.
        /// </summary>
        public AF4InternalData()
        {
            this._Data = new byte[LENGTH];
        }

        /// <summary>
        /// The ERDUShort, ERDFloat and ERDByte attributes pass the eAdr offset along with the value
        /// type. Changing a property's type without moving the following offsets would make
        /// neighbouring fields overlap.
        /// </summary>
        [ERDUShort((int)eAdr.ID_FlowGewichtung)]
        public UInt16 FlowGewichtung { get; set; }             // 0x00
        [ERDUShort((int)eAdr.ID_FlowCountStop)]
        public UInt16 FlowCountStop { get; set; }              // 0x02 value of frequency counter during adjustment
        [ERDUShort((int)eAdr.ID_FlowOffset)]
        public UInt16 FlowOffset { get; set; }                 // 0x04 value of frequency counter during adjustment

        [ERDFloat((int)eAdr.ID_ProcPressOffset)]
        public float ProcessPressureOffset { get; set; }       // 0x06 offset of pressure
        [ERDFloat((int)eAdr.ID_ProcPressGain)]
        public float ProcessPressureGain { get; set; }         // 0x0A gain of pressure
        [ERDFloat((int)eAdr.ID_ProcPressRes)]
        public float ProcessPressureResistor { get; set; }     // 0x0E Resistor of pressure transducer
        [ERDUShort((int)eAdr.ID_ProcPressRefVolt)]
        public UInt16 ProcessPressureRefVoltage { get; set; }  // 0x12 RefVoltage in % of pressure transducer

        [ERDFloat((int)eAdr.ID_TempGewichtungCount)]
        public float TempGewichtungCount { get; set; }         // 0x14 Gewichtung start value of frequency counter in variable adjustment
        [ERDFloat((int)eAdr.ID_TempGewichtungRes)]
        public float TempGewichtungResistance { get; set; }    // 0x18 resistor ar 120 grad C
        [ERDFloat((int)eAdr.ID_TempOffsetOrig)]
        public float OriginalTempOffset { get; set; }          // 0x1C Offset original
        [ERDFloat((int)eAdr.ID_TempGainOrig)]
        public float OriginalTempGain { get; set; }            // 0x20 Gain original
        [ERDFloat((int)eAdr.ID_TempOffsetUser)]
        public float UserTempOffset { get; set; }              // 0x24 Offset user
        [ERDFloat((int)eAdr.ID_TempGainUser)]
        public float UserTempGain { get; set; }                // 0x28 Gain user
        [ERDFloat((int)eAdr.ID_TempMin)]
        public float MinTemp { get; set; }                     // 0x2C Minimum temperature
        [ERDFloat((int)eAdr.ID_TempMax)]
        public float MaxTemp { get; set; }                     // 0x30 Maximum temperature

        [ERDUShort((int)eAdr.ID_IntervalFlow)]
        public UInt16 IntervalFlow { get; set; }               // 0x34 flow interval
        [ERDUShort((int)eAdr.ID_IntervalTemp)]
        public UInt16 IntervalTemp { get; set; }               // 0x36 temperature interval

        /// <summary>
        /// Only one byte wide; the byte at 0x49 has no property.
        /// </summary>
        [ERDByte((int)eAdr.ID_WriteProtection)]
        public byte WriteProtection { get; set; }              // 0x48 write protection

        [ERDUShort((int)eAdr.ID_FlowScale)]
        public UInt16 ScaleFlow { get; set; }                  // 0x4A  Scale factor for Flow
        [ERDUShort((int)eAdr.ID_VFlowScale)]
        public UInt16 ScaleVFlow { get; set; }                 // 0x4C  Scale factor for VFlow
        [ERDUShort((int)eAdr.ID_MFlowScale)]
        public UInt16 ScaleMFlow { get; set; }                 // 0x4E  Scale factor for MFlow
        [ERDUShort((int)eAdr.ID_CVolScale)]
        public UInt16 ScaleCVol { get; set; }                  // 0x50  Scale factor for CVol
        [ERDUShort((int)eAdr.ID_CMassScale)]
        public UInt16 ScaleCMass { get; set; }                 // 0x52  Scale factor for CMass
        [ERDUShort((int)eAdr.ID_TempScale)]
        public UInt16 ScaleTemp { get; set; }                  // 0x54  Scale factor for measuting Temperature
        [ERDUShort((int)eAdr.ID_ProcPScale)]
        public UInt16 ScaleProcP { get; set; }                 // 0x56  Scale factor for process Pressure
        [ERDUShort((int)eAdr.ID_AmbiPScale)]
        public UInt16 ScaleAmbiP { get; set; }                 // 0x58  Scale factor for ambinent Pressure
        [ERDUShort((int)eAdr.ID_OpTimeScale)]
        public UInt16 ScaleOpTime { get; set; }                // 0x5A  Scale factor for operation time
        [ERDUShort((int)eAdr.ID_ITempScale)]
        public UInt16 ScaleTIemp { get; set; }                 // 0x5C  Scale factor for inner gas temperature

        [ERDUShort((int)eAdr.ID_OffsetExtRam)]
        public UInt16 OffsetExtRam { get; set; }

        #region IERD/IEWR Implementation
        /// <summary>
        /// Gives "ERD 0;00768;256;".
        /// </summary>
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            // Same parsing as AF4FDA.SetData, followed by a single decode of the whole buffer.
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }
            ERDSerializer.TakeData(this, _Data);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                // Encodes the properties into _Data before the lines are built; the first line
                // begins "0;00768;".
                ERDSerializer.PutData(this, this._Data);
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
	}

    /// <summary>
    /// One lookup-table pair as stored in an 8-byte slot: Index in the first four bytes and Value
    /// in the next four, each as a single-precision float.
    /// </summary>
    public class LutEntry
    {
        public float Index { get; set; }
        public float Value { get; set; }
        public LutEntry() { }
        /// <summary>
        /// Reads both floats with BitConverter, which uses the machine's byte order; data needs at
        /// least 8 bytes or ToSingle throws.
        /// </summary>
        public LutEntry(byte[] data)
        {
            this.Index = BitConverter.ToSingle(data, 0);
            this.Value = BitConverter.ToSingle(data, 4);
        }

        /// <summary>
        /// Writes Index and then Value to the stream through Write overloads taking a float; the
        /// lookup classes copy the first 8 bytes of the result into a slot, so this order has to
        /// match the byte[] constructor.
        /// </summary>
        public byte[] GetBytes()
        {
            using (MemoryStream ms = new MemoryStream())
            {
                ms.Write(Index);
                ms.Write(Value);
                return ms.ToArray();
            }

        }

        public override string ToString()
        {
            // Formats with the current culture, so the decimal separator follows the machine's
            // settings.
            return string.Format("{0}: {1}", Index, Value);
        }
    }

    /// <summary>
    /// Same slot layout, sentinel and round trip as AF4LookUpFlow, at its own device address.
    /// </summary>
    [XmlRoot("LookUpITemp")]
    public class AF4LookUpITemp : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// 17408 = 16384 + 1024, directly after the flow table; ReadCommand gives "ERD
        /// 0;17408;1024;" and the write lines start at 17408 through 18400.
        /// </summary>
        private static readonly int START = 17408;
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpITemp()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            List<LutEntry> ens = new List<LutEntry>();

            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);
                // Uses AF4LookUpFlow.INVALID_VALUE so that every lookup class agrees on which
                // slots are empty.
                if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
                    ens.Add(entry);
            }

            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    if (this.Entries.Count > i)
                    {
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        // Fills free slots with the shared sentinel in both halves.
                        byte[] ba = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
    }

    /// <summary>
    /// Lookup table handled exactly like AF4LookUpFlow.
    /// </summary>
    [XmlRoot("LookUpOrigAdjust")]
    public class AF4LookUpOrigAdjust : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// 19456 = 18432 + 1024, after the reserve table; the write lines start at 19456 through
        /// 20448.
        /// </summary>
        private static readonly int START = 19456;
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpOrigAdjust()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            List<LutEntry> ens = new List<LutEntry>();

            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);
                // Slots whose Index is at or above the shared sentinel, or NaN, are left out.
                if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
                    ens.Add(entry);
            }

            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    if (this.Entries.Count > i)
                    {
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        byte[] ba = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
    }

    /// <summary>
    /// Lookup table handled exactly like AF4LookUpFlow.
    /// </summary>
    [XmlRoot("LookUpPFact")]
    public class AF4LookUpPFact : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// 21504 + 1024 = 22528, so this block ends just before the process-temperature-flow table;
        /// the write lines start at 21504 through 22496.
        /// </summary>
        private static readonly int START = 21504;
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpPFact()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            List<LutEntry> ens = new List<LutEntry>();

            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);
                if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
                    ens.Add(entry);
            }

            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    if (this.Entries.Count > i)
                    {
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        byte[] ba = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
    }

    /// <summary>
    /// Lookup table handled exactly like AF4LookUpFlow.
    /// </summary>
    [XmlRoot("LookUpProcessTempFlow")]
    public class AF4LookUpProcessTempFlow : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// The write lines start at 22528 through 23520.
        /// </summary>
        private static readonly int START = 22528;
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpProcessTempFlow()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            List<LutEntry> ens = new List<LutEntry>();

            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);
                if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
                    ens.Add(entry);
            }

            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    if (this.Entries.Count > i)
                    {
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        byte[] ba = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
    }

    /// <summary>
    /// Lookup table handled exactly like AF4LookUpFlow.
    /// </summary>
    [XmlRoot("LookUpReserve")]
    public class AF4LookUpReserve : IReadObject, IWriteObject   // initial user rd ER | wr EW
    {
        /// <summary>
        /// 18432 = 17408 + 1024, which places this block between the ITemp table and the
        /// original-adjust table.
        /// </summary>
        private static readonly int START = 18432;
        private static readonly int LENGTH = 1024;
        private static readonly int LINELENGTH = 32;

        public List<LutEntry> Entries { get; private set; }

        private byte[] _Data;

        public AF4LookUpReserve()
        {
            this._Data = new byte[LENGTH];
            this.Entries = new List<LutEntry>();
        }

        #region IERD/IEWR Implementation
        public string ReadCommand
        {
            get { return string.Format(CultureInfo.InvariantCulture, "ERD 0;{0:00000};{1:000};", START, LENGTH); }
        }

        // data is the response part after trennzeichen (';') without nummern on pos 0
        public void SetData(string data)
        {
            string[] values = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < values.Length; i++)
            {
                if (_Data.Length <= i)
                    break;
                _Data[i] = byte.Parse(values[i]);
            }

            List<LutEntry> ens = new List<LutEntry>();

            int NoEntries = _Data.Length / 8;
            for (int i = 0; i < NoEntries; i++)
            {
                byte[] ba = new byte[8];
                Array.Copy(_Data, i * 8, ba, 0, ba.Length);
                var entry = new LutEntry(ba);
                if (entry.Index < AF4LookUpFlow.INVALID_VALUE)
                    ens.Add(entry);
            }

            Entries.Clear();
            Entries.AddRange(ens);
        }

        public string[] Commands
        {
            get
            {
                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int i = 0; i < NoCmd; i++)
                {
                    cmds[i] = "EWR";
                }
                return cmds;
            }
        }

        public string[] Data
        {
            get
            {
                int NoEntries = _Data.Length / 8;
                for (int i = 0; i < NoEntries; i++)
                {
                    if (this.Entries.Count > i)
                    {
                        Array.Copy(Entries[i].GetBytes(), 0, _Data, i * 8, 8);
                    }
                    else
                    {
                        byte[] ba = BitConverter.GetBytes(AF4LookUpFlow.INVALID_VALUE);
                        Array.Copy(ba, 0, _Data, i * 8, 4);
                        Array.Copy(ba, 0, _Data, i * 8 + 4, 4);
                    }
                }

                int NoCmd = (int)Math.Ceiling(((double)LENGTH / LINELENGTH));
                string[] cmds = new string[NoCmd];
                for (int j = 0; j < NoCmd; j++)
                {
                    string erd = string.Format(CultureInfo.InvariantCulture, @"0;{0:00000};", START + j * LINELENGTH);
                    for (int i = 0; i < LINELENGTH; i++)
                    {
                        int pos = j * LINELENGTH + i;
                        if (pos >= _Data.Length)
                            break;
                        erd = string.Format(CultureInfo.InvariantCulture, @"{0}{1:000};", erd, _Data[pos]);
                    }
                    cmds[j] = erd;
                }
                return cmds;
            }
        }
        #endregion
    }
}
