/*
 * Holds the 50-byte DAC calibration block at device address 200 and can recompute one output's
 * Low/High pair from two measurements. SetData parses a semicolon-separated reply into _Data and
 * calls ERDSerializer.TakeData, which fills the attributed properties from their byte offsets. The
 * Data getter first calls ERDSerializer.PutData and then splits _Data into write lines, and
 * Commands supplies one "EWR" per line. DACNumber and Endstufe choose the pair that the get, set
 * and CalcDACAdjust methods use, so set them before calling those methods.
 */
using System;
using System.Xml.Serialization;
using ZaldaRo.Driver.Attributes;

namespace ZaldaRo.Driver.A3000.HF5;

[XmlRoot("DeviceCalibrationData")]
public class HF5DACAdjust : IReadObject, IWriteObject
{
    /// <summary>
    /// Byte offsets inside the block. Every value is two bytes wide, so the offsets step by 2, and
    /// Load2Komp at 36 ends at byte 37.
    /// </summary>
    private enum eAdr
    {
        ADCRef = 0,
        Out1_1_Low = 2,
        Out1_1_High = 4,
        Out2_1_Low = 6,
        Out2_1_High = 8,
        Out1_5_Low = 10,
        Out1_5_High = 12,
        Out2_5_Low = 14,
        Out2_5_High = 16,
        Out1_10_Low = 18,
        Out1_10_High = 20,
        Out2_10_Low = 22,
        Out2_10_High = 24,
        Out1_20_Low = 26,
        Out1_20_High = 28,
        Out2_20_Low = 30,
        Out2_20_High = 32,
        Load1Komp = 34,
        Load2Komp = 36
    }

    /// <summary>
    /// The enum order is the index into the fStufe and fStart tables in CalcDACAdjust, so
    /// reordering the entries means changing those tables too.
    /// </summary>
    public enum eEndstufe
    {
        Endstufe_1V,
        Endstufe_5V,
        Endstufe_10V,
        Endstufe_20mA,
        Zweileiter
    }

    /// <summary>
    /// Device address of the block. It is used in ReadCommand, giving "ERD 0;200;050;", and as the
    /// base address of each write line.
    /// </summary>
    private static readonly int START = 200;
    private static readonly int LENGTH = 50;
    /// <summary>
    /// With LENGTH 50 this gives two write lines: 26 bytes at 200 and 24 bytes at 226.
    /// </summary>
    private static readonly int LINELENGTH = 26;
    /// <summary>
    /// Byte image shared by SetData and the Data getter. It keeps its contents between calls.
    /// </summary>
    private readonly byte[] _Data;

    public HF5DACAdjust()
    {
        _Data = new byte[LENGTH];
    }

    #region ERD Members

    [ERDUShort((int)eAdr.ADCRef)]
    public ushort ADCReference { get; set; }

    [ERDUShort((int)eAdr.Out1_1_Low)]
    public ushort Out1_1V_Low { get; set; }

    [ERDUShort((int)eAdr.Out1_1_High)]
    public ushort Out1_1V_High { get; set; }

    [ERDUShort((int)eAdr.Out2_1_Low)]
    public ushort Out2_1V_Low { get; set; }

    [ERDUShort((int)eAdr.Out2_1_High)]
    public ushort Out2_1V_High { get; set; }

    [ERDUShort((int)eAdr.Out1_5_Low)]
    public ushort Out1_5V_Low { get; set; }

    [ERDUShort((int)eAdr.Out1_5_High)]
    public ushort Out1_5V_High { get; set; }

    [ERDUShort((int)eAdr.Out2_5_Low)]
    public ushort Out2_5V_Low { get; set; }

    [ERDUShort((int)eAdr.Out2_5_High)]
    public ushort Out2_5V_High { get; set; }

    [ERDUShort((int)eAdr.Out1_10_Low)]
    public ushort Out1_10V_Low { get; set; }

    [ERDUShort((int)eAdr.Out1_10_High)]
    public ushort Out1_10V_High { get; set; }

    [ERDUShort((int)eAdr.Out2_10_Low)]
    public ushort Out2_10V_Low { get; set; }

    [ERDUShort((int)eAdr.Out2_10_High)]
    public ushort Out2_10V_High { get; set; }

    [ERDUShort((int)eAdr.Out1_20_Low)]
    public ushort Out1_20mA_Low { get; set; }

