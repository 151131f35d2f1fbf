' Builds the "L" payload: Reference times ten as a 16-bit value, high byte first on a
' little-endian host, then the Periode byte. The bytes are packed through Latin-1 so each byte
' becomes one character. For example, Reference 50.5 gives 505, which is bytes 01 F9 followed by
' Periode.
Imports System.IO

Namespace HL1
    Public Class HL1HumiAdjust : Implements IWriteProperty
        Public Property Reference As Single
        Public Property Periode As Byte = 1

        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Return {"L"}
            End Get
        End Property

        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim Mstream As New MemoryStream()
            Dim ThRefByte() As Byte = BitConverter.GetBytes(CUShort(Reference * 10))
            Mstream.WriteByte(ThRefByte(1))
            Mstream.WriteByte(ThRefByte(0))
            Mstream.WriteByte(Periode)
            Dim TempStr As String = Text.Encoding.Latin1.GetString(Mstream.ToArray)
            Return {TempStr}
        End Function
    End Class
End Namespace
