/*
 * Holds the 52-byte manufacturing block of a HygroClip device, which starts at device address 0,
 * and maps its bytes onto typed properties. ReadCommand builds the request. SetData parses the
 * semicolon-separated decimal reply into the private buffer and passes the buffer to
 * ERDSerializer.TakeData, together with this object whose properties carry ERD attributes with
 * byte addresses. To write, Data first calls ERDSerializer.PutData to copy the properties back
 * into that same buffer, then cuts it into 26-byte lines, and Commands supplies one EWR per line.
 * The buffer is the only state that reading and writing share, so after a SetData, PutData starts
 * from the bytes that were read.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.A3000.Common;
using ZaldaRo.Driver.Attributes;
using ZaldaRo.Driver.Utilities;

namespace ZaldaRo.Driver.A3000.HygroClip
{
    [XmlRoot("DeviceMFG")]
    public class HygroClipMFG : IReadObject, IWriteObject
    {
        #region private constants
        /// <summary>
        /// Byte positions of each field inside the buffer, cast to byte for the ERD attributes. The
        /// gaps between neighbours give each field's width: MFG_SerialNr 9 to MFG_ProdDate 19 is 10
        /// bytes, matching the serial string length of 10, and MFG_Name 27 to MFG_ADC1 39 is 12
        /// bytes, matching the name length.
        /// </summary>
        private enum eAdr
        {
            MFG_Bits1 = 0,
            MFG_Bits2 = 1,
            MFG_Bits3 = 2,
            MFG_Bits4 = 3,
            MFG_ID = 4,
            MFG_Key1 = 5,
            MFG_Key2 = 6,
            MFG_Key3 = 7,
            MFG_Key4 = 8,
            MFG_SerialNr = 9,
            MFG_ProdDate = 19,
            MFG_ProdID = 23,
            MFG_HWVersion = 24,
            MFG_BaudrateDivider = 25,
            MFG_DewPointSmoothing = 26,
            MFG_Name = 27,
            MFG_ADC1 = 39,
            MFG_ADC2 = 41,
            MFG_Quartz2MHz = 43,
            MFG_SensorHub = 44,
            MFG_Reserve2 = 45,
            MFG_DeviceID = 50,
            /// <summary>
            /// Last byte of the block, so LENGTH is this value plus one (51 + 1 = 52).
            /// </summary>
            MFG_Reserve3 = 51,
        }
        /// <summary>
        /// START and LENGTH go into ReadCommand as three-digit fields, giving "ERD 0;000;052;".
        /// </summary>
        private static readonly int START = 0;
        private static readonly int LENGTH = 52;
        /// <summary>
        /// Bytes per write line: 52 / 26 is exactly two lines, one for buffer indexes 0-25 and one
        /// for 26-51.
        /// </summary>
        private static readonly int LINELENGTH = 26;
        #endregion
        #region private fields
        /// <summary>
        /// Raw image of the block, where index 0 is device address START. SetData fills it, and so
        /// does PutData inside the Data getter.
        /// </summary>
        private byte[] _Data;
        #endregion
        #region c'tor
        public HygroClipMFG()
        {
            // Sized to LENGTH so that SetData and Data can index it directly. Every byte stays
            // zero until the first SetData.
            _Data = new byte[LENGTH];
        }
        #endregion
        #region public methods

        /// <summary>
        /// function (pressed key combination) that starts the demo mode
        /// available from firmware version 2.0
        /// </summary>
        public enum eKey
        {
            NONE = 0,
            MENU = 1,
            UP = 2,
            DOWN = 3,
            ENTER = 4
        }

        #region IO

        /// <summary>
        /// command to read HygroClip MFG
        /// </summary>
        public string ReadCommand => $"ERD 0;{START:000};{LENGTH:000};";

        /// <summary>
        /// restore object from rawdata
        /// rawdata from device polling, i.e. 123;122;100; ...
        /// </summary>
        /// <param name="data">data string to restore this object from</param>
        public void SetData(string data)
        {
            // RemoveEmptyEntries keeps a trailing semicolon from reaching byte.Parse as an empty
            // token. A null string throws here.
            string[] split = data.Split(new[]
            { ';' }, System.StringSplitOptions.RemoveEmptyEntries);
            for (int i = 0; i < split.Length; i++)
            {
                // Tokens past LENGTH are ignored. A shorter reply leaves the remaining bytes at
                // their previous values.
                if (_Data.Length <= i)
                    break;

                // byte.Parse throws on a non-numeric token or a value above 255. By then the
                // earlier bytes are already overwritten, and TakeData is not called.
                _Data[i] = byte.Parse(split[i]);
            }
            // Runs only after the whole reply has been stored, so the properties are refreshed
            // from the complete new buffer.
            ERDSerializer.TakeData(this, _Data);
        }

        /// <summary>
        /// CMD's to be send to write current settings to HygroClip MFG
        /// </summary>
        public string[] Commands
        {
            get
            {
                // Ceiling of 52 / 26 is 2, giving one EWR per Data line, so both arrays have the
                // same length.
                int n_Count = (int)Math.Ceiling((double)LENGTH / (double)LINELENGTH);
                string[] ret = new string[n_Count];
                for (int n = 0; n < n_Count; n++)
                {
                    ret[n] = "EWR";
                }
                return ret;
            }
        }

        /// <summary>
        /// data to be send to write current settings to HygroClip MFG
        /// </summary>
        public string[] Data
        {
            get
            {
                // Copies the current property values into the buffer before formatting. Without
                // this call, the lines would carry whatever bytes the last SetData left.
                ERDSerializer.PutData(this, _Data);
                string[] ret = new string[(int)Math.Ceiling((double)LENGTH / (double)LINELENGTH)];
                for (int n = 0; n < ret.Length; n++)
                {
                    // Each line starts with "0;" and the four-digit address of its first byte, for
                    // example "0;0026;" for the second line.
                    string zeile = string.Format("0;{0:0000};", START + (n * LINELENGTH));
                    for (int k = 0; k < LINELENGTH; k++)
                    {
                        int adr = n * LINELENGTH + k;
                        // Ends a short final line at the buffer's end. With 52 bytes, both lines
                        // are full.
                        if (adr >= _Data.Length)
                            break;

                        // Each byte is written as three digits and a semicolon, so 7 becomes
                        // "007;".
                        zeile = $"{zeile}{_Data[adr]:000};";
                    }
                    ret[n] = zeile;
                }
                return ret;
            }
        }
        #endregion
        #endregion
        #region public properties

        #region Serializer-Properties part1

        /// <summary>
        /// Each ERDBit pairs a byte address from eAdr with a bit index inside that byte.
        /// </summary>
        [ERDBit((byte)eAdr.MFG_Bits1, 0)]
        public bool FixedValues { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 1)]
        public bool RS485 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 2)]
        public bool HighVoltageVCC { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 3)]
        public bool BatteryMeasure { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 4)]
        public bool IgnoreLanguage { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 6)]
        public bool LCD { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits1, 7)]
        public bool Backlight { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 0)]
        public bool AnalogOut1 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 1)]
        public bool AnalogOut2 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 2)]
        public bool Relais1 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 3)]
        public bool Relais2 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 4)]
        public bool AnalogRefValue1 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 5)]
        public bool AnalogRefValue2 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits2, 7)]
        public bool AwUnit { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 0)]
        public bool AdjustTemp { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 1)]
        public bool AdjustHumiSingle { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 2)]
        public bool AdjustHumiMultiple { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 3)]
        public bool PT1000 { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 4)]
        public bool TempHighRange { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 5)]
        public bool TempMeasure { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 6)]
        public bool HumiMeasure { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits3, 7)]
        public bool Guarding { get; set; }

        /// <summary>
        /// Bit0 gesetzt: Tastaturverwendung erlaubt
        /// Bit0 not set: Tastatur nicht verwendbar in der Hardware, also HygroClip-C ohne Knöpfe
        /// </summary>
        [ERDBit((byte)eAdr.MFG_Bits4, 0)]
        public bool Keys { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits4, 1)]
        public bool DisplayUpsideDown { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits4, 4)]
        public bool LoggingInternal { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits4, 6)]
        public bool Simulator { get; set; }

        [ERDBit((byte)eAdr.MFG_Bits4, 7)]
        public bool SensorQualityDisable { get; set; }

        #endregion

        #region Serializer-Properties part2

        /// <summary>
        /// From here on, whole values are mapped. The char and the four eKey values sit at
        /// consecutive addresses 4 to 8, one byte each.
        /// </summary>
        [ERDChar((byte)eAdr.MFG_ID)]
        public char IDChar { get; set; }

        [ERDEnum((byte)eAdr.MFG_Key1)]
        public eKey KeyP30 { get; set; }

        [ERDEnum((byte)eAdr.MFG_Key2)]
        public eKey KeyP31 { get; set; }

        [ERDEnum((byte)eAdr.MFG_Key3)]
        public eKey KeyP30P31 { get; set; }

        [ERDEnum((byte)eAdr.MFG_Key4)]
        public eKey KeyP32 { get; set; }

        [ERDSerialString((byte)eAdr.MFG_SerialNr, 10)]
        public string SerialNumber { get; set; }

        [ERDByte((byte)eAdr.MFG_ProdID)]
        public byte ProdID { get; set; }

        /// <summary>
        /// Covers addresses 19-22, the four bytes before MFG_ProdID at 23.
        /// </summary>
        [ERDDateTimeUInt32_2007((byte)eAdr.MFG_ProdDate)]
        public DateTime ProdDate { get; set; }

        /// <summary>
        /// Has no setter and no ERD attribute. It is recomputed on every read from ProdID and
        /// ProdDate through DeviceBase.FormatRPC.
        /// </summary>
        public string ProdIDString => DeviceBase.FormatRPC(ProdID, ProdDate);

        [ERDByte((byte)eAdr.MFG_HWVersion)]
        public byte HWVersion { get; set; }

        [ERDByte((byte)eAdr.MFG_DewPointSmoothing)]
        public byte DewPointSmoothing { get; set; }

        /// <summary>
        /// Its address, 25, comes before DewPointSmoothing at 26. Each property names its own
        /// address, so the order of declaration does not place it.
        /// </summary>
        [ERDByte((byte)eAdr.MFG_BaudrateDivider)]
        public byte BaudrateDivider { get; set; }

        [ERDString((byte)eAdr.MFG_Name, 12)]
        public string DeviceName { get; set; }

        /// <summary>
        /// Two-byte values: ADCFactor1 covers 39-40 and ADCFactor2 covers 41-42.
        /// </summary>
        [ERDShort((byte)eAdr.MFG_ADC1)]
        public short ADCFactor1 { get; set; }

        [ERDShort((byte)eAdr.MFG_ADC2)]
        public short ADCFactor2 { get; set; }

        /// <summary>
        /// Only bit 0 of byte 43 is mapped.
        /// </summary>
        [ERDBit((byte)eAdr.MFG_Quartz2MHz, 0)]
        public bool Quartz2MHz { get; set; }

        [ERDByteAsFloatFact20((byte)eAdr.MFG_SensorHub)]
        public float SensorHub { get; set; }

        /// <summary>
        /// Byte 50 sits after the reserve range 45-49, and MFG_Reserve3 fills the last byte, 51.
        /// </summary>
        [ERDByte((byte)eAdr.MFG_DeviceID)]
        public byte DeviceID { get; set; }

        #endregion
        #endregion
    }
}