    [ERDUShort((int)eAdr.Out1_20_High)]
    public ushort Out1_20mA_High { get; set; }

    [ERDUShort((int)eAdr.Out2_20_Low)]
    public ushort Out2_20mA_Low { get; set; }

    [ERDUShort((int)eAdr.Out2_20_High)]
    public ushort Out2_20mA_High { get; set; }

    [ERDShort((int)eAdr.Load1Komp)]
    public short Load1Factor { get; set; }
    [ERDShort((int)eAdr.Load2Komp)]
    public short Load2Factor { get; set; }

    #endregion

    #region create calibration values

    /// <summary>
    /// A value of 0 selects the Out1 properties, and any other value selects Out2.
    /// </summary>
    public int DACNumber { get; set; }

    public eEndstufe Endstufe { get; set; }

    /// <summary>
    /// Measured output that belongs to the stored Low raw value, as MesswertOben belongs to the
    /// High one. CalcDACAdjust needs the two to differ.
    /// </summary>
    public float MesswertUnten { get; set; }

    public float MesswertOben { get; set; }

    /// <summary>
    /// Zweileiter shares the 20mA slot, and an Endstufe outside the enum returns 0. GetHighValue
    /// uses the same selection for the High values.
    /// </summary>
    public int GetLowValue()
    {
        if (DACNumber == 0)
        {
            return Endstufe switch
            {
                eEndstufe.Endstufe_1V => Out1_1V_Low,
                eEndstufe.Endstufe_5V => Out1_5V_Low,
                eEndstufe.Endstufe_10V => Out1_10V_Low,
                eEndstufe.Endstufe_20mA => Out1_20mA_Low,
                eEndstufe.Zweileiter => Out1_20mA_Low,
                _ => 0
            };
        }

        return Endstufe switch
        {
            eEndstufe.Endstufe_1V => Out2_1V_Low,
            eEndstufe.Endstufe_5V => Out2_5V_Low,
            eEndstufe.Endstufe_10V => Out2_10V_Low,
            eEndstufe.Endstufe_20mA => Out2_20mA_Low,
            eEndstufe.Zweileiter => Out2_20mA_Low,
            _ => 0
        };
    }

    public int GetHighValue()
    {
        if (DACNumber == 0)
        {
            return Endstufe switch
            {
                eEndstufe.Endstufe_1V => Out1_1V_High,
                eEndstufe.Endstufe_5V => Out1_5V_High,
                eEndstufe.Endstufe_10V => Out1_10V_High,
                eEndstufe.Endstufe_20mA => Out1_20mA_High,
                eEndstufe.Zweileiter => Out1_20mA_High,
                _ => 0
            };
        }

        return Endstufe switch
        {
            eEndstufe.Endstufe_1V => Out2_1V_High,
            eEndstufe.Endstufe_5V => Out2_5V_High,
            eEndstufe.Endstufe_10V => Out2_10V_High,
            eEndstufe.Endstufe_20mA => Out2_20mA_High,
            eEndstufe.Zweileiter => Out2_20mA_High,
            _ => 0
        };
    }

    /// <summary>
    /// Writes to the same slot that GetLowValue reads, so a set followed by a get returns the value
    /// just set. An unknown Endstufe writes nothing.
    /// </summary>
    public void SetLowValue(ushort lowValue)
    {
        if (DACNumber == 0)
            switch (Endstufe)
            {
                case eEndstufe.Endstufe_1V:
                    Out1_1V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_5V:
                    Out1_5V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_10V:
                    Out1_10V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_20mA:
                    Out1_20mA_Low = lowValue;
                    break;
                case eEndstufe.Zweileiter:
                    Out1_20mA_Low = lowValue;
                    break;
            }
        else
            switch (Endstufe)
            {
                case eEndstufe.Endstufe_1V:
                    Out2_1V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_5V:
                    Out2_5V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_10V:
                    Out2_10V_Low = lowValue;
                    break;
                case eEndstufe.Endstufe_20mA:
                    Out2_20mA_Low = lowValue;
                    break;
                case eEndstufe.Zweileiter:
                    Out2_20mA_Low = lowValue;
                    break;
            }
    }

