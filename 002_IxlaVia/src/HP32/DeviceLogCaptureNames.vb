Imports System.Text

Namespace HP32
''' <summary>
''' Names of the 8 log files and the 8 captures (batches): a block of 16 names of 12 ASCII
''' characters at device address 203, read with ERD and written with EWR in 16-byte packets.
''' </summary>
Public Class DeviceLogCaptureNames
    Implements IReadProperty, IWriteProperty

    Private Const Address As Integer = 203
    Private Const NAME_LENGTH As Integer = 12
    Protected Const WR_PACKAGE_SIZE As Integer = 16
    Private Data(16 * NAME_LENGTH - 1) As Byte

    Public Function GetLogName(i As Integer) As String
        ' Each name is 12 bytes at offset i * 12, so slot 3 starts at byte 36. Trailing spaces and
        ' NUL bytes are trimmed, so a slot filled with zeros reads as an empty string. An i
        ' outside 0 to 15 makes GetString throw.
        Return Encoding.ASCII.GetString(Data, i * NAME_LENGTH, NAME_LENGTH).TrimEnd(" "c, ChrW(0))
    End Function

    Public Function GetBatchName(i As Integer) As String
        ' Captures follow the 8 log names, so capture 0 is slot 8 and starts at byte 96.
        Return GetLogName(i + 8)
    End Function

    Private Sub SetName(i As Integer, value As String)
        ' Nothing becomes an empty name. The name is padded with spaces to 12 and cut to 12, so
        ' "ROOM" is stored followed by 8 spaces, and longer names lose their end. ASCII encoding
        ' turns characters outside ASCII into '?'.
        Encoding.ASCII.GetBytes(If(value, "").PadRight(NAME_LENGTH).Substring(0, NAME_LENGTH), 0, NAME_LENGTH, Data, i * NAME_LENGTH)
    End Sub

    Public Property LogName1 As String
        Get
            Return GetLogName(0)
        End Get
        Set(value As String)
            SetName(0, value)
        End Set
    End Property
    Public Property LogName2 As String
        Get
            Return GetLogName(1)
        End Get
        Set(value As String)
            SetName(1, value)
        End Set
    End Property
    Public Property LogName3 As String
        Get
            Return GetLogName(2)
        End Get
        Set(value As String)
            SetName(2, value)
        End Set
    End Property
    Public Property LogName4 As String
        Get
            Return GetLogName(3)
        End Get
        Set(value As String)
            SetName(3, value)
        End Set
    End Property
    Public Property LogName5 As String
        Get
            Return GetLogName(4)
        End Get
        Set(value As String)
            SetName(4, value)
        End Set
    End Property
    Public Property LogName6 As String
        Get
            Return GetLogName(5)
        End Get
        Set(value As String)
            SetName(5, value)
        End Set
    End Property
    Public Property LogName7 As String
        Get
            Return GetLogName(6)
        End Get
        Set(value As String)
            SetName(6, value)
        End Set
    End Property
    Public Property LogName8 As String
        Get
            Return GetLogName(7)
        End Get
        Set(value As String)
            SetName(7, value)
        End Set
    End Property
    Public Property CaptureName1 As String
        Get
            Return GetBatchName(0)
        End Get
        Set(value As String)
            ' The setters pass slots 8 to 15 directly, which are the same slots the getters reach
            ' through GetBatchName.
            SetName(8, value)
        End Set
    End Property
    Public Property CaptureName2 As String
        Get
            Return GetBatchName(1)
        End Get
        Set(value As String)
            SetName(9, value)
        End Set
    End Property
    Public Property CaptureName3 As String
        Get
            Return GetBatchName(2)
        End Get
        Set(value As String)
            SetName(10, value)
        End Set
    End Property
    Public Property CaptureName4 As String
        Get
            Return GetBatchName(3)
        End Get
        Set(value As String)
            SetName(11, value)
        End Set
    End Property
    Public Property CaptureName5 As String
        Get
            Return GetBatchName(4)
        End Get
        Set(value As String)
            SetName(12, value)
        End Set
    End Property
    Public Property CaptureName6 As String
        Get
            Return GetBatchName(5)
        End Get
        Set(value As String)
            SetName(13, value)
        End Set
    End Property
    Public Property CaptureName7 As String
        Get
            Return GetBatchName(6)
        End Get
        Set(value As String)
            SetName(14, value)
        End Set
    End Property
    Public Property CaptureName8 As String
        Get
            Return GetBatchName(7)
        End Get
        Set(value As String)
            SetName(15, value)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' With 192 bytes this gives "ERD 0;0203;192;", so the whole block is read in one
            ' request.
            Return String.Format("ERD 0;{0:0000};{1:000};", Address, Data.Length)
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim Tokens() As String = DataString.Split(";")
            ' The upper bound skips the last token, which is the empty entry after the reply's
            ' final ';'. For example, "065;066;" fills bytes 0 and 1. Bytes past the reply keep
            ' their old values. If a token fails to parse, the bytes before it are already
            ' written.
            For idx = 0 To Math.Min(Tokens.Length - 1, Data.Length) - 1
                Data(idx) = Byte.Parse(Tokens(idx))
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    <System.ComponentModel.Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            ' This gives 192 \ 16 = 12 EWR commands, one for each packet that GetData builds at
            ' the same index.
            Return Enumerable.Repeat("EWR", Data.Length \ WR_PACKAGE_SIZE).ToArray()
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        ' Packet n writes to address 203 + n * 16, so packet 1 starts "0;0219;". Each packet then
        ' holds 16 three-digit decimal bytes, such as "065;".
        Dim result(Data.Length \ WR_PACKAGE_SIZE - 1) As String
        For idx1 = 0 To result.Length - 1
            result(idx1) = String.Format("0;{0:0000};", Address + idx1 * WR_PACKAGE_SIZE)
            For idx2 = 0 To WR_PACKAGE_SIZE - 1
                result(idx1) &= String.Format("{0:000};", Data(idx1 * WR_PACKAGE_SIZE + idx2))
            Next
        Next
        Return result
    End Function
End Class
End Namespace
