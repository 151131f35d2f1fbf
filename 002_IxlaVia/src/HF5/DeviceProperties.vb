' Holds a device's settings as a 143-byte image of its memory starting at device address 42, and
' exposes each setting as a typed property that reads or writes its slice of that image through
' bit masks, single bytes, ASCII text or BitConverter values. A read reply goes into SetData,
' which fills the image, and the properties then edit it in place. GetData and WriteCommand turn
' the image back into write frames. WriteMode decides whether those frames carry the first 135
' bytes of settings or only the eight update-stamp bytes after them. GetHiddenProperties uses a
' DeviceMFG object's feature flags to list properties that should not be shown.
Imports System.ComponentModel
Imports System.Text
Imports System.Xml.Serialization

Namespace HF5
  ''' <summary>
  ''' ExpandableObjectConverter lets a property grid show this object as an expandable node, with
  ''' the Category attributes below grouping its properties.
  ''' </summary>
  <TypeConverter(GetType(ExpandableObjectConverter))>
  Public Class DeviceProperties
    Implements IReadProperty, IWriteProperty, IHiddenProperties, IWriteProtection

    ''' <summary>
    ''' Device address of Data(0). Every eAdr offset maps to device address ADDRESS plus the offset,
    ''' so LockStatus at offset 126 sits at address 168.
    ''' </summary>
    Protected Const ADDRESS = 42
    ''' <summary>
    ''' Number of bytes fetched by ReadCommand and expected by SetData. It also sizes Data, giving
    ''' indices 0 to 142.
    ''' </summary>
    Protected Const READLENGTH = 143
    ''' <summary>
    ''' Bytes sent in WRITE_PROPERTIES mode: offsets 0 to 134, up to and including the password. The
    ''' eight bytes from offset 135 (UpdateDate and Update_ID) go out only in WRITE_UPDATE_FDA mode.
    ''' </summary>
    Protected Const WRITELENGTH = 135
    ''' <summary>
    ''' Shared backing image that every setting property reads and writes directly. Properties that
    ''' share an offset, such as MeasureIntervall and Hf52Intervall, therefore see each other's
    ''' changes.
    ''' </summary>
    Protected Data(READLENGTH - 1) As Byte

    ''' <summary>
    ''' Selects which frames WriteCommand and GetData build. It starts at WRITE_PROPERTIES, the zero
    ''' value.
    ''' </summary>
    Private m_WriteMode As eWriteMode

    ''' <summary>
    ''' Excluded from XML, so an object loaded from a file starts in WRITE_PROPERTIES mode.
    ''' </summary>
    <Category("Write-Settings"), XmlIgnore>
    Public Property WriteMode As eWriteMode
      Get
        Return m_WriteMode
      End Get
      Set(value As eWriteMode)
        m_WriteMode = value
      End Set
    End Property


    ''' <summary>
    ''' Byte offsets into Data, not device addresses. Multi-byte fields run up to the next entry;
    ''' for example, FixValue1 covers 26 to 29 and Description covers 13 to 24.
    ''' </summary>
    Enum eAdr
      Bits1 = 0
      Bits2 = 1
      UnitHumi = 2
      UnitHumiString = 3
      UnitTemp = 5
      UnitPressure = 6
      UnitEnthalpie = 7
      UnitConc1 = 8
      UnitConc2 = 9
      LightTimeout = 10
      LcdKontrast = 11
      LCDBacklight = 12
      Description = 13
      Interval = 25
      FixValue1 = 26
      FixValue2 = 30
      AutoPowerOff = 34
      Endstufe = 35
      Out1Select = 36
      Out1Reserve = 37
      Out1LowRange = 38
      Out1HighRange = 40
      Out2Select = 42
      Out2Reserve = 43
      Out2LowRange = 44
      Out2HighRange = 46
      Reserve3 = 48
      CalcSelect = 60
      AlarmEnable = 61
      Alarm1Lo = 62
      Alarm1Hi = 66
      Alarm1Hy = 70
      Alarm2Lo = 74
      Alarm2Hi = 78
      Alarm2Hy = 82
      Alarm3Lo = 86
      Alarm3Hi = 90
      Alarm3Hy = 94
      Pressure = 98
      ProbeDescription = 102
      FDADate = 114
      FDA_ID = 118
      Reserve4 = 122
      LockStatus = 126
      LockPassword = 127
      UpdateDate = 135
      Update_ID = 139
    End Enum

    Enum eWriteMode
      WRITE_PROPERTIES = 0
      WRITE_UPDATE_FDA = 1
    End Enum

    Enum ePowerOff
      Off
      Delay1min
      Delay5min
      Delay15min
      Delay30min
      Delay45min
      Delay60min
    End Enum

    ''' <summary>
    ''' Byte-based so a value fits the single byte stored at offset 36 or 42.
    ''' </summary>
    Enum eDataSelect As Byte
      Unused
      Humi
      Temp
      Calc
    End Enum

    Enum eEndstufe
      Endstufe0_1V
      Endstufe0_5V
      Endstufe0_10V
      Endstufe0_20mA
      Endstufe4_20mA
    End Enum

    ''' <summary>
    ''' These values match the eUnit codes for the same units, so Unit_C and UNIT_C are both 3. The
    ''' pressure, enthalpy and concentration unit enums below follow the same numbering.
    ''' </summary>
    Enum eTempUnit
      Unit_C = 3
      Unit_F = 4
    End Enum

    Enum eKey
      NONE
      MENU
      UP
      DOWN
      ENTER
    End Enum

    Enum eAmbiPressUnit
      Unit_HPA = 5
      Unit_InHG = 6
      Unit_PSI = 7
    End Enum

    Enum eEnthalpyUnit
      Unit_KJKG = 8
      Unit_BTU_LB = 9
    End Enum

    Enum eConcVolUnit
      Unit_G_M3 = 10
      Unit_GR_FT3 = 11
    End Enum

    Enum eConcWeightUnit
      Unit_G_KG = 12
      Unit_GR_LB = 13
    End Enum

    ''' <summary>
    ''' Code stored at offset 60. CalcUnitString groups these codes to pick the unit text.
    ''' </summary>
    Enum eCalculation As Byte
      CALC_NONE = 0
      CALC_DEWPOINT_DP = 1
      CALC_FROSTPOINT_FP = 2
      CALC_WETBULB_Tw = 3
      CALC_ENTHALPY_H = 4
      CALC_VAPOR_CONC_Dv = 5
      CALC_SPEC_HUMI_Q = 6
      CALC_MIXING_RATIO_R = 7
      CALC_CONC_AT_SAT_Dvs = 8
      CALC_PARTIAL_PR_E = 9
      CALC_SATURATION_PR_Ew = 10
    End Enum

    Public Enum eBaudrate As Byte
      Baud19200
      Baud57600
    End Enum

    ''' <summary>
    ''' Each value is the interval in seconds and is stored unchanged in the Interval byte.
    ''' </summary>
    Public Enum eHf52Intervall
      Interval_20s = 20
      Interval_30s = 30
      Interval_40s = 40
      Interval_50s = 50
      Interval_60s = 60
    End Enum

    Public Enum eUnit As Byte
      UNIT_NONE = 0
      UNIT_HUMI = 1
      UNIT_HUMI_AW = 2
      UNIT_C = 3
      UNIT_F = 4
      UNIT_hPa = 5
      UNIT_InHG = 6
      UNIT_PSI = 7
      UNIT_kJkg = 8
      UNIT_BTUlb = 9
      UNIT_gm3 = 10
      UNIT_grft3 = 11
      UNIT_gkg = 12
      UNIT_grlb = 13
      UNIT_USER = 100
    End Enum

    <Category("Display")>
    <DisplayName("TrendEnable")>
    Public Property TrendEnable As Boolean
      Get
        ' Byte 0 is a flag byte. Each Boolean property of the Display and FixValue groups owns one
        ' bit, from &H1 here up to &H80 for ShowSerialInStatusLine.
        If (Data(0) And &H1) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H1
        Else
          ' Clearing uses And Not, so the other seven flags in byte 0 keep their values.
          Data(0) = Data(0) And Not &H1
        End If
      End Set
    End Property

    <Category("Display")>
    Public Property MenuEnable As Boolean
      Get
        If (Data(0) And &H2) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H2
        Else
          Data(0) = Data(0) And Not &H2
        End If
      End Set
    End Property

    <Category("Display")>
    Public Property ShowCalc As Boolean
      Get
        If (Data(0) And &H4) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H4
        Else
          Data(0) = Data(0) And Not &H4
        End If
      End Set
    End Property

    <Category("Display")>
    Public Property ShowAccurate As Boolean
      Get
        If (Data(0) And &H8) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H8
        Else
          Data(0) = Data(0) And Not &H8
        End If
      End Set
    End Property

    <Category("FixValueHumi")>
    Public Property FixValue1Enable As Boolean
      Get
        If (Data(0) And &H10) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H10
        Else
          Data(0) = Data(0) And Not &H10
        End If
      End Set
    End Property

    <Category("FixValueHumi")>
    Public Property FixValue1 As Single
      Get
        ' Reads the four bytes at offsets 26 to 29 as an IEEE single in BitConverter's host byte
        ' order. The setter copies the same four bytes back.
        Return BitConverter.ToSingle(Data, eAdr.FixValue1)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.FixValue1, 4)
      End Set
    End Property

    <Category("FixValueTemp")>
    Public Property FixValue2Enable As Boolean
      Get
        If (Data(0) And &H20) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H20
        Else
          Data(0) = Data(0) And Not &H20
        End If
      End Set
    End Property

    <Category("FixValueTemp")>
    Public Property FixValue2 As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.FixValue2)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.FixValue2, 4)
      End Set
    End Property


    ''' <summary>
    ''' Bit &amp;H40 of byte 0.
    ''' </summary>
    <Category("FixValueNoProbe")>
    <Description("Ab FW Version 1.1")>
    Public Property FixValueIfNoProbe As Boolean
      Get
        If (Data(0) And &H40) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H40
        Else
          Data(0) = Data(0) And Not &H40
        End If
      End Set
    End Property

    <Description("Ab FW Version 2.2")>
    <XmlIgnore>
    Public Property ShowSerialInStatusLine As Boolean
      Get
        If (Data(0) And &H80) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(0) = Data(0) Or &H80
        Else
          Data(0) = Data(0) And Not &H80
        End If
      End Set
    End Property

    ' Byte-Adress 1

    <Category("Device")>
    Public Property UseHygroclipAlarm As Boolean
      Get
        ' Byte 1 holds two more flags: bit &H1 here and &H2 for LoadCompensation. Both setters
        ' leave the other bits of byte 1 unchanged.
        If (Data(1) And &H1) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(1) = Data(1) Or &H1
        Else
          Data(1) = Data(1) And Not &H1
        End If
      End Set
    End Property

    <Category("Output")>
    Public Property LoadCompensation As Boolean
      Get
        If (Data(1) And &H2) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(1) = Data(1) Or &H2
        Else
          Data(1) = Data(1) And Not &H2
        End If
      End Set
    End Property

    ''' <summary>
    ''' Stored as one byte at offset 12.
    ''' </summary>
    Public Enum eBacklight As Byte
      AllwaysOff
      AllwaysOn
      OnAfterKeyPress
    End Enum

    <XmlIgnore>
    Public Property UnitHumi As eUnit
      Get
        ' Stored as one raw byte. An undefined code is returned as its number rather than failing.
        Return Data(eAdr.UnitHumi)
      End Get
      Set(ByVal value As eUnit)
        Data(eAdr.UnitHumi) = value
      End Set
    End Property

    <Category("Unit")>
    Public Property UnitHumiString As String
      Get
        Dim ascii As New ASCIIEncoding
        ' Two ASCII bytes at offsets 3 and 4, with padding spaces trimmed off. The setter pads
        ' short strings so both bytes are rewritten; for example, "%" is stored as "% ".
        Return ascii.GetString(Data, eAdr.UnitHumiString, 2).Trim
      End Get
      Set(value As String)
        ' Only the first two characters are stored, and characters outside ASCII are encoded as
        ' '?'.
        value = value.PadRight(2)
        Dim ascii As New ASCIIEncoding
        ascii.GetBytes(value, 0, 2, Data, eAdr.UnitHumiString)
      End Set
    End Property


    <Category("Unit")>
    Public Property UnitTemp As eTempUnit
      Get
        Return Data(eAdr.UnitTemp)
      End Get
      Set(ByVal value As eTempUnit)
        Data(eAdr.UnitTemp) = value
      End Set
    End Property

    <Category("Unit")>
    Public Property UnitPressure As eAmbiPressUnit
      Get
        Return Data(eAdr.UnitPressure)
      End Get
      Set(ByVal value As eAmbiPressUnit)
        Data(eAdr.UnitPressure) = value
      End Set
    End Property

    <Category("Unit")>
    Public Property UnitEnthalpy As eEnthalpyUnit
      Get
        Return Data(eAdr.UnitEnthalpie)
      End Get
      Set(ByVal value As eEnthalpyUnit)
        Data(eAdr.UnitEnthalpie) = value
      End Set
    End Property

    <Category("Unit")>
    Public Property UnitConcentration1 As eConcVolUnit
      Get
        Return Data(eAdr.UnitConc1)
      End Get
      Set(ByVal value As eConcVolUnit)
        Data(eAdr.UnitConc1) = value
      End Set
    End Property

    <Category("Unit")>
    Public Property UnitConcentration2 As eConcWeightUnit
      Get
        Return Data(eAdr.UnitConc2)
      End Get
      Set(ByVal value As eConcWeightUnit)
        Data(eAdr.UnitConc2) = value
      End Set
    End Property

    <Category("Unit")>
    Public ReadOnly Property TempUnitString As String
      Get
        ' Returns "?" for any byte other than the two known codes, such as the zero of a fresh
        ' image.
        If UnitTemp = eTempUnit.Unit_C Then Return "°C"
        If UnitTemp = eTempUnit.Unit_F Then Return "°F"
        Return "?"
      End Get
    End Property

    <Category("Unit")>
    Public ReadOnly Property PressureUnitString As String
      Get
        If UnitPressure = DeviceProperties.eAmbiPressUnit.Unit_HPA Then Return "hPa"
        If UnitPressure = DeviceProperties.eAmbiPressUnit.Unit_InHG Then Return "Inch HG"
        If UnitPressure = DeviceProperties.eAmbiPressUnit.Unit_PSI Then Return "PSI"
        Return "?"
      End Get
    End Property

    <Category("Unit")>
    Public ReadOnly Property CalcUnitString As String
      Get
        ' Picks the unit text by calculation group. Dew point, frost point and wet-bulb results
        ' reuse TempUnitString, and the pressure results reuse PressureUnitString. Concentrations
        ' read their own unit byte; for example, CALC_MIXING_RATIO_R with a stored UnitConc2 of 12
        ' gives "g/kg".
        If Calculation = eCalculation.CALC_DEWPOINT_DP Or Calculation = eCalculation.CALC_FROSTPOINT_FP Or Calculation = eCalculation.CALC_WETBULB_Tw Then Return TempUnitString
        If Calculation = eCalculation.CALC_ENTHALPY_H Then
          If UnitEnthalpy = eEnthalpyUnit.Unit_KJKG Then Return "kJ/kg"
          If UnitEnthalpy = eEnthalpyUnit.Unit_BTU_LB Then Return "BTU/lb"
          Return "?"
        End If
        If Calculation = eCalculation.CALC_PARTIAL_PR_E Or Calculation = eCalculation.CALC_SATURATION_PR_Ew Then Return PressureUnitString
        If Calculation = eCalculation.CALC_VAPOR_CONC_Dv Or Calculation = eCalculation.CALC_CONC_AT_SAT_Dvs Then
          If UnitConcentration1 = eConcVolUnit.Unit_G_M3 Then Return "g/m3"
          If UnitConcentration1 = eConcVolUnit.Unit_GR_FT3 Then Return "gr/ft3"
          Return "?"
        End If
        If Calculation = eCalculation.CALC_SPEC_HUMI_Q Or Calculation = eCalculation.CALC_MIXING_RATIO_R Then
          If UnitConcentration2 = eConcWeightUnit.Unit_G_KG Then Return "g/kg"
          If UnitConcentration2 = eConcWeightUnit.Unit_GR_LB Then Return "gr/lb"
          Return "?"
        End If
        ' CALC_NONE and any code outside 1 to 10 give an empty string rather than "?".
        Return ""
      End Get
    End Property


    ' Byte-Adress 10

    <Category("Display")>
    Public Property BacklightTimeout As Byte
      Get
        Return Data(eAdr.LightTimeout)
      End Get
      Set(ByVal value As Byte)
        Data(eAdr.LightTimeout) = value
      End Set
    End Property

    '' Byte-Adress 11

    <Category("Display")>
    Public Property Kontrast As Byte
      Get
        Return Data(eAdr.LcdKontrast)
      End Get
      Set(ByVal value As Byte)
        Data(eAdr.LcdKontrast) = value
      End Set
    End Property

    '' Byte-Adress 12

    <Category("Display")>
    Public Property Backlight As eBacklight
      Get
        Return Data(eAdr.LCDBacklight)
      End Get
      Set(ByVal value As eBacklight)
        Data(eAdr.LCDBacklight) = value
      End Set
    End Property

    '' Byte-Adress 13 ... 24

    <Category("Device")>
    Public Property Description As String
      Get
        Dim ascii As New ASCIIEncoding
        ' Twelve ASCII bytes at offsets 13 to 24. Trim removes the space padding written by the
        ' setter and by the constructor.
        Return ascii.GetString(Data, eAdr.Description, 12).Trim
      End Get
      Set(value As String)
        ' Strings longer than twelve characters are cut to their first twelve.
        value = value.PadRight(12)
        Dim ascii As New ASCIIEncoding
        ascii.GetBytes(value, 0, 12, Data, eAdr.Description)
      End Set
    End Property

    '' Byte-Adress 25

    <Category("Display")>
    Public Property MeasureIntervall As Byte
      Get
        ' Raw view of offset 25, the same byte that Hf52Intervall reads through its enum.
        Return Data(eAdr.Interval)
      End Get
      Set(value As Byte)
        Data(eAdr.Interval) = Math.Min(value, Byte.MaxValue)
      End Set
    End Property

    <Category("Display")>
    Public Property Hf52Intervall As eHf52Intervall
      Get
        ' Any stored byte other than 20, 30, 40, 50 or 60 is reported as 20 s. For example, a zero
        ' byte shows Interval_20s, while the stored byte stays as it is until the setter runs.
        Dim tmp = CType(Data(eAdr.Interval), eHf52Intervall)
        If Not [Enum].IsDefined(GetType(eHf52Intervall), tmp) Then
          tmp = eHf52Intervall.Interval_20s
        End If
        Return tmp
      End Get
      Set(ByVal value As eHf52Intervall)
        ' CByte keeps the count of seconds, and all five defined values fit in a byte.
        Data(eAdr.Interval) = CByte(value)
      End Set
    End Property

    ' Byte-Adress 34
    <Category("Device")>
    <Description("Ab FW Version 2.3")>
    Public Property AutoPowerOff As ePowerOff
      Get
        Return Data(eAdr.AutoPowerOff)
      End Get
      Set(ByVal value As ePowerOff)
        Data(eAdr.AutoPowerOff) = value
      End Set
    End Property

    ' Byte-Adress 35
    <Category("Output")>
    <Description("Ab FW Version 1.6")>
    Public Property Endstufe As eEndstufe
      Get
        Return Data(eAdr.Endstufe)
      End Get
      Set(ByVal value As eEndstufe)
        Data(eAdr.Endstufe) = value
      End Set
    End Property


    ' Byte-Adress 36
    <Category("Output")>
    Public Property Out1Select As eDataSelect
      Get
        Return Data(eAdr.Out1Select)
      End Get
      Set(ByVal value As eDataSelect)
        Data(eAdr.Out1Select) = value
      End Set
    End Property

    '' Byte-Adress 38

    <Category("Output")>
    Public Property Out1Low As Short
      Get
        ' Reads offsets 38 and 39 as a signed 16-bit value in BitConverter's host order. The
        ' setter writes the same two bytes one at a time, so offsets 37 and 40 are not touched.
        Return BitConverter.ToInt16(Data, eAdr.Out1LowRange)
      End Get
      Set(ByVal value As Short)
        Dim tmp As Byte() = BitConverter.GetBytes(value)
        Data(eAdr.Out1LowRange) = tmp(0)
        Data(eAdr.Out1LowRange + 1) = tmp(1)
      End Set
    End Property

    '' Byte-Adress 40

    <Category("Output")>
    Public Property Out1Hi As Short
      Get
        Return BitConverter.ToInt16(Data, eAdr.Out1HighRange)
      End Get
      Set(ByVal value As Short)
        Dim tmp As Byte() = BitConverter.GetBytes(value)
        Data(eAdr.Out1HighRange) = tmp(0)
        Data(eAdr.Out1HighRange + 1) = tmp(1)
      End Set
    End Property

    '' Byte-Adress 42

    <Category("Output")>
    Public Property Out2Select As eDataSelect
      Get
        Return Data(eAdr.Out2Select)
      End Get
      Set(ByVal value As eDataSelect)
        Data(eAdr.Out2Select) = value
      End Set
    End Property

    '' Byte-Adress 44

    <Category("Output")>
    Public Property Out2Low As Short
      Get
        Return BitConverter.ToInt16(Data, eAdr.Out2LowRange)
      End Get
      Set(ByVal value As Short)
        Dim tmp As Byte() = BitConverter.GetBytes(value)
        Data(eAdr.Out2LowRange) = tmp(0)
        Data(eAdr.Out2LowRange + 1) = tmp(1)
      End Set
    End Property

    '' Byte-Adress 46

    <Category("Output")>
    Public Property Out2Hi As Short
      Get
        Return BitConverter.ToInt16(Data, eAdr.Out2HighRange)
      End Get
      Set(ByVal value As Short)
        Dim tmp As Byte() = BitConverter.GetBytes(value)
        Data(eAdr.Out2HighRange) = tmp(0)
        Data(eAdr.Out2HighRange + 1) = tmp(1)
      End Set
    End Property

    '' Byte-Adress 60

    <Category("Device")>
    Public Property Calculation As eCalculation
      Get
        Return Data(eAdr.CalcSelect)
      End Get
      Set(ByVal value As eCalculation)
        Data(eAdr.CalcSelect) = value
      End Set
    End Property

    '' Byte-Adress 61

    <Category("Alarm Humi")>
    Public Property Alarm1Enable As Boolean
      Get
        ' Offset 61 is a second flag byte. Alarms 1, 2 and 3 own bits &H1, &H2 and &H4, and the
        ' setters leave the upper bits as they were.
        If (Data(eAdr.AlarmEnable) And &H1) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) Or &H1
        Else
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) And Not &H1
        End If
      End Set
    End Property

    <Category("Alarm Temp")>
    Public Property Alarm2Enable As Boolean
      Get
        If (Data(eAdr.AlarmEnable) And &H2) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) Or &H2
        Else
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) And Not &H2
        End If
      End Set
    End Property

    <Category("Alarm Calc")>
    Public Property Alarm3Enable As Boolean
      Get
        If (Data(eAdr.AlarmEnable) And &H4) > 0 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) Or &H4
        Else
          Data(eAdr.AlarmEnable) = Data(eAdr.AlarmEnable) And Not &H4
        End If
      End Set
    End Property
    'Byte-Adress 62
    <Category("Alarm Humi")>
    Public Property Alarm1Low As Single
      Get
        ' Each alarm has low, high and hysteresis singles in consecutive four-byte slots. Alarm 1
        ' spans offsets 62 to 73, and alarm 3 ends at offset 97.
        Return BitConverter.ToSingle(Data, eAdr.Alarm1Lo)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm1Lo, 4)
      End Set
    End Property

    <Category("Alarm Humi")>
    Public Property Alarm1Hi As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm1Hi)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm1Hi, 4)
      End Set
    End Property

    <Category("Alarm Humi")>
    Public Property Alarm1Hy As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm1Hy)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm1Hy, 4)
      End Set
    End Property

    '' Byte-Adress 74

    <Category("Alarm Temp")>
    Public Property Alarm2Low As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm2Lo)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm2Lo, 4)
      End Set
    End Property

    <Category("Alarm Temp")>
    Public Property Alarm2Hi As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm2Hi)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm2Hi, 4)
      End Set
    End Property

    <Category("Alarm Temp")>
    Public Property Alarm2Hy As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm2Hy)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm2Hy, 4)
      End Set
    End Property
    '' Byte-Adress 86

    <Category("Alarm Calc")>
    Public Property Alarm3Low As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm3Lo)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm3Lo, 4)
      End Set
    End Property

    <Category("Alarm Calc")>
    Public Property Alarm3Hi As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm3Hi)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm3Hi, 4)
      End Set
    End Property

    <Category("Alarm Calc")>
    Public Property Alarm3Hy As Single
      Get
        Return BitConverter.ToSingle(Data, eAdr.Alarm3Hy)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Alarm3Hy, 4)
      End Set
    End Property

    <Category("Device")>
    Public Property PressureConst As Single
      Get
        ' Four-byte single at offsets 98 to 101.
        Return BitConverter.ToSingle(Data, eAdr.Pressure)
      End Get
      Set(value As Single)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Pressure, 4)
      End Set
    End Property

    <Category("Device")>
    Public Property ProbeDescription As String
      Get
        Dim ascii As New ASCIIEncoding
        ' Twelve ASCII bytes at offsets 102 to 113, padded and trimmed the same way as
        ' Description.
        Return ascii.GetString(Data, eAdr.ProbeDescription, 12).Trim
      End Get
      Set(value As String)
        value = value.PadRight(12)
        Dim ascii As New ASCIIEncoding
        ascii.GetBytes(value, 0, 12, Data, eAdr.ProbeDescription)
      End Set
    End Property

    <XmlIgnore>
    <Category("FDA")>
    Public Property FDADate As Date
      Get
        ' The timestamp is a count of five-second steps from the base DateTime built below. An
        ' all-ones value is mapped to zero, so an unset field shows the base itself. For example,
        ' a stored 17280 is 86400 s, exactly one day after the base.
        Dim sec As UInteger = BitConverter.ToUInt32(Data, eAdr.FDADate)
        If sec = UInteger.MaxValue Then sec = 0
        Return New DateTime(2000, 1, 1).AddSeconds(CLng(sec) * 5)
      End Get
      Set(value As Date)
        ' DateDiff gives whole seconds, and the division by 5 yields a Double that is rounded on
        ' conversion: 62 s gives 12.4 and stores 12, while 63 s gives 12.6 and stores 13. A value
        ' before the base gives a negative count, which cannot convert to UInteger and throws.
        Dim sec As UInteger = DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), value) / 5
        Dim tmp = BitConverter.GetBytes(sec)
        Array.Copy(tmp, 0, Data, eAdr.FDADate, 4)
      End Set
    End Property

    <XmlIgnore>
    <Category("FDA")>
    Public Property FDA_ID As Integer
      Get
        ' Four bytes at offsets 118 to 121. They lie below WRITELENGTH, so they go out with the
        ' normal settings frames.
        Return BitConverter.ToInt32(Data, eAdr.FDA_ID)
      End Get
      Set(value As Integer)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.FDA_ID, 4)
      End Set
    End Property

    <XmlIgnore>
    <Category("FDA")>
    Public Property UpdateDate As Date
      Get
        ' Same five-second encoding as FDADate, but at offsets 135 to 138, which only the
        ' WRITE_UPDATE_FDA frame sends.
        Dim sec As UInteger = BitConverter.ToUInt32(Data, eAdr.UpdateDate)
        If sec = UInteger.MaxValue Then sec = 0
        Return New DateTime(2000, 1, 1).AddSeconds(CLng(sec) * 5)
      End Get
      Set(value As Date)
        Dim sec As UInteger = DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), value) / 5
        Dim tmp = BitConverter.GetBytes(sec)
        Array.Copy(tmp, 0, Data, eAdr.UpdateDate, 4)
      End Set
    End Property

    <XmlIgnore>
    <Category("FDA")>
    Public Property Update_ID As Integer
      Get
        ' The last four bytes of the image, offsets 139 to 142.
        Return BitConverter.ToInt32(Data, eAdr.Update_ID)
      End Get
      Set(value As Integer)
        Dim tmp = BitConverter.GetBytes(value)
        Array.Copy(tmp, 0, Data, eAdr.Update_ID, 4)
      End Set
    End Property

    ''' <summary>
    ''' Kept outside Data, so it is never read from or written to the device. It is carried only by
    ''' XML serialization.
    ''' </summary>
    Private m_FileVersion As String

    <Category("Version")>
    Public Property FileVersion As String
      Get
        Return m_FileVersion
      End Get
      Set(value As String)
        m_FileVersion = value
      End Set
    End Property

    <XmlIgnore>
    Public Property Protection As Boolean Implements IWriteProtection.Protection
      Get
        ' Only a stored 1 counts as locked; any other byte reads as unlocked. The setter writes
        ' only 0 or 1.
        If Data(eAdr.LockStatus) = 1 Then Return True
        Return False
      End Get
      Set(ByVal value As Boolean)
        If value Then
          Data(eAdr.LockStatus) = 1
        Else
          Data(eAdr.LockStatus) = 0
        End If
      End Set
    End Property

    <XmlIgnore>
    Public Property Password As String Implements IWriteProtection.Password
      Get
        Dim ascii As New ASCIIEncoding
        ' Eight ASCII bytes at offsets 127 to 134. NUL bytes are stripped first and then spaces,
        ' so both zero-filled and space-padded passwords read back without padding.
        Dim pw = ascii.GetString(Data, eAdr.LockPassword, 8).Trim(Chr(0))
        If pw > "" Then pw = pw.Trim
        Return pw
      End Get
      Set(ByVal value As String)
        ' Pads to eight characters with spaces and stores only the first eight, so a longer
        ' password is cut.
        value = value.PadRight(8)
        Dim ascii As New ASCIIEncoding
        ascii.GetBytes(value, 0, 8, Data, eAdr.LockPassword)
      End Set
    End Property

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
      Get
        ' Joins Read_Page with the start address and length, each formatted to three digits. The
        ' result is "ERD " plus Read_Page plus ";042;143;".
        Return "ERD " & DeviceMFG.Read_Page & ";" & Format(ADDRESS, "000") & ";" & Format(READLENGTH, "000") & ";"
      End Get
    End Property

    <Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
      Get
        ' floor(143/26) is 5, so the array has indices 0 to 6: six page writes of up to 26 bytes
        ' plus one closing slot. This matches the seven slots GetData fills.
        Dim komm(Math.Floor(READLENGTH / 26) + 1) As String
        If m_WriteMode = eWriteMode.WRITE_PROPERTIES Then
          Dim i As Integer
          Dim x As Integer = Math.Floor(READLENGTH / 26)
          For i = 0 To x
            komm(i) = DeviceMFG.Write_Page
          Next
          ' After the loop i is 6, so "TST" goes into the last slot, the one GetData fills with
          ' "18;".
          komm(i) = "TST"
        Else
          ' Update mode uses a single write, matching GetData's single frame.
          ReDim komm(0)
          komm(0) = DeviceMFG.Write_Page
        End If
        Return komm
      End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
      Try
        ' A reply is expected as 143 semicolon-terminated values. The trailing separator produces
        ' a 144th empty part, which is why the length test uses READLENGTH + 1 and the loop stops
        ' one short.
        Dim tmppart As String() = DataString.Split(";")
        ' A reply with any other part count is ignored, and Data keeps its previous contents.
        If tmppart.Length = READLENGTH + 1 Then
          Dim i As Integer
          For i = 0 To tmppart.Length - 2
            ' Val parses the decimal text, and the result is narrowed to a byte. A value outside 0
            ' to 255 throws, and bytes written before that point stay overwritten when the catch
            ' reports the error.
            Data(i) = Val(tmppart(i))
          Next
        End If
      Catch ex As Exception
        ExceptionHandling(ex.Message, ex.StackTrace)
      End Try
    End Sub

    Public Function GetData() As String() Implements IWriteProperty.GetData
      ' Same seven slots as WriteCommand.
      Dim komm(Math.Floor(READLENGTH / 26) + 1) As String
      Try
        Dim i As Integer
        If m_WriteMode = eWriteMode.WRITE_PROPERTIES Then
          Dim j As Integer
          For i = 0 To Math.Floor(READLENGTH / 26)
            ' Each frame starts with "0;" and its four-digit device address: 42, 68, 94, 120, 146
            ' and 172 for chunks 0 to 5.
            komm(i) = "0;" & Format(ADDRESS + (i * 26), "0000") & ";"
            For j = 0 To 25
              ' Stops at WRITELENGTH, so the last chunk (offsets 130 to 134) carries only five
              ' bytes, and nothing from offset 135 on is sent in this mode.
              If (26 * i) + j < WRITELENGTH Then
                komm(i) &= Format(Data((26 * i) + j), "000") & ";"
              Else
                Exit For
              End If
            Next
          Next
          ' i is 6 after the outer loop, so the closing "18;" lands in the final slot.
          komm(i) = "18;"
        Else
          ReDim komm(0)
          ' 0177 is ADDRESS + WRITELENGTH (42 + 135), the device address of UpdateDate. The loop
          ' then appends offsets 135 to 142, which are UpdateDate and Update_ID.
          komm(0) = "0;0177;"
          For i = WRITELENGTH To WRITELENGTH + 7
            komm(0) &= Format(Data(i), "000") & ";"
          Next
        End If
        GetData = komm
      Catch ex As Exception
        ' On failure the partly filled array is still returned, with unfilled slots left as
        ' Nothing.
        ExceptionHandling(ex.Message, ex.StackTrace)
        GetData = komm
      End Try
    End Function

    Sub New()
      ' Writing spaces through the setters fills the text fields with ASCII blanks rather than
      ' zero bytes. Trim would not remove NUL characters, so without this the getters would return
      ' them before any device data arrives.
      Description = Space(12)
      ProbeDescription = Space(12)
      UnitHumiString = Space(2)
    End Sub

    Public Function GetHiddenProperties(factoryObject As IReadProperty) As String Implements IHiddenProperties.GetHiddenProperties
      ' factoryObject must be a DeviceMFG, because the cast fails for any other IReadProperty.
      Dim tmp = CType(factoryObject, DeviceMFG)
      Dim ret As New StringBuilder
      ' Each missing hardware feature adds its property names, each followed by a comma, and an
      ' empty result means nothing is hidden. For example, a device without either DAC gets
      ' "Out1Select,Out1Low,Out1Hi,Out2Select,Out2Low,Out2Hi,".
      If Not tmp.DAC1Enable Then
        ret.Append("Out1Select,Out1Low,Out1Hi,")
      End If
      If Not tmp.DAC2Enable Then
        ret.Append("Out2Select,Out2Low,Out2Hi,")
      End If
      If Not tmp.BackLight Then
        ret.Append("BacklightTimeout,BackLight,")
      End If
      If Not tmp.EndstufeChangeable Then
        ret.Append("Endstufe,")
      End If
      If Not tmp.BatteryMeasure Then
        ret.Append("AutoPowerOff,")
      End If
      Return ret.ToString
    End Function
  End Class


End Namespace
