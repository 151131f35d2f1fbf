/*
 * Holds the 256-byte block at device address 0 and maps its manufacturing fields to properties.
 * Each property carries an ERD attribute with its eAdr offset, and a length for the two strings.
 * ReadCommand and SetData fill _Data and pass it to ERDSerializer.TakeData. Data passes _Data to
 * ERDSerializer.PutData, then emits eight 32-byte lines that pair with eight "EWR" commands.
 */
using ZaldaRo.Driver.Attributes;
using System;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.CRP
{
    [XmlRoot("DeviceMFG")]
    public class CRPMFG :  IReadObject, IWriteObject
    {
        private static readonly int START = 0x0000;
        private static readonly int LENGTH = 0x0100;
        private static readonly int LINELENGTH = 32;

        /// <summary>
        /// Stored at offset 0x12; the defined values run from 0 to 8.
        /// </summary>
        public enum CRPPressureSensorType
        {
            LDR_10Pa = 0,
            LDR_25Pa = 1,
            LDR_50Pa = 2,
            LDR_100Pa = 3,
            LDR_250Pa = 4,
            LDR_500Pa = 5,
            HCLA_50Pa = 6,
            HCLA_100Pa = 7,
            HCLA_250Pa = 8
        }

        enum MFG1Bits
        {
            FrontProbe = 0x00,
        }
        

        /// <summary>
        /// The offsets fit end to end. The 12-byte name at 0x06 ends at 0x12. ProdDate at 0x16 has
        /// 4 bytes before ProdID at 0x1A. The 10-character serial at 0x1C ends at 0x26.
        /// </summary>
        private enum eAdr
        {
            MFG_Bits1 = 0x00,
            MFG_ID = 0x02,
            MFG_Device = 0x04,
            MFG_Name = 0x06,
            MFG_PressSensorTyp = 0x12,
            MFG_HWVersion = 0x14,
            MFG_ProdDate = 0x16,
            MFG_ProdID = 0x1A,
            MFG_SerialNr = 0x1C,
            MFG_Reservere1 = 0x26,
        }


        private byte[] _Data;

        public CRPMFG()
        {
            _Data = new byte[LENGTH];
        }

        #region Properties
        [ERDBit((int)eAdr.MFG_Bits1, (int)MFG1Bits.FrontProbe)]
        public bool FrontProbe
        {
            get;
            set;
        }

        [ERDChar((int)eAdr.MFG_ID)]
        public char IDChar
        {
            get;
            set;
        }

        [ERDByte((int)eAdr.MFG_Device)]
        public byte DeviceType
        {
            get;
            set;
        }

        [ERDString((int)eAdr.MFG_Name, 0x0C)]
        public string DeviceName
        {

            get;
            set;
        }

        [ERDEnum((int)eAdr.MFG_PressSensorTyp)]
        public CRPPressureSensorType PressSensorTyp
        {
            get;
            set;
        }

        [ERDByte((int)eAdr.MFG_HWVersion)]
        public byte HWVersion
        {
            get;
            set;
        }

        [ERDDateTimeUInt32_2007_5S((int)eAdr.MFG_ProdDate)]
        public DateTime ProdDate
        {
            get;
            set;
        }

        [ERDByte((int)eAdr.MFG_ProdID)]
        public byte ProdID
        {
            get;
            set;
        }

        /// <summary>
        /// Unlike the stored fields, this has no ERD attribute. Each get computes it from ProdID
        /// and ProdDate through DeviceBase.FormatRPC.
        /// </summary>
        public string ProdIDString
        {
            get { return DeviceBase.FormatRPC(ProdID, ProdDate); }
        }

        [ERDSerialString((int)eAdr.MFG_SerialNr, 0x0A)]
        public string SerialNumber
        {
            get;
            set;
        }
        #endregion

        #region IReadObject

        public string ReadCommand
        {
            get
            {
                // Gives "ERD 0;00000;256;", since LENGTH is 0x0100.
                return String.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
            }
        }

        /// <summary>
        /// Tokens past 256 are ignored and missing ones leave the old bytes. A token Byte.Parse
        /// rejects throws before TakeData runs.
        /// </summary>
        public void SetData(string data)
        {
            string[] numberData = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < numberData.Length; i++)
            {
                if (_Data.Length <= i) break;
                _Data[i] = Byte.Parse(numberData[i]);
            }

            ERDSerializer.TakeData(this, _Data);
        }

        #endregion

        #region IWriteObject

        public string[] Commands
        {
            get
            {
                // 0x0100 / 32 = 8 commands, matching the eight Data lines.
                int packCount = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] rdata = new string[packCount];
                for (int i = 0; i < packCount; i++)
                {
                    rdata[i] = "EWR";
                }
                return rdata;
            }
        }

        public string[] Data
        {
            get
            {
                // Runs before formatting, so anything it writes into _Data appears in the lines,
                // and every read of Data repeats it.
                ERDSerializer.PutData(this, _Data);

                string[] rdata = new string[(int)Math.Ceiling((double)LENGTH / (double)LINELENGTH)];
                for (int i = 0; i < rdata.Length; i++)
                {
                    // Addresses are 0, 32, … 224, printed as "0;00000;" through "0;00224;".
                    string lData = String.Format("0;{0:00000};", START + (i * LINELENGTH));
                    for (int j = 0; j < LINELENGTH; j++)
                    {
                        int index = (i * LINELENGTH) + j;
                        if (index >= _Data.Length) break;
                        lData = String.Format("{0}{1:000};", lData, _Data[index]);
                    }
                    rdata[i] = lData;
                }

                return rdata;
            }
        }
        #endregion
    }
}