    public void SetHighValue(ushort highValue)
    {
        if (DACNumber == 0)
            switch (Endstufe)
            {
                case eEndstufe.Endstufe_1V:
                    Out1_1V_High = highValue;
                    break;
                case eEndstufe.Endstufe_5V:
                    Out1_5V_High = highValue;
                    break;
                case eEndstufe.Endstufe_10V:
                    Out1_10V_High = highValue;
                    break;
                case eEndstufe.Endstufe_20mA:
                    Out1_20mA_High = highValue;
                    break;
                case eEndstufe.Zweileiter:
                    Out1_20mA_High = highValue;
                    break;
            }
        else
            switch (Endstufe)
            {
                case eEndstufe.Endstufe_1V:
                    Out2_1V_High = highValue;
                    break;
                case eEndstufe.Endstufe_5V:
                    Out2_5V_High = highValue;
                    break;
                case eEndstufe.Endstufe_10V:
                    Out2_10V_High = highValue;
                    break;
                case eEndstufe.Endstufe_20mA:
                    Out2_20mA_High = highValue;
                    break;
                case eEndstufe.Zweileiter:
                    Out2_20mA_High = highValue;
                    break;
            }
    }

    public void SetLoadFactor(short value)
    {
        if (DACNumber == 0)
            Load1Factor = value;
        else
            Load2Factor = value;
    }

    /// <summary>
    /// Treats the stored Low and High values as two points on a line through MesswertUnten and
    /// MesswertOben, and extrapolates them to the stage's range ends. Example for Endstufe_1V: Low
    /// 5000, High 45000 and measured values 100 and 900 give a slope of 40000/800 = 50. High
    /// becomes 45000 + 50·(1000−900) = 50000 and Low becomes 5000 − 50·(100−0) = 0, and the method
    /// returns true. If High would exceed 65535 or Low would fall below 0, it returns false without
    /// storing anything.
    /// </summary>
    public bool CalcDACAdjust()
    {
        var fNeigung = 0.0f;
        var fMess = 0.0f;
        var fErg = 0.0f;
        // Upper range end for each Endstufe, indexed by its enum value.
        var fStufe = new float[] { 1000, 5000, 10000, 20000, 20000 };
        // Lower range start for each Endstufe. Only Zweileiter starts above 0, at 4000.
        var fStart = new float[] { 0, 0, 0, 0, 4000 };
        try
        {
            fErg = GetLowValue();
            fMess = GetHighValue();
            // Equal measured values make this a float division by zero. It yields infinity or NaN
            // rather than an exception, and such results end in a false return.
            fNeigung = (fMess - fErg) / (MesswertOben - MesswertUnten);
            fMess += fNeigung * (fStufe[(int)Endstufe] - MesswertOben);
            fErg -= fNeigung * (MesswertUnten - fStart[(int)Endstufe]);
            if (fMess > 65535)
                return false;
            if (fErg < 0)
                return false;
            // Convert.ToUInt16 rounds to the nearest integer. It throws OverflowException for NaN
            // or for values outside the ushort range, and the catch turns that into false.
            SetLowValue(Convert.ToUInt16(fErg));
            SetHighValue(Convert.ToUInt16(fMess));
            return true;
        }
        catch (Exception)
        {
            return false;
        }
    }

    #endregion

    #region IDriverMessageTranslator Members

    public string ReadCommand => string.Format("ERD 0;{0:000};{1:000};", START, LENGTH);

    /// <summary>
    /// Each semicolon-separated entry is parsed as a decimal byte. Entries past the 50th are
    /// ignored, and an entry outside 0 to 255 makes byte.Parse throw.
    /// </summary>
    public void SetData(string data)
    {
        var adr = data.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        for (var ind = 0; ind < adr.Length; ind++)
        {
            if (_Data.Length <= ind)
                break;
            _Data[ind] = byte.Parse(adr[ind]);
        }

        // Also runs after a short reply, in which case the bytes not covered by the reply keep
        // their earlier contents.
        ERDSerializer.TakeData(this, _Data);
    }

    public string[] Commands
    {
        get
        {
            // The ceiling of 50/26 is 2, which matches the number of lines Data produces, since
            // each line needs its own EWR.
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
            // Copies the current property values into _Data first, so the lines carry changes made
            // by the set methods or by CalcDACAdjust.
            ERDSerializer.PutData(this, _Data);
            var data = new string[(int)Math.Ceiling((float)LENGTH / LINELENGTH)];
            for (var ind = 0; ind < data.Length; ind++)
            {
                // Each line starts with a four-digit address, such as "0;0200;" or "0;0226;",
                // followed by three-digit bytes such as "005;".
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
