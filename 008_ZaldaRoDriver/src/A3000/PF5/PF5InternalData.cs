/*
 * Mirrors a 256-byte block of device memory starting at address 768 as typed calibration,
 * temperature-limit, write-protection and sensor-scaling properties. SetData parses a
 * semicolon-separated list of decimal byte values into the private buffer, then
 * ERDSerializer.TakeData fills the attributed properties from their byte offsets. Reading Data
 * goes the other way: ERDSerializer.PutData writes the properties into the same buffer, which is
 * cut into 32-byte lines, each prefixed with its absolute address. Commands returns one "EWR" per
 * line, so Commands[i] and Data[i] pair up by index. The buffer persists between calls and is
 * shared by both directions.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.PF5
{
    [XmlRoot("DeviceInternalData")]
    public class PF5InternalData : IReadObject, IWriteObject
    {
        /// <summary>
        /// Absolute base address of the block; ReadCommand formats it as five digits, giving "ERD
        /// 0;00768;256;".
        /// </summary>
        private static readonly Int32 START = 768;
        private static readonly Int32 LENGTH = 256;
        /// <summary>
        /// Bytes per write line; 256 / 32 gives 8 lines in both Commands and Data.
        /// </summary>
        private static readonly Int32 LINELENGTH = 32;

        /// <summary>
        /// Always LENGTH bytes; SetData and Data both work on this buffer, so its contents carry
        /// over from the last read into the next write.
        /// </summary>
        private byte[] _Data;

        public PF5InternalData()
        {
            _Data = new Byte[LENGTH];
        }


        /// <summary>
        /// Byte offsets relative to START: an entry at 0x04 lies at absolute address 772. Float
        /// fields sit 4 bytes apart and the scaling fields 2 bytes apart, and the Reserve entries
        /// have no property bound to them.
        /// </summary>
        private enum eAdr
        {
            ID_PressureOffsetRag = 0x00,
            ID_PressureGainRag = 0x04,
            ID_PressureOffsetUser = 0x08,
            ID_PressureGainUser = 0x0C,
            ID_PressureOffsetMoving = 0x10,
            ID_PressureOffsetZero = 0x14,
            ID_Reserve1 = 0x18,

            ID_AInOffset = 0x1C,
            ID_AInGain = 0x20,
            ID_AInRes = 0x24,
            ID_AInRefVolt = 0x28,
            ID_Reserve2 = 0x2C,

            ID_PT100OffsetRag = 0x30,
            ID_PT100GainRag = 0x34,
            ID_PT100OffsetUser = 0x38,
            ID_PT100GainUser = 0x3C,
            ID_MinTemp = 0x40,
            ID_MaxTemp = 0x44,
            ID_Reserve3 = 0x48,

            /// <summary>
            /// WriteProtection is bound with ERDByte, and the next entry starts two bytes later at
            /// 0x5A.
            /// </summary>
            ID_WriteProtection = 0x58,
            ID_Reserve4 = 0x5A,


            // Sensorscalierung
            ID_ScaleHumi = 0x64,
            ID_ScaleTemp = 0x66,
            ID_ScaleDiffP = 0x68,
            ID_ScaleCalc = 0x6A,
            ID_ScaleAIn = 0x6C,
            ID_ScaleFlow = 0x6E,
            ID_ScaleVFlow = 0x70,
            ID_ScaleAmbiP = 0x72,
            ID_ScaleITemp = 0x74,
            ID_Reserve5 = 0x76,
        }

        /// <summary>
        /// Each attribute binds the property to an eAdr offset and selects the byte encoding that
        /// ERDSerializer uses in both directions.
        /// </summary>
        [ERDFloat((int)eAdr.ID_PressureOffsetRag)]
        public float PressureOffsetRag { get; set; }

        [ERDFloat((int)eAdr.ID_PressureGainRag)]
        public float PressureGainRag { get; set; }

        [ERDFloat((int)eAdr.ID_PressureOffsetUser)]
        public float PressureOffsetUser { get; set; }

        [ERDFloat((int)eAdr.ID_PressureGainUser)]
        public float PressureGainUser { get; set; }

        [ERDFloat((int)eAdr.ID_PressureOffsetMoving)]
        public float OffsetMoving { get; set; }    // Offset100Pa

        [ERDFloat((int)eAdr.ID_PressureOffsetZero)]
        public float OffsetOver { get; set; }      // Fehlerschwelle

        [ERDByte((int)eAdr.ID_WriteProtection)]
        public Byte WriteProtection { get; set; }

        [ERDFloat((int)eAdr.ID_AInOffset)]
        public float AnalogInOffset { get; set; }

        [ERDFloat((int)eAdr.ID_AInGain)]
        public float AnalogInGain { get; set; }

        [ERDFloat((int)eAdr.ID_AInRes)]
        public float AnalogInResistor { get; set; }

        /// <summary>
        /// A UInt16 is bound here although its slot runs from 0x28 to 0x2C.
        /// </summary>
        [ERDUShort((int)eAdr.ID_AInRefVolt)]
        public UInt16 AnalogInRefVolt { get; set; }

        [ERDFloat((int)eAdr.ID_PT100OffsetRag)]
        public float PT100OffsetRag { get; set; }

        [ERDFloat((int)eAdr.ID_PT100GainRag)]
        public float PT100GainRag { get; set; }

        [ERDFloat((int)eAdr.ID_PT100OffsetUser)]
        public float PT100OffsetUser { get; set; }

        [ERDFloat((int)eAdr.ID_PT100GainUser)]
        public float PT100GainUser { get; set; }

        [ERDFloat((int)eAdr.ID_MinTemp)]
        public float MinTemp { get; set; }

        [ERDFloat((int)eAdr.ID_MaxTemp)]
        public float MaxTemp { get; set; }


        [ERDUShort((int)eAdr.ID_ScaleHumi)]
        public UInt16 ScaleHumi { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleTemp)]
        public UInt16 ScaleTemp { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleDiffP)]
        public UInt16 ScaleDiffP { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleCalc)]
        public UInt16 ScaleCalc { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleAIn)]
        public UInt16 ScaleAIn { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleFlow)]
        public UInt16 ScaleFlow { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleVFlow)]
        public UInt16 ScaleVFlow { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleAmbiP)]
        public UInt16 ScaleAmbiP { get; set; }

        [ERDUShort((int)eAdr.ID_ScaleITemp)]
        public UInt16 ScaleITemp { get; set; }


        public string ReadCommand => $"ERD 0;{START:00000};{LENGTH:000};";

        public void SetData(string data)
        {
            // RemoveEmptyEntries drops the empty piece after a trailing semicolon. Byte.Parse
            // throws on text that is not a number from 0 to 255; in that case the bytes before it
            // are already overwritten and TakeData is not reached.
            var arr = data.Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            var i = 0;
            while (i < arr.Length)
            {
                // Values beyond 256 are ignored; if fewer values arrive, the remaining bytes keep
                // their previous contents.
                if (_Data.Length <= i) break;

                _Data[i] = Byte.Parse(arr[i]);
                i++;
            }

            ERDSerializer.TakeData(this, _Data);
        }


        public string[] Commands
        {
            get
            {
                // Rounds up so that a partial last line would still get a command; here 256 / 32
                // is exactly 8.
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
                // Must run first so that the bytes below reflect the current property values and
                // not only the last read.
                ERDSerializer.PutData(this, _Data);

                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                {
                    // For line i = 1 this yields "0;00800;", followed by 32 values padded to three
                    // digits, such as "005;".
                    string temp = $"0;{START + i * LINELENGTH:00000};";

                    for (Int32 j = 0; j < LINELENGTH; j++)
                    {
                        Int32 adr = i * LINELENGTH + j;
                        // Only matters if LENGTH is not a multiple of LINELENGTH; it stops the
                        // last line at the end of the buffer.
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
