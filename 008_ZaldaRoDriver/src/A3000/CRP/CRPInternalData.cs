/*
 * Holds a 256-byte device block starting at address 0x0300 and exposes its fields as typed
 * properties. Each property carries an ERD attribute whose argument is its byte offset from eAdr.
 * The buffer _Data is passed with this object to ERDSerializer.TakeData after a read and to
 * ERDSerializer.PutData before a write. Reading sends ReadCommand, then passes the device's
 * semicolon-separated reply to SetData. Writing sends each Commands entry with the Data line of
 * the same index: eight lines of 32 bytes.
 */
using ZaldaRo.Driver.Attributes;
using System;
using System.Xml.Serialization;

namespace ZaldaRo.Driver.A3000.CRP
{
    [XmlRoot("DeviceInternalData")]
    public class CRPInternalData : IReadObject, IWriteObject
    {
        /// <summary>
        /// These are byte offsets within the block, not absolute addresses. Offsets step by field
        /// size: the four pressure floats at 0x00 to 0x0C are 4 bytes apart, and the switch
        /// registers from 0x16 to 0x22 are 2 apart.
        /// </summary>
        private enum eAdr
        {
            ID_PressureOffsetRag = 0x00,
            ID_PressureGainRag = 0x04,
            ID_PressureOffsetUser = 0x08,
            ID_PressureGainUser = 0x0C,
            ID_WriteProtection = 0x12,
            ID_ADCRefVoltage = 0x14,

            ID_SwCmdReg = 0x16,
            ID_SwProxReg = 0x18,
            ID_SwIrLedReg = 0x1A,
            ID_SwAlsReg = 0x1C,
            ID_SwIntCtrReg = 0x1E,
            ID_SwLowThresReg = 0x20,
            ID_SwHighThresReg = 0x22,
            ID_AIn1Res = 0x24,
            ID_AIn2Res = 0x28,
            ID_PressureOffsetMoving = 0x2C,
            ID_PressureOffsetZero = 0x34,
            ID_ScaleHumi = 0x38,
            ID_ScaleTemp = 0x3A,
            ID_ScaleDiffP = 0x3C,
            ID_ScaleCalc = 0x3E,
            ID_ScaleAIn1 = 0x40,
            ID_ScaleAIn2 = 0x42,
            ID_ScaleDIn1 = 0x44,
            ID_ScaleDIn2 = 0x46,
            ID_ScaleAmbiP = 0x48,
            ID_ScaleITemp = 0x4A,

            /// <summary>
            /// ID_Reserve1 and ID_Reserve2 have no property in this class.
            /// </summary>
            ID_Reserve1 = 0x4C,
            ID_Sw1LowThres = 0x50,
            ID_Sw1HighThres = 0x52,
            ID_Sw2LowThres = 0x54,
            ID_Sw2HighThres = 0x56,
            ID_Sw3LowThres = 0x58,
            ID_Sw3HighThres = 0x5A,
            ID_Sw4LowThres = 0x5C,
            ID_Sw4HighThres = 0x5E,
            ID_Reserve2 = 0x60,
        }

        /// <summary>
        /// START is the device address of the block's first byte, 768 in decimal. LENGTH bytes are
        /// read and written in lines of LINELENGTH.
        /// </summary>
        private static readonly int START = 0x0300;
        private static readonly int LENGTH = 256;
        private static readonly int LINELENGTH = 32;

        /// <summary>
        /// Created zero-filled and kept for the object's life. SetData overwrites it and Data
        /// formats it, so a write after a read starts from the bytes that were read.
        /// </summary>
        private byte[] _Data;

        public CRPInternalData() 
        {
            _Data = new byte[LENGTH];
        }

        #region Properties

        [ERDFloat((int)eAdr.ID_PressureOffsetRag)]
        public float PressureOffsetRag
        {
            get;
            set;
        }

        [ERDFloat((int)eAdr.ID_PressureGainRag)]
        public float PressureGainRag
        {
            get;
            set;
        }

        [ERDFloat((int)eAdr.ID_PressureOffsetUser)]
        public float PressureOffsetUser
        {
            get;
            set;
        }

        [ERDFloat((int)eAdr.ID_PressureGainUser)]
        public float PressureGainUser
        {
            get;
            set;
        }

