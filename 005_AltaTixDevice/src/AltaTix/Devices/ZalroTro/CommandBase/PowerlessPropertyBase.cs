/*
 * Reads the device's user settings block in one request and writes it back in numbered parts.
 * DeSerialize fills the properties in reply order. For writing, the caller sets each part index
 * with SetWritePart, which changes the first command byte, and then calls Serialize. When
 * Serialize runs for part 0, it builds the whole write image once. The image starts with the flags
 * and the CRC, followed by the settings body padded with 0xFF to 250 bytes, and the CRC is an
 * MPEG-2 CRC-32 over that padded body. Each Serialize call then hands out the next four bytes of
 * the image, so parts must be serialized starting at 0 and in ascending order.
 * GenerateHiddenCategories picks the property grid groups to hide.
 */
using System.ComponentModel;
using System.IO;
using AltaTix.Device;
using AltaTix.Device.HF5AEnums;
using AltaTix.Device.Protocol;
using AltaTix.Interfaces.Interface;

namespace AltaTix.Devices.ZalroTro.CommandBase;

/// <summary>
/// Reads common properties from the powerlessDevice.
/// </summary>
public class PowerlessPropertyBase : PropertyBase
{
    #region Attributes
    /// <summary>
    /// Written into PropertyFlags every time the write image is built, replacing the value that was
    /// read.
    /// </summary>
    const int PropertiesEditedFlag = 17083;

    /// <summary>
    /// Last index given to SetWritePart. A value of 0 makes Serialize rebuild the write image.
    /// </summary>
    int _PartIndex;
    /// <summary>
    /// One array, changed in place by SetWritePart, so every caller holding WriteCommand sees its
    /// first byte change.
    /// </summary>
    byte[] _WriteCommand;
    /// <summary>
    /// Used both as the second ReadCommand byte and as WritePartsCount.
    /// </summary>
    int _PartsCount;

    #endregion
    #region Properties
    [Browsable(false)]
    public UInt16 PropertyFlags { get; set; }

    [Browsable(false)]
    public UInt32 Crc32 { get; set; }
    [Browsable(false)]
    public byte EepromUserVersion { get; set; }

    /// <summary>
    /// Firmware Device Adjust identifier.
    /// </summary>
    [Browsable(false)]
    public byte FDA_Id { get; set; }

    /// <summary>
    /// Firmware Device Adjust date.
    /// </summary>
    [Browsable(false)]
    public DateTime FDA_Date { get; set; }

    #region Display
    [Category("Display")]
    public Calculation CalcSelection { get; set; }
    [Browsable(false)]
    public DisplayOnOff DisplayUnit3 { get; set; }
    #endregion

    #region Analog Out 1

    /// <summary>
    /// These raw selection and range bytes are read and written back unchanged; this class gives
    /// them no meaning.
    /// </summary>
    protected byte Output1SelectByte { get; set; }
    protected byte Output1RangeByte { get; set; }

    [Category("Analog Out 1")]
    public float Output1ScaleLow { get; set; }

    [Category("Analog Out 1")]
    public float Output1ScaleHi { get; set; }
    #endregion

    #region Analog Out 2

    protected byte Output2SelectByte { get; set; }
    protected byte Output2RangeByte { get; set; }

    [Category("Analog Out 2")]
    public float Output2ScaleLow { get; set; }

    [Category("Analog Out 2")]
    public float Output2ScaleHi { get; set; }
    #endregion

    #region UnitSelection
    protected byte UnitSelection1Byte { get; set; }
    protected byte UnitSelection2Byte { get; set; }
    protected byte UnitSelection3Byte { get; set; }
    #endregion
    #region RS485
    [Category("RS485")]
    public virtual UInt16 ModbusRTUAdress { get; set; }
    [Category("RS485")]
    public virtual ModbusByteOrder ModbusByteOrder { get; set; }
    [Category("RS485")]
    public virtual ModbusBaudrate ModbusBaudrate { get; set; }
    [Category("RS485")]
    public virtual ModbusParityBit ModbusParityBit { get; set; }
    [Category("RS485")]
    public virtual ModbusStopBit ModbusStopBit { get; set; }
    #endregion
    #endregion

    /// <summary>
    /// Holds the built write image. Its position moves four bytes forward on each Serialize call.
    /// </summary>
    MemoryStream _WriteStream = new MemoryStream();

    public PowerlessPropertyBase() : base()
    {
        _WriteCommand = new byte[] { 0x20, 0x01 };
        _PartsCount = 0x0C;
    }

    [Browsable(false)]
    public override byte[] ReadCommand => new byte[] { 0x20, (byte)_PartsCount };
    [Browsable(false)]
    public override byte[] WriteCommand => _WriteCommand;
    [Browsable(false)]
    public override int WritePartsCount => _PartsCount;

    #region Methods
    public override void SetWritePart(int index)
    {
        _PartIndex = index;
        // For example, index 0 gives 0x20, matching the initial command, and index 3 gives 0x23.
        _WriteCommand[0] = (byte)(index + 0x20);
    }

