' Holds a 25-byte image of the device's settings block, starting at device address 18 (&H12), and
' exposes it as typed properties. These cover language, measurement units, date and time formats,
' two calculation selections, backlight, buzzer and a pressure value. Multi-byte fields are kept
' high byte first and converted by the private helpers. A read loads all 25 bytes with one
' request, but a write sends only three ranges: bytes 0 to 6, byte 10 and bytes 14 to 24, so bytes
' 7 to 9 and 11 to 13 are never written back. The enums at the end list the values stored in those
' fields.
Imports System.ComponentModel

Namespace HP32
Public Class DeviceProperties
    Implements IReadProperty, IWriteProperty


    ''' <summary>
    ''' Data(i) corresponds to device address 18 + i, and GetData relies on this mapping for its
    ''' three packet addresses.
    ''' </summary>
    Private Const Address As Integer = &H12
    Private Data() As Byte


    Public Sub New()
        ' Upper bound 24 gives 25 bytes, ending with the four-byte Pressure that starts at index
        ' 21.
        ReDim Data(24)
    End Sub

    '1. Byte
    <Category("Device")> Property LanguageSelect As eLanguageSelect
        Get
            ' Reads bytes 0 and 1 as one high-byte-first Int16 and converts it to the enum; a
            ' number with no matching member still comes through as that number.
            Return GetInvertedInt16(0)
        End Get
        Set(value As eLanguageSelect)
            SetInvertedInt16(0, value)
        End Set
    End Property

    ''' <summary>
    ''' eUnitDistance
    ''' </summary>
    ''' <remarks>
    ''' 3. Byte
    ''' Meter    0
    ''' Feet     1
    ''' </remarks>
    <Category("Unit")> Property UnitDistance As eUnitDistance
        Get
            ' The single-byte unit fields sit at indexes 2 to 5, and each stored byte is returned
            ' as the enum without a range check.
            Return Data(2)
        End Get
        Set(value As eUnitDistance)
            Data(2) = value
        End Set
    End Property

    ''' <summary>
    ''' eUnitTemp
    ''' </summary>
    ''' <remarks>
    ''' 4. Byte
    ''' Celsius   0
    ''' Fahrenheit  1
    ''' </remarks>
    <Category("Unit")> Property UnitTemp As eUnitTemp
        Get
            Return Data(3)
        End Get
        Set(value As eUnitTemp)
            Data(3) = value
        End Set
    End Property

    ''' <summary>
    ''' eUnitPressure
    ''' </summary>
    ''' <remarks>
    ''' 5. Byte
    ''' hPa   0
    ''' mmHg  1
    ''' </remarks>
    <Category("Unit")> Property UnitPressure As eUnitPressure
        Get
            Return Data(4)
        End Get
        Set(value As eUnitPressure)
            Data(4) = value
        End Set
    End Property

    ''' <summary>
    ''' eUnitWeight
    ''' </summary>
    ''' <remarks>
    ''' 6. Byte
    ''' kg  0
    ''' lb  1
    ''' </remarks>
    <Category("Unit")> Property UnitWeight As eUnitWeight
        Get
            Return Data(5)
        End Get
        Set(value As eUnitWeight)
            Data(5) = value
        End Set
    End Property

    ''' <summary>
    ''' eDateFormat
    ''' </summary>
    ''' <remarks>
    ''' 7. Byte
    ''' DIN   0
    ''' ISO   1
    ''' US    2
    ''' </remarks>
    <Category("Device")> Property TimeDateFormat As eDateFormat
        Get
            Return Data(6)
        End Get
        Set(value As eDateFormat)
            Data(6) = value
        End Set
    End Property

    ''' <summary>
    ''' eTimeFormat
    ''' </summary>
    ''' <remarks>
    ''' 11. Byte
    ''' T24H    0
    ''' T12H    1
    ''' </remarks>
    <Category("Device")> Property TimeTimeFormat As eTimeFormat
        Get
            Return Data(10)
        End Get
        Set(value As eTimeFormat)
            Data(10) = value
        End Set
    End Property

    '15. Byte
    <Category("Calculation")> Property CalcSelect1 As eCalcSelect
        Get
            ' CalcSelect1 and CalcSelect2 are each two bytes, high byte first, at indexes 14–15
            ' and 16–17.
            Return GetInvertedInt16(14)
        End Get
        Set(value As eCalcSelect)
            SetInvertedInt16(14, value)
        End Set
    End Property

    '17. Byte
    <Category("Calculation")> Property CalcSelect2 As eCalcSelect
        Get
            Return GetInvertedInt16(16)
        End Get
        Set(value As eCalcSelect)
            SetInvertedInt16(16, value)
        End Set
    End Property

    ''' <summary>
    ''' 19. Byte
    ''' </summary>
    <Category("Device")> Property Backlight As Short
        Get
            Return GetInvertedInt16(18)
        End Get
        Set(value As Short)
            SetInvertedInt16(18, value)
        End Set
    End Property

    <Category("Device")> Property BuzzerEnable As Boolean
        Get
            ' Any nonzero byte counts as enabled; the setter writes 1 or 0.
            Return Data(20)
        End Get
        Set(value As Boolean)
            Data(20) = If(value, 1, 0)
        End Set
    End Property

    <Category("Calculation")> Property Pressure As Single
        Get
            ' Reads the four bytes at indexes 21 to 24, stored high byte first, which are reversed
            ' before BitConverter.ToSingle reads them.
            Return GetInvertedFloat(21)
        End Get
        Set(value As Single)
            SetInvertedFloat(21, value)
        End Set
    End Property

