/*
 * Maps the 256-byte manufacturing record at device address 0 onto properties for feature flags,
 * identity, sensor type, dates, serial number and MAC address. SetData parses semicolon-separated
 * decimal bytes into the private buffer, and ERDSerializer.TakeData decodes the attributed
 * properties from their offsets. Reading Data first re-encodes the properties with
 * ERDSerializer.PutData, then formats the buffer as 8 address-prefixed lines of 32 bytes, and
 * Commands supplies the matching "EWR" for each line. ProdIDString is derived and has no storage
 * of its own.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;
using wDevicePortable.Model;

namespace ZaldaRo.Driver.A3000.PF5
{
    [XmlRoot("DeviceMFG")]
    public class PF5MFG : IReadObject, IWriteObject
    {
        private static readonly Int32 START = 0;
        private static readonly Int32 LENGTH = 256;
        private static readonly Int32 LINELENGTH = 32;

        private byte[] _Data;

        /// <summary>
        /// Stored as one byte at offset 0x12 through ERDEnum; the high nibble separates three
        /// sensor families: 0x0_, 0x1_ and 0x2_.
        /// </summary>
        public enum PF5PressureSensorType : byte 
        {
            LDR_10Pa = 0x00,
            LDR_25Pa = 0x01,
            LDR_50Pa = 0x02,
            LDR_100Pa = 0x03,
            LDR_250Pa = 0x04,
            LDR_500Pa = 0x05,
            LDR_1000Pa = 0x06,
            LDR_2500Pa = 0x07,
            LDR_5000Pa = 0x08,
            LDR_7500Pa = 0x09,
            LDR_15000Pa = 0x0A,

            LDE_10Pa = 0x10,
            LDE_25Pa = 0x11,
            LDE_50Pa = 0x12,
            LDE_100Pa = 0x13,
            LDE_250Pa = 0x14,
            LDE_500Pa = 0x15,

            HCLA_50Pa = 0x20,
            HCLA_100Pa = 0x21,
            HCLA_250Pa = 0x22,
        }

        /// <summary>
        /// Offsets into the 256-byte record; both Bits entries are single bytes whose individual
        /// bits are mapped by ERDBit.
        /// </summary>
        private enum eAdr
        {
            MFG_Bits1 = 0x0000,
            MFG_Bits2 = 0x0001,
            MFG_ID = 0x0002,     // Jahr(2 Bytes), Kalenderwoche(1 Byte), Unterproduktnummer(1 Byte)
            MFG_Device = 0x0004,     // Messgeräteart
            MFG_Name = 0x0006,     // Sensorname
            MFG_PressSensorTyp = 0x0012,     // Transmittertyp
            MFG_HWVersion = 0x0014,     // Version des Geräts 
            MFG_ProdDate = 0x0016,     // Produktionsdatum
            MFG_ProdID = 0x001A,     // Herstellungsdatum + Versionsnummer
            MFG_SerialNr = 0x001C,     // Seriennummer des Sensors
            MFG_DAC_Nr = 0x0026,     // Laufende Nummer der D/A-Umsetzer
            MFG_MAC = 0x0028,     // MAC-Adresse Ethernet(Card)

            MFG_Reserve1 = 0x002E,
        }


        public PF5MFG()
        {
            _Data = new Byte[LENGTH];
        }


        /// <summary>
        /// ERDBit takes a byte offset and a bit number, so this flag is bit 0 of byte 0.
        /// </summary>
        [ERDBit((int)eAdr.MFG_Bits1, 0)]
        public Boolean DiffPressureEnable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits1, 1)]
        public Boolean Pt100Enable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits1, 2)]
        public Boolean HC2Enable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits1, 3)]
        public Boolean HF5Enable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits2, 0)]
        public Boolean EthernetEnable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits2, 1)]
        public Boolean BluetoothEnable { get; set; }

        [ERDBit((int)eAdr.MFG_Bits2, 2)]
        public Boolean RS485Enable { get; set; }

        [ERDChar((int)eAdr.MFG_ID)]
        public char IDChar { get; set; }

        [ERDByte((int)eAdr.MFG_Device)]
        public Byte DeviceType { get; set; }

        /// <summary>
        /// Twelve bytes from 0x06 run exactly up to the sensor type at 0x12.
        /// </summary>
        [ERDString((int)eAdr.MFG_Name, 12)]
        public String DeviceName { get; set; }

        [ERDEnum((int)eAdr.MFG_PressSensorTyp)]
        public PF5PressureSensorType PressSensorTyp { get; set; }

        [ERDByte((int)eAdr.MFG_HWVersion)]
        public Byte HWVersion { get; set; }

        [ERDDateTimeUInt32_2007_5S((int)eAdr.MFG_ProdDate)]
        public DateTime ProdDate { get; set; }

        [ERDByte((int)eAdr.MFG_ProdID)]
        public Byte ProdID { get; set; }

        /// <summary>
        /// Combines two stored fields through DeviceBase.FormatRPC and has no attribute, so it is
        /// neither read from nor written to the buffer.
        /// </summary>
        public String ProdIDString => DeviceBase.FormatRPC(ProdID, ProdDate);

        /// <summary>
        /// Ten bytes from 0x1C end where DACCount begins at 0x26.
        /// </summary>
        [ERDSerialString((int)eAdr.MFG_SerialNr, 10)]
        public String SerialNumber { get; set; }

        [ERDUShort((int)eAdr.MFG_DAC_Nr)]
        public UInt16 DACCount { get; set; }   // Ganzzahl

        /// <summary>
        /// Occupies the six bytes from 0x28 up to the reserve at 0x2E.
        /// </summary>
        [ERDPhysicalAddress((int)eAdr.MFG_MAC)]
        public PhysicalAddress MAC { get; set; }


        /// <summary>
        /// With a base address of 0 this yields "ERD 0;00000;256;".
        /// </summary>
        public string ReadCommand => $"ERD 0;{START:00000};{LENGTH:000};";

        public void SetData(string data)
        {
            var arr = data.Split(new Char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            var i = 0;
            while (i < arr.Length)
            {
                // Any values past 256 are dropped; a short reply leaves the tail of the buffer
                // with its previous bytes.
                if (_Data.Length <= i) break;

                _Data[i] = Byte.Parse(arr[i]);
                i++;
            }

            // Called only after all bytes have parsed; a Byte.Parse failure throws before the
            // properties change.
            ERDSerializer.TakeData(this, _Data);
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
                // Refreshes the buffer from the properties so that edits appear in the write
                // lines; bytes that no attribute maps keep the contents from the last read.
                ERDSerializer.PutData(this, _Data);

                var lines = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);

                var commands = new string[lines];

                for (Int32 i = 0; i < lines; i++)
                {
                    // Line i starts at address i * 32, e.g. "0;00032;" for the second line.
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
