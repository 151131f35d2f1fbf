/*
 * Maps the 42-byte manufacturing block at device address 0 onto feature flags, key assignments,
 * device name, serial number, production date and IDs. For reading, the reply to ReadCommand goes
 * to SetData, which parses it into _Data and lets ERDSerializer.TakeData fill the attributed
 * properties by offset. For writing, Data runs ERDSerializer.PutData and then splits _Data into
 * lines, each paired with one "EWR" from Commands.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HF5;

[XmlRoot("DeviceMFG")]
public class HF5MFG : IReadObject, IWriteObject
{
    /// <summary>
    /// Byte offsets of the fields. The serial number at 32, with length 10, runs to byte 41, the
    /// last byte of the block.
    /// </summary>
    private enum eAdr
    {
        MFG_Bits1 = 0,
        MFG_Bits2 = 1,
        MFG_ID = 2,
        MFG_Device = 3,
        MFG_Key1 = 4,
        MFG_Key2 = 5,
        MFG_Key3 = 6,
        MFG_Key4 = 7,
        MFG_Name = 8,
        MFG_HWVersion = 20,
        MFG_HWReserve1 = 21,
        MFG_ProdDate = 23,
        MFG_ProdID = 27,
        MFG_ADCFactor = 28,
        MFG_HWReserve2 = 30,
        MFG_SerialNr = 32
    }


    /// <summary>
    /// Values held by the four key properties at offsets 4 to 7.
    /// </summary>
    public enum eKeys
    {
        KEY_NONE = 0,
        KEY_MENU = 1,
        KEY_UP = 2,
        KEY_DOWN = 3,
        KEY_ENTER = 4
    }

    private static readonly int START = 0;
    /// <summary>
    /// This gives two write lines: 26 bytes under "0;0000;" and 16 bytes under "0;0026;".
    /// </summary>
    private static readonly int LENGTH = 42;
    private static readonly int LINELENGTH = 26;
    private readonly byte[] _Data;

    public HF5MFG()
    {
        _Data = new byte[LENGTH];
    }

    #region ERD Members

    // MFG 
    [ERDBit((int)eAdr.MFG_Bits1, 0)]
    public bool DAC1Enable { get; set; }

    /// <summary>
    /// Like DAC1Enable, each flag takes one bit of byte 0, and bits 0 to 6 are in use.
    /// </summary>
    [ERDBit((int)eAdr.MFG_Bits1, 1)]
    public bool DAC2Enable { get; set; }

    [ERDBit((int)eAdr.MFG_Bits1, 2)]
    public bool IsCurrentLoop { get; set; }

    [ERDBit((int)eAdr.MFG_Bits1, 3)]
    public bool BatteryMeasure { get; set; }

    [ERDBit((int)eAdr.MFG_Bits1, 4)]
    public bool BackLight { get; set; }

    [ERDBit((int)eAdr.MFG_Bits1, 5)]
    public bool DisplayUpsideDown { get; set; }

    [ERDBit((int)eAdr.MFG_Bits1, 6)]
    public bool EndstufeChangeable { get; set; }

    [ERDChar((int)eAdr.MFG_ID)] public char IDChar { get; set; }


    [ERDSerialString((int)eAdr.MFG_SerialNr, 10)]
    public string SerialNumber { get; set; }

    /// <summary>
    /// Occupies bytes 8 to 19, ending just before HWVersion at 20.
    /// </summary>
    [ERDString((int)eAdr.MFG_Name, 12)]
    public string DeviceName { get; set; }

    /// <summary>
    /// The date has to fit in bytes 23 to 26, because ProdID starts at 27.
    /// </summary>
    [ERDDateTimeUInt32_2007_5S((int)eAdr.MFG_ProdDate)]
    public DateTime ProdDate { get; set; }

    [ERDByte((int)eAdr.MFG_ProdID)] public byte ProdID { get; set; }

    /// <summary>
    /// Computed from ProdID and ProdDate. It has no ERD attribute, so it is neither read from nor
    /// written to the block.
    /// </summary>
    public string ProdIDString => DeviceBase.FormatRPC(ProdID, ProdDate);

    [ERDByte((int)eAdr.MFG_Device)] public byte DeviceType { get; set; }

    /// <summary>
    /// Tasten P30 und P31 gleichzeitig auswertbar
    /// </summary>
    [ERDEnum((int)eAdr.MFG_Key1)]
    public eKeys KeyP30P31 { get; set; }

    /// <summary>
    /// Taste P30 auswertbar
    /// </summary>
    [ERDEnum((int)eAdr.MFG_Key2)]
    public eKeys KeyP30 { get; set; }

    /// <summary>
    /// Taste P31 auswertbar
    /// </summary>
    [ERDEnum((int)eAdr.MFG_Key3)]
    public eKeys KeyP31 { get; set; }

    /// <summary>
    /// Taste P32 auswertbar
    /// </summary>
    [ERDEnum((int)eAdr.MFG_Key4)]
    public eKeys KeyP32 { get; set; }

    /// <summary>
    /// Occupies bytes 28 and 29, just before MFG_HWReserve2 at 30.
    /// </summary>
    [ERDShort((int)eAdr.MFG_ADCFactor)] public short UBattFactor { get; set; }

    [ERDByte((int)eAdr.MFG_HWVersion)] public byte HWVersion { get; set; }

    #endregion

    #region IDriverMessageTranslator Members

    public string ReadCommand => string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);

    /// <summary>
    /// Sets the data from the device
    /// </summary>
    public void SetData(string data)
    {
        // Entries past the 42nd are ignored, and a shorter reply leaves the remaining bytes of
        // _Data as they were.
        var sArray = data.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        for (var i = 0; i < sArray.Length; i++)
        {
            if (_Data.Length <= i)
                break;
            _Data[i] = byte.Parse(sArray[i]);
        }

        ERDSerializer.TakeData(this, _Data);
    }

    public string[] Commands
    {
        get
        {
            var linecount = (int)Math.Ceiling((float)LENGTH / LINELENGTH);
            var commands = new string[linecount];
            for (var ind = 0; ind < linecount; ind++)
                commands[ind] = "EWR";
            return commands;
        }
    }

    public string[] Data
    {
        get
        {
            // Refreshes _Data from the properties so the lines carry the current values.
            ERDSerializer.PutData(this, _Data);
            var data = new string[(int)Math.Ceiling((float)LENGTH / LINELENGTH)];
            for (var ind = 0; ind < data.Length; ind++)
            {
                var sBuffer = string.Format("0;{0:0000};", START + (ind * LINELENGTH));
                for (var ind1 = 0; ind1 < LINELENGTH; ind1++)
                {
                    var index = (ind * LINELENGTH) + ind1;
                    if (index >= _Data.Length)
                        break;
                    sBuffer = string.Format("{0}{1:000};", sBuffer, _Data[index]);
                }

                data[ind] = sBuffer;
            }

            return data;
        }
    }

    #endregion
}
