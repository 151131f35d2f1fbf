Imports System.ComponentModel

Namespace PF5
<Description("FirmwareUpdate PF5")>
Public Class PF5FirmwareUpdate
    Implements IWriteProperty
    Private _Commands As List(Of String) = New List(Of String)
    Private _Data As List(Of String) = New List(Of String)

    Public Function LoadFile(ByVal fileName As String) As Boolean
        Try
            ' Other extensions load nothing, return True, and leave the previous lists in place.
            If IO.Path.GetExtension(fileName).ToLower = ".rof" Then
                Dim fw = FirmwareContainer.LoadFromFile(fileName)
                LoadFirmware(fw)
            ElseIf IO.Path.GetExtension(fileName).ToLower = ".hex" Then
                Dim hex = IO.File.ReadAllText(fileName)
                DeviceFirmwareUpdate(hex)
            End If
            Return True
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            Return False
        End Try
    End Function

    Public Sub LoadFirmware(ByVal data As FirmwareContainer)
        DeviceFirmwareUpdate(data.FirmwareData)
    End Sub

    Private Sub DeviceFirmwareUpdate(ByVal intelHexLines As String)
        PrepareWriteData(intelHexLines, 10, Integer.MaxValue)
    End Sub

    Private Sub PrepareWriteData(ByVal intelHexLines As String, ByVal testCmd As Integer, ByVal maxAdr As Integer)
        Dim ba = IntelHexToBytes(intelHexLines)
        If ba Is Nothing Then Throw New IO.InvalidDataException("Invalid Intel HEX data.")
        ' Turns the byte limit into a block limit; Integer.MaxValue never cuts an image short.
        maxAdr /= 32
        ' A partial last block still counts: a 70-byte image gives Ceiling(70/32) = 3 blocks.
        Dim MaxIndex = CInt(Math.Ceiling(ba.Length / 32))
        MaxIndex = Math.Min(MaxIndex, maxAdr)

        ' A new load replaces both lists, but an unparsable file throws above and keeps the
        ' previous ones.
        _Commands = New List(Of String)(MaxIndex + 1)
        _Data = New List(Of String)(MaxIndex + 1)
        For ix = 0 To MaxIndex - 1
            ' Block addresses start at &H10000, so block 2 is written as "0;65600;". Each byte
            ' follows as a three-digit decimal such as "255;", and the last block stops at the
            ' image end with possibly fewer than 32 bytes.
            Dim WriteString As String = $"0;{&H10000 + ix * 32:00000};"
            For i2 = 0 To 31
                Dim bAdr = ix * 32 + i2
                If bAdr >= ba.Length Then Exit For
                WriteString = $"{WriteString}{ba(bAdr):000};"
            Next
            _Commands.Add("EWR")
            _Data.Add(WriteString)
        Next ix
        _Commands.Add("TST")
        _Data.Add(testCmd & ";")
    End Sub

    Private Function IntelHexToBytes(ByVal content As String) As Byte()
        Dim Buffer As New IO.MemoryStream
        Dim eka As Integer = 0
        Try
            Dim Lines() As String = content.Split(New String() {Chr(&HA).ToString(), Chr(&HD).ToString()}, StringSplitOptions.RemoveEmptyEntries)
            For Each s In Lines
                ' Only lines that start with ":" and have an even count of hex digits after it are
                ' parsed; other lines are skipped.
                If s.StartsWith(":") And (s.Length - 1) Mod 2 = 0 Then
                    Dim rb As UInt16 = Convert.ToUInt16(s.Substring(1, 2), 16)
                    Dim address As UInt32 = Convert.ToUInt32(s.Substring(3, 4), 16)
                    Dim typ As Byte = Convert.ToByte(s.Substring(7, 2), 16)
                    If typ = 4 Then
                        ' A type 4 record sets the upper 16 address bits. The gap up to it is
                        ' padded with &HFF so that buffer position equals absolute address.
                        eka = Convert.ToUInt32(s.Substring(9, 4), 16) << 16
                        Do While Buffer.Length < eka
                            Buffer.WriteByte(&HFF)
                        Loop
                    ElseIf typ = 0 Then
                        Dim ix As Long = eka + address
                        Do While Buffer.Length < ix
                            Buffer.WriteByte(&HFF)
                        Loop
                        Dim data() As Byte = HexStringToByteArray(s.Substring(9, rb * 2))
                        Buffer.Write(data, 0, data.Length)
                    ElseIf typ = 1 Then
                        ' The image is returned only on reaching a type 1 end-of-file record.
                        ' Without one, or after a parse error, the function returns Nothing, which
                        ' makes PrepareWriteData throw.
                        Return Buffer.ToArray
                    End If
                End If
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
        Return Nothing
    End Function

    Private Function HexStringToByteArray(ByVal data As String) As Byte()
        Dim res As New List(Of Byte)
        ' Walks the string two hex digits at a time; the caller passes rb * 2 characters, so the
        ' length is even.
        For x As Double = 0 To data.Length / 2 - 1
            Dim sHex As String = data.Substring(CInt(x * 2), 2)
            Dim bHex As Byte = Convert.ToByte(sHex, 16)
            res.Add(bHex)
        Next
        Return res.ToArray
    End Function

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Try
            Return _Data.ToArray
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Function

    <Browsable(False)>
    Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Return _Commands.ToArray
        End Get
    End Property
End Class
End Namespace
