' Holds a 123-byte block that is read from the device at ADDRESS and written back to it, and
' exposes slices of that block as typed properties grouped by Category for a property grid. Four
' groups each store a 4-byte date, a 4-byte ID, a one-byte count and a run of Int16 points in
' hundredths. More date/ID pairs follow after them. A date is counted in five-second steps from a
' fixed base date. SetData fills the buffer from a semicolon-separated string of byte values, the
' properties read and edit the buffer in place, and GetData cuts it back into address-tagged
' chunks that match the WriteCommand entries one to one.
Imports System.Text

Namespace LowDp
''' <summary>
''' ExpandableObjectConverter lets a PropertyGrid show this object as an expandable node, and the
''' Category attributes below group its properties there.
''' </summary>
<Serializable()> _
<System.ComponentModel.TypeConverterAttribute(GetType(System.ComponentModel.ExpandableObjectConverter)), _
System.ComponentModel.Description("FDA")> _
Public Class DeviceFDAInfo
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Start address of the block, used in ReadCommand and, advanced by 26 per chunk, in each
    ''' GetData line: 1985, 2011, 2037, 2063 and 2089.
    ''' </summary>
    Private Const ADDRESS As Integer = 1985
    ''' <summary>
    ''' 123 bytes, and the property offsets below fill it exactly, ending with AquireDate at
    ''' 119..122. A new field means changing this size and the chunk counts in WriteCommand and
    ''' GetData together.
    ''' </summary>
    Private Const LENGTH As Integer = 3 * 41

    ''' <summary>
    ''' Backing buffer shared by every property. It starts as 123 zero bytes, so before SetData each
    ''' date reads as the base date and each number as 0.
    ''' </summary>
    Private Data(LENGTH - 1) As Byte

    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalHumiDate() As DateTime
        Get
            Dim Value As Long
            Value = BitConverter.ToUInt32(Data, 0)
            ' All four bytes set (UInt32.MaxValue) is treated as an unset date and mapped to 0, so
            ' it reads back as the base date rather than a far-future time.
            If Value = 4294967295 Then Value = 0
            ' The stored value counts five-second steps: 720 becomes 3600 seconds, which is one
            ' hour after the base date.
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(Value * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            ' DateDiff gives whole seconds, and dividing by 5 yields a Double that CUInt rounds to
            ' nearest: 13 s gives 2.6 and stores 3, which reads back as 15 s. A date before the
            ' base date, or too far after it, makes CUInt throw OverflowException.
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            ' Writes only bytes 0..3, in BitConverter's machine byte order, leaving the ID next to
            ' them untouched.
            Array.Copy(FDADate_, 0, Data, 0, 4)
        End Set
    End Property
    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalHumiID() As Integer
        Get
            ' Bytes 4..7 read as a signed 32-bit integer in machine byte order; the setter writes
            ' the same four bytes back.
            Return BitConverter.ToInt32(Data, 4)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 4, 4)
        End Set
    End Property

    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalHumiCount() As Byte
        Get
            ' Byte 8 is clamped to 10 on read, matching the ten slots of OriginalHumiPoints, so a
            ' stored 12 reads as 10. The setter still stores any byte unchanged. A raw 255 in this
            ' byte also makes SetData clear the whole buffer.
            Return CByte(Math.Min(CInt(Data(8)), 10))
        End Get
        Set(ByVal Value As Byte)
            Data(8) = CByte(Value)
        End Set
    End Property

    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalTempKompCount() As Byte
        Get
            ' Byte 9 is clamped to 5 on read, the slot count of OriginalTempKompPoints.
            Return CByte(Math.Min(CInt(Data(9)), 5))
        End Get
        Set(ByVal Value As Byte)
            Data(9) = CByte(Value)
        End Set
    End Property

    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalHumiPoints() As Single()
        Get
            Dim Result As Integer
            Dim dummy As Short
            Dim a(9) As Single
            For Result = 0 To 9
                ' Ten Int16 values at bytes 10..29 hold hundredths, so a stored 2346 returns
                ' 23.46. All ten are returned whatever OriginalHumiCount says.
                dummy = BitConverter.ToInt16(Data, 10 + Result * 2)
                a(Result) = CSng(dummy / 100)
            Next
            Return a
        End Get
        Set(ByVal Values As Single())
            Dim Result As Integer
            ' An array of any other length is ignored without error, and a Nothing array throws.
            ' Only a full set of ten rewrites the slots.
            If Values.Length = 10 Then
                'Conservative
                For Result = 0 To 9
                    Dim dummy As Short
                    Dim Temp() As Byte

                    ' Scales to hundredths and rounds, so 23.456 becomes 2346. Values beyond about
                    ' ±327.67 overflow Int16 and CShort throws, leaving the earlier slots already
                    ' written.
                    dummy = CShort(Values(Result) * 100)
                    Temp = BitConverter.GetBytes(dummy)
                    System.Array.Copy(Temp, 0, Data, 10 + Result * 2, 2)
                Next
            End If
        End Set
    End Property

    <System.ComponentModel.Category("OriginalHumi")> _
    Public Property OriginalTempKompPoints() As Single()
        Get
            Dim Result As Integer
            Dim dummy As Short
            Dim a(4) As Single

            For Result = 0 To 4
                ' Five Int16 hundredths at bytes 30..39, directly after the humidity points,
                ' decoded the same way.
                dummy = BitConverter.ToInt16(Data, 30 + Result * 2)
                a(Result) = CSng(dummy / 100)
            Next
            Return a
        End Get

        Set(ByVal Values As Single())
            Dim Result As Integer
            ' Same rules as OriginalHumiPoints: exactly five values are written, or nothing is.
            If Values.Length = 5 Then
                For Result = 0 To 4
                    Dim dummy As Short
                    Dim Temp() As Byte

                    dummy = CShort(Values(Result) * 100)
                    Temp = BitConverter.GetBytes(dummy)
                    System.Array.Copy(Temp, 0, Data, 30 + Result * 2, 2)
                Next
            End If
        End Set
    End Property


    <System.ComponentModel.Category("OriginalTemp")> _
    Public Property OriginalTempDate() As DateTime
        Get
            Dim l As UInt32
            ' The second group starts at byte 40, with the same date encoding and unset marker as
            ' OriginalHumiDate.
            l = BitConverter.ToUInt32(Data, 40)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 40, 4)

        End Set
    End Property

    <System.ComponentModel.Category("OriginalTemp")> _
    Public Property OriginalTempID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 44)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 44, 4)
        End Set
    End Property

    <System.ComponentModel.Category("OriginalTemp")> _
    Public Property OriginalTempCount() As Byte
        Get
            ' Byte 48 is clamped to 2 on read, the slot count of OriginalTempPoints.
            Return CByte(Math.Min(CInt(Data(48)), 2))
        End Get
        Set(ByVal Value As Byte)
            Data(48) = CByte(Value)
        End Set
    End Property

    <System.ComponentModel.Category("OriginalTemp")> _
    Public Property OriginalTempPoints() As Single()
        Get
            Dim Result As Integer
            Dim dummy As Short
            Dim a(1) As Single
            For Result = 0 To 1
                ' Two Int16 hundredths at bytes 49..52. They start at an odd offset, which
                ' BitConverter accepts.
                dummy = BitConverter.ToInt16(Data, 49 + Result * 2)
                a(Result) = CSng(dummy / 100)
            Next

            Return a
        End Get
        Set(ByVal Values As Single())
            Dim Result As Integer
            If Values.Length = 2 Then
                'Conservative
                For Result = 0 To 1
                    Dim dummy As Short
                    Dim Temp() As Byte

                    dummy = CShort(Values(Result) * 100)
                    Temp = BitConverter.GetBytes(dummy)
                    System.Array.Copy(Temp, 0, Data, 49 + Result * 2, 2)
                Next
            End If
        End Set
    End Property

    <System.ComponentModel.Category("HumiAdjust")> _
    Public Property HumiAdjustDate() As DateTime
        Get
            Dim l As UInt32
            ' The HumiAdjust group starts at byte 53: date at 53..56, ID at 57..60, count at 61
            ' and ten points at 62..81.
            l = BitConverter.ToUInt32(Data, 53)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 53, 4)
        End Set
    End Property

    <System.ComponentModel.Category("HumiAdjust")> _
    Public Property HumiAdjustID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 57)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 57, 4)
        End Set
    End Property

    <System.ComponentModel.Category("HumiAdjust")> _
    Public Property HumiAdjustCount() As Byte
        Get
            ' Byte 61 is clamped to 10 on read, the slot count of HumiAdjustPoints.
            Return CByte(Math.Min(CInt(Data(61)), 10))
        End Get
        Set(ByVal Value As Byte)
            Data(61) = CByte(Value)
        End Set
    End Property


    <System.ComponentModel.Category("HumiAdjust")> _
    Public Property HumiAdjustPoints() As Single()
        Get
            Dim Result As Integer
            Dim dummy As Short
            Dim a(9) As Single
            For Result = 0 To 9
                dummy = BitConverter.ToInt16(Data, 62 + Result * 2)
                a(Result) = CSng(dummy / 100)
            Next
            Return a

        End Get
        Set(ByVal Values As Single())
            Dim Result As Integer
            If Values.Length = 10 Then
                'Conservative
                For Result = 0 To 9
                    Dim dummy As Short
                    Dim Temp() As Byte

                    dummy = CShort(Values(Result) * 100)
                    Temp = BitConverter.GetBytes(dummy)
                    System.Array.Copy(Temp, 0, Data, 62 + Result * 2, 2)

                Next
            End If
        End Set
    End Property

    <System.ComponentModel.Category("TempAdjust")> _
    Public Property TempAdjustDate() As DateTime
        Get
            Dim l As UInt32
            ' The TempAdjust group holds the date at 82..85, the ID at 86..89, the count at 90 and
            ' two points at 91..94.
            l = BitConverter.ToUInt32(Data, 82)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 82, 4)
        End Set
    End Property

    <System.ComponentModel.Category("TempAdjust")> _
    Public Property TempAdjustID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 86)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 86, 4)
        End Set
    End Property

    <System.ComponentModel.Category("TempAdjust")> _
    Public Property TempAdjustCount() As Byte
        Get
            ' Byte 90 is clamped to 2 on read, the slot count of TempAdjustPoints.
            Return CByte(Math.Min(CInt(Data(90)), 2))
        End Get
        Set(ByVal Value As Byte)
            Data(90) = CByte(Value)
        End Set
    End Property

    <System.ComponentModel.Category("TempAdjust")> _
    Public Property TempAdjustPoints() As Single()
        Get
            Dim Result As Integer
            Dim dummy As Short
            Dim a(1) As Single
            For Result = 0 To 1
                dummy = BitConverter.ToInt16(Data, 91 + Result * 2)
                a(Result) = CSng(dummy / 100)
            Next
            Return a
        End Get
        Set(ByVal Values As Single())
            Dim Result As Integer
            If Values.Length = 2 Then
                'Conservative
                For Result = 0 To 1
                    Dim dummy As Short
                    Dim Temp() As Byte

                    dummy = CShort(Values(Result) * 100)
                    Temp = BitConverter.GetBytes(dummy)
                    System.Array.Copy(Temp, 0, Data, 91 + Result * 2, 2)
                Next
            End If
        End Set
    End Property

    Public Property UpdateDate() As DateTime
        Get
            Dim l As UInt32
            ' The remaining date/ID pairs have no count or points: Update at 95..102, Property at
            ' 103..110, Recording at 111..118, and AquireDate alone at 119..122.
            l = BitConverter.ToUInt32(Data, 95)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 95, 4)
        End Set
    End Property

    Public Property UpdateID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 99)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 99, 4)
        End Set
    End Property

    Public Property PropertyDate() As DateTime
        Get
            Dim l As UInt32
            l = BitConverter.ToUInt32(Data, 103)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 103, 4)
        End Set
    End Property

    Public Property PropertyID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 107)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 107, 4)
        End Set
    End Property

    Public Property RecordingDate() As DateTime
        Get
            Dim l As UInt32
            l = BitConverter.ToUInt32(Data, 111)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 111, 4)
        End Set
    End Property

    Public Property RecordingID() As Integer
        Get
            Return BitConverter.ToInt32(Data, 115)
        End Get
        Set(ByVal Value As Integer)
            Dim FDADate As Byte()
            FDADate = BitConverter.GetBytes(Value)
            Array.Copy(FDADate, 0, Data, 115, 4)
        End Set
    End Property


    Public Property AquireDate() As DateTime
        Get
            Dim l As UInt32
            l = BitConverter.ToUInt32(Data, 119)
            If l = 4294967295 Then l = 0
            Return (New System.DateTime(2000, 1, 1)).AddSeconds(l * 5)
        End Get
        Set(ByVal D As DateTime)
            Dim FDADate As UInt32
            FDADate = CUInt(DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), D) / 5)
            Dim FDADate_ As Byte()
            FDADate_ = BitConverter.GetBytes(FDADate)
            Array.Copy(FDADate_, 0, Data, 119, 4)
        End Set
    End Property

    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            ' Produces "ERD 0;1985;123;". The "000" pattern only sets a minimum width, so the
            ' four-digit address is not cut.
            Return "ERD 0;" & Format(CSng(ADDRESS), "000") & ";" & Format(CDbl(LENGTH), "000") & ";"
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid. Entry r of this array belongs with entry r of GetData.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Dim c As Integer
            ' 123 \ 26 is 4, so the array has five entries, one "EWR" per GetData chunk.
            Dim s(CInt(LENGTH \ 26)) As String

            For c = 0 To LENGTH \ 26
                s(c) = "EWR"
            Next
            Return s
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim s() As String
        Dim c As Integer

        Try
            ' Every field but the last is parsed with Val and stored from byte 0 up; the last
            ' field is the empty piece after the trailing semicolon. The field count is not
            ' checked. A short string leaves later bytes as they were. More than 124 fields, or a
            ' value above 255, raises an exception that is handled below, after earlier bytes are
            ' already written.
            s = DataString.Split(";")
            For c = 0 To s.Length - 2
                Data(c) = CByte(Val(s(c)))
            Next
            ' Byte 8 at 255 triggers a full reset: every byte just parsed is replaced by 0, so
            ' dates read as the base date and counts and points as 0.
            If Data(8) = 255 Then
                'value does't already exists
                For c = 0 To Data.Length - 1
                    Data(c) = 0 'delete everything
                Next
            End If
        Catch ex As Exception
            ' Parse and index errors are passed to Communication.ExceptionHandling and not
            ' rethrown, so the caller gets no failure signal, and Data keeps whatever was written
            ' before the error.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim Result As Integer
        Dim c As Integer
        Dim s(CInt(LENGTH \ 26)) As String

        Try
            'Name of setting
            For Result = 0 To LENGTH \ 26
                ' Chunk r covers bytes 26r..26r+25 at address ADDRESS+26r. It is written as
                ' "0;1985;" and then each byte as three digits followed by a semicolon.
                s(Result) = "0;" & Format(ADDRESS + Result * 26, "0000") & ";"
                For c = 0 To 25
                    ' The LENGTH check stops the fifth chunk (bytes 104..122) after 19 values.
                    If (26 * Result + c) < LENGTH Then
                        s(Result) = s(Result) & Format(Data(26 * Result + c), "000") & ";"
                    End If
                Next
            Next
            Return s

        Catch ex As Exception
            ' On error the partly built array is returned, and entries not yet built stay Nothing.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            Return s
        End Try
    End Function

End Class
End Namespace
