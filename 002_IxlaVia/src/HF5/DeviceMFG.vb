' Holds a device's 42-byte manufacturing block in Data and exposes its fields as typed properties
' that read and write those bytes directly: bit flags in byte 0, key slots, ASCII name and serial
' number, production date and id, and an ADC factor. SetData fills the buffer from a
' semicolon-separated decimal string and switches to WRITE_ALL. GetData turns the buffer back into
' semicolon-separated payloads whose count, for the current WriteMode, matches the commands from
' WriteCommand index for index. Errors in both are rethrown through
' Communication.ExceptionHandling as ApplicationException. The type converter lets a property grid
' expand the object.
Imports System.Text
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace HF5
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class DeviceMFG
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Byte offsets into Data. Multi-byte fields run up to the next entry: the name uses 8..19, the
    ''' production date 23..26, the ADC factor 28..29, and the serial number 32..41, which ends at
    ''' the last index of the 42-byte buffer.
    ''' </summary>
    Public Enum eAdr
        'Siehe TI MFG Naming At TI.pdf
        MFG_Bits1 = 0 '0-Byte
        MFG_Bits2 = 1 '1-Byte
        MFG_ID = 2 '2-Byte Immer 0x00
        MFG_Device = 3 '3-Byte
        MFG_Key1 = 4 '4-Byte P3: 4,5  /  P4:4,5,6,7
        MFG_Key2 = 5 '5-Byte P3: 6  /  P4: frei
        MFG_Key3 = 6 '6-Byte P3: 7  /  P4: frei
        MFG_Key4 = 7 '7-Byte P3: 0  /  P4: frei
        MFG_Name = 8 'Nur P3
        MFG_HWVersion = 20 'Nur P4
        MFG_HWReserve1 = 21
        MFG_ProdDate = 23 '23,24,25,26  (Reserve1
        MFG_ProdID = 27 '27
        MFG_ADCFactor = 28 '2-Byte
        MFG_HWReserve2 = 30 '12-32
        MFG_SerialNr = 32 'Nur P4 // laut TI bei ganzer Reihe aber 20-31 Byte MFG_Name = 20
    End Enum


    ''' <summary>
    ''' Stored as single bytes in the key slots at offsets 4 to 7. A byte outside 0..4 reads back as
    ''' an eKeys value without a name.
    ''' </summary>
    Public Enum eKeys
        KEY_NONE = 0
        KEY_MENU = 1
        KEY_UP = 2
        KEY_DOWN = 3
        KEY_ENTER = 4
    End Enum

    ''' <summary>
    ''' Selects which byte ranges GetData emits and how many commands WriteCommand returns.
    ''' WRITE_FILE_RELEVANT has value 0, so a new object starts in that mode until SetData or the
    ''' setter changes it.
    ''' </summary>
    Public Enum eWriteMode
        WRITE_FILE_RELEVANT
        WRITE_ALL
        WRITE_SERIALNUMBER
    End Enum

    ''' <summary>
    ''' A backing buffer of 42 bytes (indices 0..41) shared by every MFG property, SetData and
    ''' GetData. Accesses are bounded only by the array itself.
    ''' </summary>
    Protected Data(41) As Byte
