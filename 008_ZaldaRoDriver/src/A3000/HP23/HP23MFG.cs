/*
 * Mirrors the device's 64-byte manufacturing block at address 0. SetData turns a hex reply into
 * the byte buffer, and ERDSerializer fills the properties from the offsets in their attributes,
 * mostly taken from the private eAdr enum. Data pushes the properties back into the buffer and
 * renders it as hex lines for HWR write commands. The buffer persists between calls, so Data
 * starts from the bytes last read.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HP23
{
    [XmlRoot("DeviceMFG")]
    public class HP23MFG : IReadObject, IWriteObject
    {
        #region Private Fileds and ReadOnly

        private static readonly int START = 0x0000;
        private static readonly int LENGTH = 0x40;
        private static readonly int LINELENGTH = 52; // 0x34;
        
        private byte[] _Data;

        #endregion

        #region CTOR

        public HP23MFG()
		{
            _Data = new byte[LENGTH];
		}

        #endregion

        #region Properties

        #region AdresseBits1

        [ERDBit((int)eAdr.MFG_Bits1, 0)]
        public Boolean ADC { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 1)]
        public Boolean DAC { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 2)]
        public Boolean Relais { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 3)]
        public Boolean Battery { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 4)]
        public Boolean Beeper { get; set; }
        [ERDBit((int)eAdr.MFG_Bits1, 5)]
        public Boolean BeeperAWQ { get; set; }
        #endregion

        #region AdresseBits2
        [ERDBit((int)eAdr.MFG_Bits2, 0)]
        public Boolean AwQuick { get; set; }
        [ERDBit((int)eAdr.MFG_Bits2, 1)]
        public Boolean BatchLogging { get; set; }
        [ERDBit((int)eAdr.MFG_Bits2, 2)]
        public Boolean IntervalLogging { get; set; }

        #endregion

        [ERDByte((int)eAdr.MFG_DeviceTyp)]
        public Byte DeviceTyp { get; set; }

        [ERDChar((int)eAdr.MFG_ID)]
        public Char IDChar { get; set; }

        #region Module

        /// <summary>
        /// These offsets are byte positions 5, 6 and 7, computed from MFG_Bits1. They are the same
        /// positions that eAdr names MFG_Key2 to MFG_Key4.
        /// </summary>
        [ERDByte((int)eAdr.MFG_Bits1 + 5)] // 5
        public Byte ProbeCount { get; set; }
        [ERDByte((int)eAdr.MFG_Bits1 + 6)] // 6
        public Byte DACCount { get; set; }
        [ERDByte((int)eAdr.MFG_Bits1 + 7)] // 7
        public Byte RelaisCount { get; set; }
        /// <summary>
        /// 12 characters from offset 8 end at 20, where MFG_Reserve starts.
        /// </summary>
        [ERDString((int)eAdr.MFG_Name, 12)] // 8
        public String DeviceName { get; set; }

        #endregion

        #region Reserve

        /// <summary>
        /// 10 characters from offset 30 end at 40, where the ADC factors begin.
        /// </summary>
        [ERDString((int)eAdr.MFG_SerialNr, 10)]
        public String SerialNumber { get; set; }

        #endregion

        /// <summary>
        /// Each factor is two bytes. Together they fill offsets 40 to 47 as eAdr lays them out.
        /// </summary>
        [ERDUShort((int)eAdr.MFG_Ubatt)]
        public UInt16 UbattFactor { get; set; }
        [ERDUShort((int)eAdr.MFG_Uusb)]
        public UInt16 UusbFactor { get; set; }
        [ERDUShort((int)eAdr.MFG_ADC1)]
        public UInt16 ADCFactor1 { get; set; }
        [ERDUShort((int)eAdr.MFG_ADC2)]
        public UInt16 ADCFactor2 { get; set; }

        /// <summary>
        /// The literal 0x30 is offset 48, eAdr's MFG_RPC_Date. The four-byte value ends at 52,
        /// where ProdID sits, followed by HWVersion at 53.
        /// </summary>
        [ERDDateTimeUInt32_2007_5S(0x30)]
        public DateTime ProdDate { get; set; }
        [ERDByte((int)eAdr.MFG_RPC_ID)]
        public Byte ProdID { get; set; }
        /// <summary>
        /// Has no setter and no ERD attribute. It only combines ProdID and ProdDate through
        /// DeviceBase.FormatRPC.
        /// </summary>
        public String ProdIDString
        {
            get { return DeviceBase.FormatRPC(ProdID, ProdDate); }
        }

        [ERDByte((int)eAdr.MFG_HWVersion)]
        public byte HWVersion { get; set; }

        #endregion // Properties

        #region IReadObject Member

        public String ReadCommand
		{
			get { return String.Format("HRD {0:X4}{1:X4}", START, LENGTH); }
		}

        public void SetData(String data)
        {
            // Fill all data
            for (int i = 0; i < LENGTH; i++)
            {
                // Parses two hex characters per byte. A short reply stops early and leaves the
                // later bytes unchanged.
                if (data.Length < (i * 2) + 2) { break; }
                String value = data.Substring(i * 2, 2);
                _Data[i] = Convert.ToByte(value, 16);
            }

            ERDSerializer.TakeData(this, _Data);
		}

		#endregion

        #region IWriteObject Member

        public String[] Commands
        {
            get
            {
                // 64 / 52 rounds up to 2, so there is one HWR per Data line.
                int count = (int)Math.Ceiling((double)LENGTH / LINELENGTH);
                String[] commands = new String[count];
                for (int i = 0; i < count; i++)
                {
                    commands[i] = "HWR";
                }

                return commands;
            }
        }

        public String[] Data
        {
            get
            {
                ERDSerializer.PutData(this, _Data);

                String[] values = new String[(int)Math.Ceiling((double)LENGTH / LINELENGTH)];
                for (int lines = 0; lines < values.Length; lines++)
                {
                    // Produces two lines: address 0000 with 52 bytes, then 0034 with the remaining
                    // 12.
                    String curLine = String.Format("{0:X4}", START + (lines * LINELENGTH));

                    for (int byteIndex = 0; byteIndex < LINELENGTH; byteIndex++)
                    {
                        int curIndex = (lines * LINELENGTH) + byteIndex;
                        if (curIndex >= _Data.Length) { break; }

                        curLine = String.Format("{0}{1:X2}", curLine, _Data[curIndex]);
                    }

                    values[lines] = curLine;
                }
                return values;
            }
        }

        #endregion

        /// <summary>
        /// Byte offsets within the block. The ERD attributes above take their positions from these
        /// values.
        /// </summary>
        private enum eAdr : int
        {
            MFG_Bits1 = 0,
            MFG_Bits2 = 1,
            MFG_DeviceTyp = 2,
            MFG_ID = 3,

            MFG_Key1 = 4,
            MFG_Key2 = 5,
            MFG_Key3 = 6,
            MFG_Key4 = 7,

            MFG_Name = 8,
            MFG_Reserve = 20,

            MFG_SerialNr = 30,

            MFG_ADC1 = 40,
            MFG_ADC2 = 42,
            MFG_Ubatt = 44,
            MFG_Uusb = 46,

            MFG_RPC_Date = 48,
            MFG_RPC_ID = 52,
            MFG_HWVersion = 53,

            MFG_Reserve2 = 54
        }
    }
}
