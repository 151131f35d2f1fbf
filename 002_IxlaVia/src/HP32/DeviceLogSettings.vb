' Holds an 18-byte image of the device's logging configuration, starting at device address 0, and
' exposes it as typed properties. These are the logging interval as three high-byte-first 16-bit
' fields, an enable flag, and start and stop moments stored as single bytes for year since 2000,
' month, day, hour and minute. A read sends ReadCommand and passes the reply to SetData to fill
' the image. A write sends each WriteCommand entry together with the GetData string at the same
' index. The property getters and setters only touch the byte image, so a change reaches the
' device only through a later write.
Namespace HP32
Public Class DeviceLogSettings
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Device address of Data(0); each Data index i maps to device address Address + i, both in the
    ''' read request and in the write packets.
    ''' </summary>
    Private Const Address As Integer = 0

    Private Data() As Byte
    ''' <summary>
    ''' Maximum number of bytes per write packet; with 18 bytes, GetData and WriteCommand each yield
    ''' two entries.
    ''' </summary>
    Protected Const WR_PACKAGE_SIZE As Integer = 16

    Public Sub New()
        ' Upper bound 17 gives 18 bytes, which sets the read length and the number of write
        ' packets.
        ReDim Data(17)
    End Sub

    Public Property LogIntervalHour As Short
        Get
            Return GetInvertedInt16(0)
        End Get
        Set(value As Short)
            SetInvertedInt16(0, value)
        End Set
    End Property

    Public Property LogIntervalMinute As Short
        Get
            Return GetInvertedInt16(2)
        End Get
        Set(value As Short)
            SetInvertedInt16(2, value)
        End Set
    End Property

    Public Property LogIntervalSecond As Short
        Get
            Return GetInvertedInt16(4)
        End Get
        Set(value As Short)
            SetInvertedInt16(4, value)
        End Set
    End Property

    Public Property LogStartEnableEnable As Boolean
        Get
            ' Any nonzero 16-bit value reads as True; the setter stores 1 or 0.
            Return GetInvertedInt16(6)
        End Get
        Set(value As Boolean)
            SetInvertedInt16(6, If(value, 1, 0))
        End Set
    End Property

    Public Property LogStartYear As Byte
        Get
            Return Data(8)
        End Get
        Set(value As Byte)
            Data(8) = value
        End Set
    End Property

    Public Property LogStartMonth As Byte
        Get
            Return Data(9)
        End Get
        Set(value As Byte)
            Data(9) = value
        End Set
    End Property

    Public Property LogStartDay As Byte
        Get
            Return Data(10)
        End Get
        Set(value As Byte)
            Data(10) = value
        End Set
    End Property

    Public Property LogStartHour As Byte
        Get
            Return Data(11)
        End Get
        Set(value As Byte)
            Data(11) = value
        End Set
    End Property

    Public Property LogStartMinute As Byte
        Get
            Return Data(12)
        End Get
        Set(value As Byte)
            Data(12) = value
        End Set
    End Property

    Public Property LogStart As DateTime
        Get
            ' Month and day are raised to at least 1, so an all-zero image gives 1 January 2000
            ' 00:00 instead of failing. Hour and minute are not clamped, so values above 23 or 59
            ' still make the DateTime constructor throw.
            Return New DateTime(2000 + LogStartYear, Math.Max(LogStartMonth, 1), Math.Max(LogStartDay, 1), LogStartHour, LogStartMinute, 0)
        End Get
        Set(value As DateTime)
            ' Seconds are dropped, and years outside 2000 to 2255 do not fit in the Byte, so the
            ' conversion fails.
            LogStartYear = value.Year - 2000
            LogStartMonth = value.Month
            LogStartDay = value.Day
            LogStartHour = value.Hour
            LogStartMinute = value.Minute
        End Set
    End Property

    Public Property LogStopYear As Byte
        Get
            Return Data(13)
        End Get
        Set(value As Byte)
            Data(13) = value
        End Set
    End Property

    Public Property LogStopMonth As Byte
        Get
            Return Data(14)
        End Get
        Set(value As Byte)
            Data(14) = value
        End Set
    End Property

    Public Property LogStopDay As Byte
        Get
            Return Data(15)
        End Get
        Set(value As Byte)
            Data(15) = value
        End Set
    End Property

    Public Property LogStopHour As Byte
        Get
            Return Data(16)
        End Get
        Set(value As Byte)
            Data(16) = value
        End Set
    End Property

    Public Property LogStopMinute As Byte
        Get
            Return Data(17)
        End Get
        Set(value As Byte)
            Data(17) = value
        End Set
    End Property

    Public Property LogStop As DateTime
        Get
            ' Uses the same clamping as LogStart, so a stored month or day of 0 becomes 1.
            Return New DateTime(2000 + LogStopYear, Math.Max(LogStopMonth, 1), Math.Max(LogStopDay, 1), LogStopHour, LogStopMinute, 0)
        End Get
        Set(value As DateTime)
            LogStopYear = value.Year - 2000
            LogStopMonth = value.Month
            LogStopDay = value.Day
            LogStopHour = value.Hour
            LogStopMinute = value.Minute
        End Set
    End Property