#Region "IRead"
    <Browsable(False)>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' Reads the whole block with "ERD 0;0018;025;".
            Return String.Format("ERD 0;{0:0000};{1:000};", Address, Data.Length)
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim Tokens() As String = DataString.Split(";")
            ' Fills Data from index 0 in reply order and ignores the empty token after the final
            ' ';'. More than 25 values or a non-numeric token raises, and the exception is
            ' reported through Communication.ExceptionHandling with the earlier bytes already
            ' updated.
            For idx = 0 To Tokens.Length - 2
                Data(idx) = Byte.Parse(Tokens(idx))
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "IWrite"
    <Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            ' Returns three fixed "EWR" entries to match the three packets from GetData by index.
            Dim result(2) As String
            For idx = 0 To result.Length - 1
                result(idx) = "EWR"
            Next
            Return result
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim result(2) As String

        ' First packet: address 0018 followed by bytes 0 to 6, covering language, the units and
        ' the date format.
        Dim Value As String = String.Format("0;{0:0000};", Address)
        For idx = 0 To 6
            Value = String.Format("{0}{1:000};", Value, Data(idx))
        Next
        result(0) = Value

        ' Second packet: address 0028 (18 + 10), carrying only byte 10, the time format.
        Value = String.Format("0;{0:0000};", Address + 10)
        For idx = 10 To 10
            Value = String.Format("{0}{1:000};", Value, Data(idx))
        Next
        result(1) = Value

        ' Third packet address 32 equals 18 + 14, so bytes 14 to 24 land at the same device
        ' addresses they were read from.
        Value = String.Format("0;{0:0000};", 32)
        For idx = 14 To 24
            Value = String.Format("{0}{1:000};", Value, Data(idx))
        Next
        result(2) = Value

        Return result
    End Function
#End Region

    Private Function GetInvertedInt16(ByVal dataIdx As Integer) As Int16
        Dim aValue As Int16
        Dim bytes(1) As Byte
        Array.Copy(Data, dataIdx, bytes, 0, 2)
        ' Reversal turns the device's high-byte-first order into the little-endian order
        ' BitConverter expects, so 00 02 reads as 2.
        Array.Reverse(bytes)
        aValue = BitConverter.ToInt16(bytes, 0)
        Return aValue
    End Function

    Private Sub SetInvertedInt16(ByVal dataIdx As Integer, ByVal value As Int16)
        Dim bytes() As Byte = BitConverter.GetBytes(value)
        ' Stores the value high byte first, the inverse of GetInvertedInt16.
        Array.Reverse(bytes)
        Array.Copy(bytes, 0, Data, dataIdx, 2)
    End Sub

    Private Function GetInvertedFloat(ByVal dataIdx As Integer) As Single
        Dim aValue As Single
        Dim bytes(3) As Byte
        Array.Copy(Data, dataIdx, bytes, 0, 4)
        Array.Reverse(bytes)
        aValue = BitConverter.ToSingle(bytes, 0)
        Return aValue
    End Function

    Private Sub SetInvertedFloat(ByVal dataIdx As Integer, ByVal value As Single)
        Dim bytes() As Byte = BitConverter.GetBytes(value)
        ' Applies the same byte reversal to the four bytes of a Single before they are stored.
        Array.Reverse(bytes)
        Array.Copy(bytes, 0, Data, dataIdx, 4)
    End Sub


#Region "ENUMS"

    ''' <summary>
    ''' eLanguageSelect
    ''' </summary>
    Public Enum eLanguageSelect As Short
        Language0 = &H0
        Language1 = &H1
        Language2 = &H2
        Language3 = &H3
    End Enum

    ''' <summary>
    ''' eUnitDistance
    ''' </summary>
    Public Enum eUnitDistance As Byte
        Meter = &H0
        Feet = &H1
    End Enum

    ''' <summary>
    ''' eUnitTemp
    ''' </summary>
    Public Enum eUnitTemp As Byte
        Celsius = &H0
        Fahrenheit = &H1
    End Enum

    ''' <summary>
    ''' eUnitPressure
    ''' </summary>
    Public Enum eUnitPressure As Byte
        hPa = &H0
        mmHg = &H1
    End Enum

    ''' <summary>
    ''' eUnitWeight
    ''' </summary>
    Public Enum eUnitWeight As Byte
        kg = &H0
        lb = &H1
    End Enum

    ''' <summary>
    ''' eDateFormat
    ''' </summary>
    Public Enum eDateFormat As Byte
        DIN = &H0
        ISO = &H1
        US = &H2
    End Enum

    ''' <summary>
    ''' eTimeFormat
    ''' </summary>
    Public Enum eTimeFormat As Byte
        T24H = &H0
        T12H = &H1
    End Enum

    ''' <summary>
    ''' eCalcSelect
    ''' </summary>
    Public Enum eCalcSelect As Short
        DewPoint_Dp = 0
        FrostPoint_Fp = 1
        WetBulpTemp_Tw = 2
        Enthalpy_h = 3
        VaporConcentration_Dv = 4
        SpecificHumdity_Q = 5
        MixingRatioByWeight_R = 6
        VaporPressure_E = 7
        SaturationVaporPressure_Ew = 8
        SaturationVaporDensity_SVD = 9
    End Enum

#End Region

End Class
End Namespace