        /// <summary>
        /// The private setter makes this value read-only to outside callers; its attribute places
        /// it at offset 0x2C.
        /// </summary>
        [ERDFloat((int)eAdr.ID_PressureOffsetMoving)]
        public float OffsetMoving
        {
            get;
            private set;
        }

        [ERDFloat((int)eAdr.ID_PressureOffsetZero)]
        public float OffsetZero
        {
            get;
            set;
        }

        [ERDByte((int)eAdr.ID_WriteProtection)]
        public byte WriteProtection
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ADCRefVoltage)]
        public ushort ADCRefVoltage
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwCmdReg)]
        public ushort SwitchCommandReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwProxReg)]
        public ushort SwitchProximityRateReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwIrLedReg)]
        public ushort SwitchIRLedCurrentReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwAlsReg)]
        public ushort SwitchAmbientLightParamReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwIntCtrReg)]
        public ushort SwitchInterruptControlReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwLowThresReg)]
        public ushort SwitchLowThresholdReg
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_SwHighThresReg)]
        public ushort SwitchHighThresholdReg
        {
            get;
            set;
        }

        [ERDFloat((int)eAdr.ID_AIn1Res)]
        public float AnalogInput1Resistor
        {
            get;
            set;
        }

        [ERDFloat((int)eAdr.ID_AIn2Res)]
        public float AnalogInput2Resistor
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleHumi)]
        public ushort ScaleHumi
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleTemp)]
        public ushort ScaleTemp
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleDiffP)]
        public ushort ScaleDiffP
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleCalc)]
        public ushort ScaleCalc
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleAIn1)]
        public ushort ScaleAIn1
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleAIn2)]
        public ushort ScaleAIn2
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleDIn1)]
        public ushort ScaleDIn1
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleDIn2)]
        public ushort ScaleDIn2
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleAmbiP)]
        public ushort ScaleAmbiP
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_ScaleITemp)]
        public ushort ScaleITemp
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw1LowThres)]
        public ushort Switch1LowThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw1HighThres)]
        public ushort Switch1HighThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw2LowThres)]
        public ushort Switch2LowThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw2HighThres)]
        public ushort Switch2HighThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw3LowThres)]
        public ushort Switch3LowThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw3HighThres)]
        public ushort Switch3HighThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw4LowThres)]
        public ushort Switch4LowThreshold
        {
            get;
            set;
        }

        [ERDUShort((int)eAdr.ID_Sw4HighThres)]
        public ushort Switch4HighThreshold
        {
            get;
            set;
        }
        #endregion

        #region IReadObject & IWriteObject

        public string ReadCommand
        {
            get
            {
                // Yields "ERD 0;00768;256;", with the address padded to five digits and the length
                // to three.
                return String.Format("ERD 0;{0:00000};{1:000};", START, LENGTH);
            }
        }

        public void SetData(string data)
        {
            // Splits on ';' and drops empty parts, so a trailing separator is harmless. Tokens
            // beyond 256 are ignored. With fewer tokens, the rest of _Data keeps its earlier
            // values. Byte.Parse throws on any token that is not a decimal 0–255. In that case
            // _Data is left partly updated and TakeData is not reached.
            string[] numberData = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < numberData.Length; i++)
            {
                if (_Data.Length <= i) break;
                _Data[i] = Byte.Parse(numberData[i]);
            }

            // Runs only after the loop finishes, so it is handed the whole updated buffer at once.
            ERDSerializer.TakeData(this, _Data);
        }


        public string[] Commands
        {
            get
            {
                // 256 / 32 = 8, so there are eight "EWR" commands, one per Data line.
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
                // Runs before any line is built, so whatever it writes into _Data appears in the
                // output; every read of Data repeats it.
                ERDSerializer.PutData(this, _Data);

                string[] rdata = new string[(int)Math.Ceiling((double)LENGTH / (double)LINELENGTH)];
                for (int i = 0; i < rdata.Length; i++)
                {
                    // Line i starts at START + 32·i, giving 768, 800, … 992. Each address is
                    // followed by 32 three-digit byte values such as "007;".
                    string lData = String.Format("0;{0:00000};", START + (i * LINELENGTH));
                    for(int j = 0; j < LINELENGTH; j ++)
                    {
                        int index = (i * LINELENGTH) + j;
                        // Guards against a LENGTH that is not a multiple of LINELENGTH; with 256
                        // and 32 it never trips.
                        if(index >= _Data.Length) break;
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