#Region "IRead"
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' Formats the address as four digits and the byte count as three, giving "ERD
            ' 0;0000;018;".
            Return String.Format("ERD 0;{0:0000};{1:000};", Address, Data.Length)
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim Tokens() As String = DataString.Split(";")
            ' Each value is followed by ';', so the empty token after the last separator is
            ' skipped: "010;000;" sets Data(0)=10 and Data(1)=0. More than 18 values or a
            ' non-numeric token raises inside the loop, and bytes parsed before that keep their
            ' new values.
            For idx = 0 To Tokens.Length - 2
                Data(idx) = Byte.Parse(Tokens(idx))
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
#End Region

#Region "IWrite"
    <System.ComponentModel.Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            ' One "EWR" is produced per packet so that WriteCommand(i) pairs with GetData()(i);
            ' Ceiling(18 / 16) is 2.
            Dim Length As Integer = Math.Ceiling(Data.Length / WR_PACKAGE_SIZE)
            Dim result(Length - 1) As String
            For idx = 0 To Length - 1
                result(idx) = "EWR"
            Next
            Return result
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim Length As Integer = Math.Ceiling(Data.Length / WR_PACKAGE_SIZE)
        Dim result(Length - 1) As String

        For idx1 = 0 To Length - 1
            ' Each packet starts with its device address. Packet 0 is "0;0000;" followed by bytes
            ' 0 to 15, and packet 1 is "0;0016;" followed by bytes 16 and 17, each written as
            ' three digits and a ';'.
            result(idx1) = String.Format("0;{0:0000};", Address + idx1 * WR_PACKAGE_SIZE)
            For idx2 = 0 To WR_PACKAGE_SIZE - 1
                Dim idx3 As Integer = (idx1 * WR_PACKAGE_SIZE) + idx2
                If (idx3 < Data.Length) Then
                    result(idx1) = String.Format("{0}{1:000};", result(idx1), Data(idx3))
                Else
                    ' The last packet ends where the image ends and is not padded.
                    Exit For
                End If
            Next
        Next

        Return result
    End Function
#End Region

    Private Function GetInvertedInt16(ByVal dataIdx As Integer) As Int16
        Dim aValue As Int16
        Dim bytes(1) As Byte
        Array.Copy(Data, dataIdx, bytes, 0, 2)
        ' The device stores the high byte first, and reversing lets BitConverter read it on a
        ' little-endian host, so bytes 01 2C give 300.
        Array.Reverse(bytes)
        aValue = BitConverter.ToInt16(bytes, 0)
        Return aValue
    End Function

    Private Sub SetInvertedInt16(ByVal dataIdx As Integer, ByVal value As Int16)
        Dim bytes() As Byte = BitConverter.GetBytes(value)
        ' Inverse of GetInvertedInt16: 300 becomes bytes 01 2C in Data.
        Array.Reverse(bytes)
        Array.Copy(bytes, 0, Data, dataIdx, 2)
    End Sub

    Private Function GetInvertedFloat(ByVal dataIdx As Integer) As Single
        Dim aValue As Single
        Dim bytes(3) As Byte
        Array.Copy(Data, dataIdx, bytes, 0, 4)
        ' Applies the same high-byte-first handling to a four-byte single-precision value.
        Array.Reverse(bytes)
        aValue = BitConverter.ToSingle(bytes, 0)
        Return aValue
    End Function

    Private Sub SetInvertedFloat(ByVal dataIdx As Integer, ByVal value As Single)
        Dim bytes() As Byte = BitConverter.GetBytes(value)
        Array.Reverse(bytes)
        Array.Copy(bytes, 0, Data, dataIdx, 4)
    End Sub

End Class
End Namespace