    public override void DeSerialize(MemoryStream ms)
    {
        // The read order fixes the layout: flags, CRC, versions, then settings. InitWriteStream
        // must write the same fields in the same order, including ScaleHi before ScaleLow.
        PropertyFlags = ms.ReadUShort();
        Crc32 = ms.ReadUInt();
        EepromUserVersion = ms.ReadBYTE();
        FDA_Id = ms.ReadBYTE();
        FDA_Date = ms.ReadDateTime();
        CalcSelection = (Calculation)ms.ReadBYTE();
        DisplayUnit3 = (DisplayOnOff)ms.ReadBYTE();
        Output1SelectByte = ms.ReadBYTE();
        Output1RangeByte = ms.ReadBYTE();
        Output1ScaleHi = ms.ReadFloat();
        Output1ScaleLow = ms.ReadFloat();
        Output2SelectByte = ms.ReadBYTE();
        Output2RangeByte = ms.ReadBYTE();
        Output2ScaleHi = ms.ReadFloat();
        Output2ScaleLow = ms.ReadFloat();
        UnitSelection1Byte = ms.ReadBYTE();
        UnitSelection2Byte = ms.ReadBYTE();
        UnitSelection3Byte = ms.ReadBYTE();
        ModbusRTUAdress = ms.ReadUShort();
        ModbusByteOrder = (ModbusByteOrder)ms.ReadBYTE();
        ModbusBaudrate = (ModbusBaudrate)ms.ReadBYTE();
        ModbusParityBit = (ModbusParityBit)ms.ReadBYTE();
        ModbusStopBit = (ModbusStopBit)ms.ReadBYTE();
    }

    public override void Serialize(MemoryStream ms)
    {
        // Datenstrom nur einmalig erzeugen
        if(_PartIndex == 0)
        {
            // Rebuilt at part 0 so edits made since the last write are included; later parts reuse
            // this image.
            InitWriteStream();
        }

        // Part n receives image bytes 4n to 4n+3 only when the parts run in order from 0; part 2,
        // for example, gets bytes 8 to 11.
        ms.WriteByte(_WriteStream.ReadBYTE());
        ms.WriteByte(_WriteStream.ReadBYTE());
        ms.WriteByte(_WriteStream.ReadBYTE());
        ms.WriteByte(_WriteStream.ReadBYTE());
    }

    void InitWriteStream()
    {
        _WriteStream = new MemoryStream();

        PropertyFlags = PropertiesEditedFlag; // immer setzen

        // The body excludes the flags and the CRC, since the CRC is computed over this body alone.
        using var ms = new MemoryStream();

        ms.Write(EepromUserVersion);
        ms.Write(FDA_Id);
        ms.Write(FDA_Date);

        ms.Write((byte)CalcSelection);
        ms.Write((byte)DisplayUnit3);

        ms.Write(Output1SelectByte);
        ms.Write(Output1RangeByte);
        ms.Write(Output1ScaleHi);
        ms.Write(Output1ScaleLow);

        ms.Write(Output2SelectByte);
        ms.Write(Output2RangeByte);
        ms.Write(Output2ScaleHi);
        ms.Write(Output2ScaleLow);

        ms.Write(UnitSelection1Byte);
        ms.Write(UnitSelection2Byte);
        ms.Write(UnitSelection3Byte);

        ms.Write(ModbusRTUAdress);
        ms.Write((byte)ModbusByteOrder);
        ms.Write((byte)ModbusBaudrate);
        ms.Write((byte)ModbusParityBit);
        ms.Write((byte)ModbusStopBit);

        // Pads the body to 250 bytes with 0xFF, so the CRC covers a fixed length; a body already
        // 250 bytes or longer is left as it is.
        while(ms.Length < 250)
            ms.WriteByte(0xFF);

        // The result is stored in the Crc32 property, so that property holds the value that is
        // written.
        CalculateCrc(ms.ToArray());

        // Flags and CRC go first, matching the order in which DeSerialize reads them.
        _WriteStream.Write(PropertyFlags);
        _WriteStream.Write(Crc32);

        // CopyTo starts at the current position, so ms must be rewound first. _WriteStream is
        // rewound so the first Serialize reads from byte 0.
        ms.Position = 0;
        ms.CopyTo(_WriteStream);
        _WriteStream.Position = 0;
    }

    private void CalculateCrc(byte[] buffer)
    {
        var crcCalculator = new Crc32();

        // Each byte is widened to uint because the CRC routine takes a uint array; the values stay
        // between 0 and 255.
        uint[] intBuff = Array.ConvertAll(buffer, c => (uint)c);

        Crc32 = crcCalculator.CRC32_MPEG_2(intBuff, intBuff.Length); // CRC berechnung: //MPEG-2 CRC-32;
    }

    public override void SetHiddenCategories()
    {
        HiddenCategories = GenerateHiddenCategories();
    }

    /// <summary>
    /// Returns a comma-terminated list of group names. For example, both features missing gives
    /// "Display,RS485 Settings,", and both present gives an empty string.
    /// </summary>
    protected virtual string GenerateHiddenCategories()
    {
        var hideDisplay = DisplayAvailable ? "" : "Display,";
        var hideRS485 = RS485Available ? "" : "RS485 Settings,";
        return hideDisplay + hideRS485;
    }

    #endregion
}
