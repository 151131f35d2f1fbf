' Holds a 32-byte image of the device's identification block at device address 171 and exposes the
' serial number, firmware version and device name as text fields at fixed offsets. It follows the
' same cycle as the other blocks: ReadCommand and SetData load the whole image, and WriteCommand
' and GetData send it back in two 16-byte packets.
Namespace HP32
Public Class DeviceMFG
    Implements IReadProperty, IWriteProperty

    ''' <summary>
    ''' Data(i) corresponds to device address 171 + i, so the two write packets start at 0171 and
    ''' 0187.
    ''' </summary>
    Private Const Address As Integer = 171

    Private Data() As Byte
    Protected Const WR_PACKAGE_SIZE As Integer = 16


    Public Sub New()
        ReDim Data(31)
    End Sub

    Public Property SerialNumber As String

        Get
            Dim ByteToStr As New System.Text.ASCIIEncoding
            ' Reads bytes 0 to 9 as ASCII; surrounding spaces are trimmed but NUL characters are
            ' not.
            Return ByteToStr.GetString(Data, 0, 10).Trim
        End Get
        Set(value As String)
            ' Shorter serials are left-padded with zeros, so "12345" becomes "0000012345"; only
            ' the first 10 characters of a longer value are encoded.
            value = value.PadLeft(10, "0"c)

            Dim ByteToStr As New System.Text.ASCIIEncoding
            ByteToStr.GetBytes(value, 0, 10, Data, 0)
        End Set
    End Property

    Public ReadOnly Property FirmwareVersion As String
        Get
            Dim ByteToStr As New System.Text.ASCIIEncoding
            ' Reads bytes 10 to 19. There is no setter, but GetData still writes these bytes back
            ' as they were last read.
            Return ByteToStr.GetString(Data, 10, 10).Trim
        End Get
    End Property

    Public Property DeviceName As String
        Get
            Dim ByteToStr As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
            ' Reads bytes 20 to 31 as Latin-1, one byte per character; trailing NULs from the
            ' padding are removed before whitespace is trimmed.
            Return ByteToStr.GetString(Data, 20, 12).TrimEnd(Chr(0)).Trim
        End Get
        Set(value As String)
            ' NUL padding fills the whole 12-byte field, so a shorter name overwrites every byte
            ' of an older, longer one.
            value = value.PadRight(12, Chr(0))

            Dim ByteToStr As System.Text.Encoding = System.Text.Encoding.GetEncoding("ISO-8859-1")
            ByteToStr.GetBytes(value, 0, 12, Data, 20)
        End Set
    End Property

#Region "IRead"
    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' Produces "ERD 0;0171;032;" to read the whole 32-byte block.
            Return String.Format("ERD 0;{0:0000};{1:000};", Address, Data.Length)
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim Tokens() As String = DataString.Split(";")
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
            result(idx1) = String.Format("0;{0:0000};", Address + idx1 * WR_PACKAGE_SIZE)
            For idx2 = 0 To WR_PACKAGE_SIZE - 1
                Dim idx3 As Integer = (idx1 * WR_PACKAGE_SIZE) + idx2
                If (idx3 < Data.Length) Then
                    result(idx1) = String.Format("{0}{1:000};", result(idx1), Data(idx3))
                Else
                    Exit For
                End If
            Next
        Next

        Return result
    End Function
#End Region

End Class
End Namespace