#Region "Properties for XML-Serializer"
    '*******************************************************
    'Properties
    '*******************************************************
    Private m_WriteMode As eWriteMode

    ''' <summary>
    ''' XmlIgnore keeps the mode out of the serialized data.
    ''' </summary>
    <Category("Write-Settings")>
    <XmlIgnore>
    Public Property WriteMode() As eWriteMode
        Get
            Return m_WriteMode
        End Get
        Set(ByVal value As eWriteMode)
            m_WriteMode = value
        End Set
    End Property

    ''' <summary>
    ''' Bits 0x01 through 0x40 of byte 0 are independent flags. Each getter returns True only when
    ''' its bit is set and otherwise falls through to the default False. Each setter ORs its bit in
    ''' or ANDs it out and leaves the other bits unchanged. Bit 0x80 of this byte has no property
    ''' here.
    ''' </summary>
    <Category("MFG-Bits")>
    Public Property DAC1Enable() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H1) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H1)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit 0x02 of byte 0. A byte value of 0x03 reads True both here and for DAC1Enable.
    ''' </summary>
    <Category("MFG-Bits")>
    Public Property DAC2Enable() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H2) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H2)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H2)
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property IsCurrentLoop() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H4) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H4)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H4)
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property BatteryMeasure() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H8) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H8)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H8)
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property BackLight() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H10) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H10)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H10)
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property DisplayUpsideDown() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H20) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H20)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H20)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Bit 0x40 is the highest flag exposed. Clearing it from 0x7F leaves 0x3F.
    ''' </summary>
    <Category("MFG-Bits")>
    Public Property EndstufeChangeable() As Boolean
        Get
            If (Data(eAdr.MFG_Bits1) And &H40) > 0 Then
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Data(eAdr.MFG_Bits1) = (Data(eAdr.MFG_Bits1) Or &H40)
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And (Not &H40)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Byte 2 read as a character, and written as the Asc code of the given character.
    ''' </summary>
    <Category("MFG")>
    Public Property IDChar() As Char
        Get
            Return Chr(Data(eAdr.MFG_ID))
        End Get
        Set(ByVal value As Char)
            Data(eAdr.MFG_ID) = Asc(value)
        End Set
    End Property

    ''' <summary>
    ''' Ten ASCII bytes at 32..41. The setter left-pads with '0' to ten characters and then encodes
    ''' only the first ten, so "12345" is stored as "0000012345" and longer input is cut off.
    ''' Non-ASCII characters become '?', and Nothing throws. The getter trims only whitespace, so
    ''' leading zeros remain.
    ''' </summary>
    <Category("MFG")>
    Public Property SerialNumber() As String
        Get
            Dim encoding As New ASCIIEncoding()
            Return encoding.GetString(Data, eAdr.MFG_SerialNr, 10).Trim
        End Get
        Set(ByVal value As String)
            value = value.PadLeft(10, "0"c)
            Dim encoding As New ASCIIEncoding()
            encoding.GetBytes(value, 0, 10, Data, eAdr.MFG_SerialNr)
        End Set
    End Property

    ''' <summary>
    ''' Twelve ASCII bytes at 8..19, right-padded with spaces on write and trimmed on read, so "ABC"
    ''' round-trips as "ABC". Longer text keeps only its first twelve characters.
    ''' </summary>
    <Category("MFG")>
    Public Property DeviceName() As String
        Get
            Dim encoding As New ASCIIEncoding()
            Return encoding.GetString(Data, eAdr.MFG_Name, 12).Trim
        End Get
        Set(ByVal value As String)
            value = value.PadRight(12)
            Dim encoding As New ASCIIEncoding()
            encoding.GetBytes(value, 0, 12, Data, eAdr.MFG_Name)
        End Set
    End Property

    ''' <summary>
    ''' An unsigned 32-bit count of 5-second steps since a fixed tick base, held at bytes 23..26 in
    ''' BitConverter byte order.
    ''' </summary>
    <Category("MFG")>
    Public Property ProdDate() As Date
        Get
            Dim Seconds As UInt32 = BitConverter.ToUInt32(Data, eAdr.MFG_ProdDate)
            Return New DateTime(633032064000000000).AddSeconds(Seconds * 5)
        End Get
        Set(ByVal value As Date)
            ' A date 100 seconds after the base stores 100 \ 5 = 20 and reads back as 20 × 5 = 100
            ' seconds. The integer division drops up to 4 seconds, and DateDiff yields 0 for dates
            ' before the base.
            Dim Seconds As UInt32 = DateDiff(DateInterval.Second, New DateTime(633032064000000000), value) \ 5
            Dim Buffer() As Byte = BitConverter.GetBytes(Seconds)
            Data(eAdr.MFG_ProdDate) = Buffer(0)
            Data(eAdr.MFG_ProdDate + 1) = Buffer(1)
            Data(eAdr.MFG_ProdDate + 2) = Buffer(2)
            Data(eAdr.MFG_ProdDate + 3) = Buffer(3)
        End Set
    End Property

    <Category("MFG")>
    Public Property ProdID() As Byte
        Get
            Return Data(eAdr.MFG_ProdID)
        End Get
        Set(ByVal value As Byte)
            Data(eAdr.MFG_ProdID) = value
        End Set
    End Property

    ''' <summary>
    ''' ProdID, a dash, then the seconds between the base and ProdDate as ten digits. ProdID 7 with
    ''' a date 100 s after the base gives "7-0000000100". Being read-only, it is not written by
    ''' XmlSerializer.
    ''' </summary>
    <Category("MFG")>
    Public ReadOnly Property ProdIDString() As String
        Get
            Return CStr(ProdID) + "-" + IxlaVia.VbExtensions.Format(DateDiff(DateInterval.Second, New DateTime(633032064000000000), ProdDate), "0000000000")
        End Get
    End Property

    <Category("MFG")>
    Public Property DeviceType() As Byte
        Get
            Return Data(eAdr.MFG_Device)
        End Get
        Set(ByVal value As Byte)
            Data(eAdr.MFG_Device) = value
        End Set
    End Property

    ''' <summary>
    ''' The key properties store an eKeys value as one byte in slots 4..7 without checking its
    ''' range.
    ''' </summary>
    <Category("MFG")>
    Public Property KeyP30P31() As eKeys
        Get
            Return Data(eAdr.MFG_Key1)
        End Get
        Set(ByVal value As eKeys)
            Data(eAdr.MFG_Key1) = value
        End Set
    End Property

    <Category("MFG")>
    Public Property KeyP30() As eKeys
        Get
            Return Data(eAdr.MFG_Key2)
        End Get
        Set(ByVal value As eKeys)
            Data(eAdr.MFG_Key2) = value
        End Set
    End Property

    <Category("MFG")>
    Public Property KeyP31() As eKeys
        Get
            Return Data(eAdr.MFG_Key3)
        End Get
        Set(ByVal value As eKeys)
            Data(eAdr.MFG_Key3) = value
        End Set
    End Property

    <Category("MFG")>
    Public Property KeyP32() As eKeys
        Get
            Return Data(eAdr.MFG_Key4)
        End Get
        Set(ByVal value As eKeys)
            Data(eAdr.MFG_Key4) = value
        End Set
    End Property

    ''' <summary>
    ''' A signed 16-bit value at bytes 28..29 in BitConverter order. On a little-endian host, 300
    ''' becomes 0x2C, 0x01.
    ''' </summary>
    <Category("MFG")>
    Public Property UBattFactor() As Int16
        Get
            Return BitConverter.ToInt16(Data, eAdr.MFG_ADCFactor)
        End Get
        Set(ByVal value As Int16)
            Dim Buffer() As Byte = BitConverter.GetBytes(value)
            Data(eAdr.MFG_ADCFactor) = Buffer(0)
            Data(eAdr.MFG_ADCFactor + 1) = Buffer(1)
        End Set
    End Property

    ''' <summary>
    ''' Byte 20 of the buffer.
    ''' </summary>
    <Category("MFG")>
    Public Property HWVersion() As Byte
        Get
            Return Data(eAdr.MFG_HWVersion)
        End Get
        Set(ByVal value As Byte)
            Data(eAdr.MFG_HWVersion) = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Kept outside Data, so SetData and GetData never touch it.
    ''' </summary>
    Private m_FileVersion As String
    <Category("Version")>
    Public Property FileVersion() As String
        Get
            Return m_FileVersion
        End Get
        Set(ByVal value As String)
            m_FileVersion = value
        End Set
    End Property

    ''' <summary>
    ''' page and write command that DeviceProperties uses for its part of the same memory
    ''' </summary>
    Public Const Read_Page As String = "0"
    Public Const Write_Page As String = "EWR"

    ''' <summary>
    ''' A fixed request whose last field, 042, equals the buffer length.
    ''' </summary>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return "ERD 0;000;042;"
        End Get
    End Property

    ''' <summary>
    ''' Returns one "EWR" per payload that GetData builds in the same mode: two in WRITE_ALL, one
    ''' otherwise. Browsable(False) hides it from the property grid.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Dim Command(0) As String
            If m_WriteMode = eWriteMode.WRITE_ALL Then
                ReDim Command(1)
            End If
            For i = 0 To Command.Length - 1
                Command(i) = "EWR"
            Next
            Return Command
        End Get
    End Property


    ''' <summary>
    ''' Expects decimal byte values, each followed by ';'. For example, "12;0;7;" sets Data(0..2) to
    ''' 12, 0, 7. Whatever follows the last ';' is ignored, and fewer values leave the remaining
    ''' bytes unchanged. More than 42 values, a non-number, or a value above 255 throws, and the
    ''' exception is rethrown as ApplicationException. DataString is not modified despite ByRef.
    ''' </summary>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim aData() As String = DataString.Split(";")

            ' The mode is set before parsing, so even a failed parse leaves the object in
            ' WRITE_ALL.
            m_WriteMode = eWriteMode.WRITE_ALL
            For i = 0 To aData.Length - 2
                Data(i) = CByte(aData(i))
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Each payload is the page "0", a three-digit start offset, and then every byte as three
    ''' digits, all followed by ';'. For a serial of "0000012345" in WRITE_SERIALNUMBER, the payload
    ''' starts "0;032;048;" and ends ";053;".
    ''' </summary>
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim StrReturn(1) As String
        Try
            ' WRITE_ALL splits the buffer into bytes 0..26 (27 values) and 27..41 (15 values).
            ' Changing the count here requires WriteCommand to stay in step.
            If m_WriteMode = eWriteMode.WRITE_ALL Then 'Geändert Version 1.079
                StrReturn(0) = "0;000;"
                For i = 0 To 26
                    StrReturn(0) = StrReturn(0) & IxlaVia.VbExtensions.Format(Data(i), "000") & ";"
                Next

                StrReturn(1) = "0;027;"
                For i = 27 To eAdr.MFG_SerialNr + 9
                    StrReturn(1) = StrReturn(1) & IxlaVia.VbExtensions.Format(Data(i), "000") & ";"
                Next

            ElseIf m_WriteMode = eWriteMode.WRITE_FILE_RELEVANT Then
                ReDim StrReturn(0)
                StrReturn(0) = "0;000;"
                For i = 0 To 22
                    StrReturn(0) = StrReturn(0) & IxlaVia.VbExtensions.Format(Data(i), "000") & ";"
                Next
            ElseIf m_WriteMode = eWriteMode.WRITE_SERIALNUMBER Then
                ReDim StrReturn(0)
                StrReturn(0) = "0;032;"
                For i = eAdr.MFG_SerialNr To eAdr.MFG_SerialNr + 9
                    StrReturn(0) = StrReturn(0) & IxlaVia.VbExtensions.Format(Data(i), "000") & ";"
                Next
            End If
            Return StrReturn
        Catch ex As Exception
            ' ExceptionHandling always throws, so the function never reaches its end without a
            ' return value.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Function

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DeviceMFG"/> class.
    ''' </summary>
    Public Sub New()
        ' The serial becomes "00????????" through left padding and the name becomes twelve spaces.
        ' All other bytes stay zero, and WriteMode starts as WRITE_FILE_RELEVANT.
        SerialNumber = "????????"
        DeviceName = Space(12)
    End Sub

End Class
End Namespace
