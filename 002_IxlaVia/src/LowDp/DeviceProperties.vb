' Holds the 99-byte settings block at address 43 and presents its bytes as typed, categorized
' properties for editing in a property grid. eAdr gives the offsets: flag bits in the first two
' bytes, alarm and fix limits as four-byte Singles, and fixed-width ASCII text padded with spaces.
' SetData loads the block only from a string with exactly the expected field count, and the
' properties edit the buffer in place. GetData cuts the buffer into four address-tagged write
' lines plus a final "1;0;0;" line, which matches the "TST" entry at the end of WriteCommand.
' Protection and Password map the lock byte and an eight-character field.
Imports System.Text

Namespace LowDp
''' <summary>
''' Property of device
''' </summary>
<Serializable()> _
<System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter)), _
System.ComponentModel.Description("Properties")> _
Public Class DeviceProperties
    Implements IReadProperty, IWriteProperty, IWriteProtection
    ''' <summary>
    ''' Block start. ReadCommand gives "ERD 0;043;099;", and GetData tags its chunks 0043, 0069,
    ''' 0095 and 0121.
    ''' </summary>
    Protected Const ADDRESS As Integer = 43
    ''' <summary>
    ''' 99 bytes. The eAdr offsets end with Reserve at 83..98, and SetData accepts only strings of
    ''' exactly LENGTH+1 fields.
    ''' </summary>
    Protected Const LENGTH As Integer = 99

    ''' <summary>
    ''' Buffer shared by all properties and open to subclasses. It is Nothing until the constructor
    ''' sizes it, so every property needs New to have run.
    ''' </summary>
    Protected Data() As Byte

    ''' <summary>
    ''' Stored as a raw byte at CalcSelect. A fresh instance holds 0, which matches neither member.
    ''' </summary>
    Public Enum eCalculation
        CALC_DEWPOINT_DP = 1
        CALC_FROSTPOINT_FP = 2
    End Enum

    ''' <summary>
    ''' Stored at UnitTemp. 0 is the value in a fresh buffer, so new objects read as Celcius.
    ''' </summary>
    Public Enum eTempUnit
        Celcius = 0
        Farenheit = 1
    End Enum

    ''' <summary>
    ''' Status input 1
    ''' </summary>
    ''' <remarks>
    ''' Last time used in BILU1
    ''' </remarks>
    Public Enum eAdr
        ''' <summary>Fixed status bits (BITS1)see BILU1 for details</summary>
        Bits1 = 0
        ''' <summary>Fixed status bits (BITS2) see BILU1 for details</summary>
        Bits2 = 1
        CalcSelect = 2
        UnitTemp = 3
        ''' <summary>Fix value 1</summary>
        Fix1 = 4
        ''' <summary>Fix value 2</summary>
        Fix2 = 8
        ''' <summary>Alarm values</summary>
        Alarm1Lo = 12
        ''' <summary>Alarm values</summary>
        Alarm1Hi = 16
        ''' <summary>hysteresis values</summary>
        Alarm1Hy = 20
        ''' <summary>Alarm values</summary>
        Alarm2Lo = 24
        ''' <summary>Alarm values</summary>
        Alarm2Hi = 28
        ''' <summary>hysteresis values</summary>
        Alarm2Hy = 32

        ''' <summary>Alarm values</summary>
        Alarm3Lo = 36
        ''' <summary>Alarm values</summary>
        Alarm3Hi = 40
        ''' <summary>hysteresis values</summary>
        Alarm3Hy = 44

        ''' <summary>units</summary>
        UnitHumi = 48
        ''' <summary>Zero compensation set value</summary>
        ZeroComp = 50
        ''' <summary>
        ''' Twelve ASCII bytes, 51..62, used by Description.
        ''' </summary>
        Description = 51
        ''' <summary>Protocoll, command mode</summary>
        ProtocollMode = 63
        StartChar = 64
        Stopchar = 65

        ''' <summary>user datas for display</summary>
        UserData1 = 66
        ''' <summary>user datas for display</summary>
        UserData2 = 67
        UserData3 = 68
        ''' <summary>
        ''' Only a byte value of 1 here is reported as locked by Protection.
        ''' </summary>
        LockStatus = 69
        ''' <summary>encrypted, get devicepassword class </summary>
        LockPassword = 70
        UserDataSeparator = 78
        ''' <summary>
        ''' QueryString spans 79..82, and Reserve takes 83..98 up to LENGTH.
        ''' </summary>
        QueryString = 79
        Reserve = 83
    End Enum


    ''' <summary>
    '''     Enable fixvalue 1
    ''' </summary>
    <System.ComponentModel.Category("FixValue")> _
    Public Property FixValue1Enable() As Boolean
        Get
            ' Bits1 packs flags by mask: &H1 and &H2 for the fix values, &H4 for the humidity
            ' limit, &H10, &H20 and &H40 for alarms 1 to 3, and &H80 for zero compensation. &H8
            ' has no property here. Any nonzero masked result counts as set.
            If (Data(eAdr.Bits1) And &H1) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Or sets only this bit and And Not clears only it, so the other flags in Bits1
                ' survive. For example, clearing &H4 from &H15 gives &H11.
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H1
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H1
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enable fixvalue 2
    ''' </summary>
    <System.ComponentModel.Category("FixValue")> _
    Public Property FixValue2Enable() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H2) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H2
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H2
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enables humi depending limits
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property EnableHumiLimit() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H4) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H4
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H4
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enable alarm 1
    ''' </summary>
    <System.ComponentModel.Category("Alarm Humi")> _
    Public Property Alarm1Enable() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H10) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H10
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H10
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enable alarm 2
    ''' </summary>
    <System.ComponentModel.Category("Alarm Temp")> _
    Public Property Alarm2Enable() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H20) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H20
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H20
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enable alarm 3
    ''' </summary>
    <System.ComponentModel.Category("Alarm Calc")> _
    Public Property Alarm3Enable() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H40) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H40
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H40
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enable zero compensation
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property ZeroCompEnable() As Boolean
        Get
            If (Data(eAdr.Bits1) And &H80) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits1) = Data(eAdr.Bits1) Or &H80
            Else
                Data(eAdr.Bits1) = Data(eAdr.Bits1) And Not &H80
            End If
        End Set
    End Property

    ''' <summary>
    '''     Enables trend measurement
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property TrendEnable() As Boolean
        Get
            ' Only bit &H1 of Bits2 is mapped. The other seven bits pass through SetData and
            ' GetData unchanged.
            If (Data(eAdr.Bits2) And &H1) > 0 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.Bits2) = Data(eAdr.Bits2) Or &H1
            Else
                Data(eAdr.Bits2) = Data(eAdr.Bits2) And Not &H1
            End If
        End Set
    End Property

    ''' <summary>
    '''     Calculation mode
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property Calculation() As eCalculation
        Get
            ' The byte is cast without a check, so values other than 1 or 2 come back as undefined
            ' eCalculation values.
            Return CType(Data(eAdr.CalcSelect), eCalculation)
        End Get
        Set(ByVal value As eCalculation)
            Data(eAdr.CalcSelect) = CByte(value)
        End Set
    End Property

    ''' <summary>
    '''     Temp unit
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property UnitTemp() As eTempUnit
        Get
            Return CType(Data(eAdr.UnitTemp), eTempUnit)
        End Get
        Set(ByVal value As eTempUnit)
            Data(eAdr.UnitTemp) = CByte(value)
        End Set
    End Property

    ''' <summary>
    '''     Temperature unit, Celsius or Fahrenheit
    ''' </summary>
    Public ReadOnly Property TempUnitString() As String
        Get
            ' Any byte other than 0 or 1 gives "?".
            If UnitTemp = eTempUnit.Celcius Then
                Return "°C"
            ElseIf UnitTemp = eTempUnit.Farenheit Then
                Return "°F"
            Else
                Return "?"
            End If
        End Get
    End Property

    ''' <summary>
    '''     Return unit of calculated value
    ''' </summary>
    Public ReadOnly Property CalcUnitString() As String
        Get
            ' Dew point and frost point are temperatures, so they use the temperature unit. Any
            ' other Calculation byte yields an empty unit.
            If Calculation = eCalculation.CALC_DEWPOINT_DP Or Calculation = eCalculation.CALC_FROSTPOINT_FP Then
                Return TempUnitString
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    '''     Fix Value 1
    ''' </summary>
    <System.ComponentModel.Category("FixValue")> _
    Public Property FixValue1() As Single
        Get
            ' A four-byte Single at bytes 4..7, in BitConverter's machine byte order. FixValue2
            ' and the nine alarm values follow the same pattern at their eAdr offsets, four bytes
            ' apart.
            Return BitConverter.ToSingle(Data, eAdr.Fix1)
        End Get
        Set(ByVal value As Single)
            Dim Temp() As Byte
            Temp = BitConverter.GetBytes(value)
            ' Copies exactly the four bytes of the value into place, so nothing else in Data
            ' changes.
            System.Array.Copy(Temp, 0, Data, eAdr.Fix1, 4)
        End Set
    End Property


    ''' <summary>
    '''     Fix value 2
    ''' </summary>
    <System.ComponentModel.Category("FixValue")> _
    Public Property FixValue2() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Fix2)
        End Get
        Set(ByVal value As Single)
            Dim Temp() As Byte
            Temp = BitConverter.GetBytes(value)
            System.Array.Copy(Temp, 0, Data, eAdr.Fix2, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 1 low value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Humi")> _
    Public Property Alarm1Low() As Single
        Get
            ' Alarm 1 low, high and hysteresis sit at 12, 16 and 20. Alarms 2 and 3 repeat the
            ' triple at 24 and 36.
            Return BitConverter.ToSingle(Data, eAdr.Alarm1Lo)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm1Lo, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 1 high value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Humi")> _
    Public Property Alarm1Hi() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm1Hi)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm1Hi, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 1 hysteresis value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Humi")> _
    Public Property Alarm1Hy() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm1Hy)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm1Hy, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 2 low value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Temp")> _
    Public Property Alarm2Low() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm2Lo)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm2Lo, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 2 high value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Temp")> _
    Public Property Alarm2Hi() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm2Hi)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm2Hi, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 2 hysteresis value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Temp")> _
    Public Property Alarm2Hy() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm2Hy)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm2Hy, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 3 low value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Calc")> _
    Public Property Alarm3Low() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm3Lo)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm3Lo, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 3 high value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Calc")> _
    Public Property Alarm3Hi() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm3Hi)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm3Hi, 4)
        End Set
    End Property

    ''' <summary>
    '''     Alarm 3 hysteresis value
    ''' </summary>
    <System.ComponentModel.Category("Alarm Calc")> _
    Public Property Alarm3Hy() As Single
        Get
            Return BitConverter.ToSingle(Data, eAdr.Alarm3Hy)
        End Get
        Set(ByVal value As Single)
            Dim c() As Byte
            c = BitConverter.GetBytes(value)
            System.Array.Copy(c, 0, Data, eAdr.Alarm3Hy, 4)
        End Set
    End Property

    ''' <summary>
    '''     Humi unit
    ''' </summary>
    <System.ComponentModel.Category("Unit")> _
    Public Property HumiUnit() As String
        Get
            Dim c As New System.Text.ASCIIEncoding()
            ' Two ASCII bytes at 48..49, with surrounding whitespace trimmed, so a stored "% "
            ' reads as "%".
            HumiUnit = c.GetString(Data, eAdr.UnitHumi, 2).Trim
        End Get
        Set(ByVal value As String)
            Dim c As New System.Text.ASCIIEncoding()
            ' Padding to two and copying exactly two characters means short units are space-filled
            ' and longer strings are cut. A Nothing value throws, and characters outside ASCII are
            ' stored as '?'.
            value = value.PadRight(2)
            c.GetBytes(value, 0, 2, Data, eAdr.UnitHumi)
        End Set
    End Property

    ''' <summary>
    '''     zero compensation value
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property ZeroCompSetPoint() As Byte
        Get
            ' Raw byte 50, kept apart from the ZeroCompEnable flag (bit &H80 of Bits1).
            Return Data(eAdr.ZeroComp)
        End Get
        Set(ByVal value As Byte)
            Data(eAdr.ZeroComp) = value
        End Set
    End Property

    ''' <summary>
    '''     discription string
    ''' </summary>
    <System.ComponentModel.Category("Device")> _
    Public Property Description() As String
        Get
            Dim c As New System.Text.ASCIIEncoding()
            ' Twelve ASCII bytes at 51..62, read back with the space padding trimmed.
            Return c.GetString(Data, eAdr.Description, 12).Trim
        End Get
        Set(ByVal value As String)
            Dim c As New System.Text.ASCIIEncoding()
            ' "Room 5" is stored as "Room 5" plus six spaces. Text longer than twelve characters
            ' is cut, and Nothing throws.
            value = value.PadRight(12)
            c.GetBytes(value, 0, 12, Data, eAdr.Description)
        End Set

    End Property

    ''' <summary>
    ''' Kept outside Data, so SetData never loads it and GetData never sends it.
    ''' </summary>
    Private m_FileVersion As String
    Public Property FileVersion() As String
        Get
            Return m_FileVersion
        End Get
        Set(ByVal Value As String)
            m_FileVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' XmlIgnore leaves Protection and Password out when this object is serialized to XML.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property Protection() As Boolean Implements IWriteProtection.Protection
        Get
            ' Only the exact byte value 1 reads as locked; 2 or 255 read as unlocked. The setter
            ' writes only 1 or 0.
            If Data(eAdr.LockStatus) = 1 Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Data(eAdr.LockStatus) = 1
            Else
                Data(eAdr.LockStatus) = 0
            End If
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> _
    Public Property Password() As String Implements IWriteProtection.Password
        Get
            Dim c As New ASCIIEncoding

            ' Leading and trailing NUL bytes are stripped first. If anything remains, whitespace
            ' such as the setter's padding is trimmed too, so an all-zero field gives an empty
            ' string.
            Password = c.GetString(Data, eAdr.LockPassword, 8).Trim(Chr(0))
            If Password > "" Then Password = Password.Trim

        End Get
        Set(ByVal Value As String)
            Dim c As New ASCIIEncoding
            Value = Value.PadRight(8)
            ' Eight ASCII bytes at 70..77. Shorter values are padded with spaces, and longer ones
            ' are cut to eight characters.
            c.GetBytes(Value, 0, 8, Data, eAdr.LockPassword)
        End Set
    End Property

    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            ' "000" formats 43 as 043 and 99 as 099, giving "ERD 0;043;099;".
            Return "ERD 0;" & Format(CSng(ADDRESS), "000") & ";" & Format(CDbl(LENGTH), "000") & ";"
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid. Entry r of this array belongs with entry r of GetData.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Dim c As Integer
            ' 99 \ 26 is 3, so there are five entries: indices 0..3 hold "EWR" for the data chunks
            ' and index 4 holds "TST".
            Dim s(CInt(LENGTH \ 26) + 1) As String

            For c = 0 To LENGTH \ 26
                s(c) = "EWR"
            Next
            ' After the loop the counter is one past its end value, which is 4, the last slot.
            s(c) = "TST"
            Return s
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim s() As String
        Dim c As Integer

        Try
            s = DataString.Split(";")
            ' 100 fields are 99 byte values plus the empty piece after the trailing semicolon. Any
            ' other count leaves Data unchanged and reports nothing. A value above 255 still makes
            ' CByte throw partway, with earlier bytes already replaced.
            If (s.Length = LENGTH + 1) Then
                For c = 0 To s.Length - 2
                    Data(c) = CByte(Val(s(c)))
                Next
            End If
        Catch ex As Exception
            ' Exceptions go to Communication.ExceptionHandling and are not rethrown, so callers
            ' cannot tell a failed load from a good one.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim Result As Integer
        Dim c As Integer
        Dim s(CInt(LENGTH \ 26) + 1) As String

        Try
            'Name of setting
            For Result = 0 To LENGTH \ 26
                ' Chunks at 0043, 0069, 0095 and 0121 cover bytes 0..25, 26..51, 52..77 and
                ' 78..98. The LENGTH check leaves the last chunk with 21 values.
                s(Result) = "0;" & Format(ADDRESS + Result * 26, "0000") & ";"
                For c = 0 To 25
                    If (26 * Result + c) < LENGTH Then
                        s(Result) = s(Result) & Format(Data(26 * Result + c), "000") & ";"
                    End If
                Next
            Next
            ' Result is 4 after the loop, so this trailer lands in the last slot, matching "TST"
            ' in WriteCommand.
            s(Result) = "1;0;0;"
            Return s

        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            ' Returns the partly filled array, and slots not yet reached stay Nothing.
            Return s
        End Try
    End Function

    ''' <summary>
    ''' Must run before any property is used, because the buffer is allocated only here.
    ''' </summary>
    Public Sub New()
        ' Allocates 99 zero bytes, so Calculation starts at 0, UnitTemp at Celcius, and all flags
        ' are cleared.
        ReDim Data(LENGTH - 1)
        ' Writes spaces into the two text fields so GetData sends ASCII blanks there rather than
        ' zero bytes. The Password field stays zero-filled.
        Description = Space(12)
        HumiUnit = Space(2)
    End Sub

End Class
End Namespace
