' Mirrors a 108-byte block of device alarm settings as typed properties and turns it into the text
' commands that read and write it. Every property reads or writes the shared Data array in place.
' The array holds twelve nine-byte blocks, and each block has Low, Hi and Hy entries stored as an
' enable byte followed by a two-byte value with the high byte first. ReadCommand requests the
' whole block, SetData(String) fills Data from the semicolon-separated reply, and WriteCommand and
' GetData split Data into 16-byte packets whose command and payload arrays match by position.
' Clone copies the bytes, so the copy shares no buffer with its source.
Imports IxlaVia.HP32

Namespace HP32
Public Class DeviceAlarms
    Implements IReadProperty
    Implements IWriteProperty

    ''' <summary>
    ''' Device address of Data(0): byte Data(j) maps to address Address + j, so GetData's packet i
    ''' starts at 63 + 16 * i (63, 79, ... up to 159), and ReadCommand requests from 0063.
    ''' </summary>
    Private Const Address As Integer = 63
    ''' <summary>
    ''' State shared by every property. The accessors index up to 107, so any array passed to
    ''' SetData(Byte()) needs at least 108 elements. Its length also sets the read count in
    ''' ReadCommand and the packet count in WriteCommand and GetData.
    ''' </summary>
    Private Data() As Byte
    ''' <summary>
    ''' Bytes per write packet. GetData's inner loop and its index arithmetic use a literal 16, so
    ''' both must stay equal to this constant or packet addresses and bytes stop lining up.
    ''' </summary>
    Protected Const WR_PACKAGE_SIZE As Integer = 16

    Public Sub New()
        ' An upper bound of 107 gives 108 zeroed bytes, so a fresh instance reads every enable as
        ' False and every value as 0.
        ReDim Data(107)
    End Sub

    ''' <summary>
    ''' Any nonzero byte reads as True, while the setter only ever writes 1 or 0. Every enable byte
    ''' sits at an offset divisible by 3, directly before its value.
    ''' </summary>
    Public Property AlarmHumiLowEnable As Boolean
        Get
            Return Data(0) <> 0
        End Get
        Set(value As Boolean)
            Data(0) = If(value, 1, 0)
        End Set
    End Property

    ''' <summary>
    ''' The value occupies Data(1) and Data(2) with the high byte first. For example, 300 (0x012C)
    ''' is stored as 1, 44, and the bytes 255, 255 read back as -1.
    ''' </summary>
    Public Property AlarmHumiLow As Int16
        Get
            Return GetInvertedInt16(1)
        End Get
        Set(value As Int16)
            SetInvertedInt16(1, value)
        End Set
    End Property

    ''' <summary>
    ''' Hi entry of the first block: enable at 3, value at 4..5.
    ''' </summary>
    Public Property AlarmHumiHiEnable As Boolean
        Get
            Return Data(3) <> 0
        End Get
        Set(value As Boolean)
            Data(3) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmHumiHi As Int16
        Get
            Return GetInvertedInt16(4)
        End Get
        Set(value As Int16)
            SetInvertedInt16(4, value)
        End Set
    End Property

    ''' <summary>
    ''' Hy entry: enable at 6, value at 7..8, which closes the first nine-byte block.
    ''' </summary>
    Public Property AlarmHumiHyEnable As Boolean
        Get
            Return Data(6) <> 0
        End Get
        Set(value As Boolean)
            Data(6) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmHumiHy As Int16
        Get
            Return GetInvertedInt16(7)
        End Get
        Set(value As Int16)
            SetInvertedInt16(7, value)
        End Set
    End Property

    ''' <summary>
    ''' The Temp block, k = 1, starts at 9 * k = 9. Within every block, the Low, Hi and Hy enables
    ''' sit at +0, +3 and +6, and their values at +1, +4 and +7.
    ''' </summary>
    Public Property AlarmTempLowEnable As Boolean
        Get
            Return Data(9) <> 0
        End Get
        Set(value As Boolean)
            Data(9) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTempLow As Int16
        Get
            Return GetInvertedInt16(10)
        End Get
        Set(value As Int16)
            SetInvertedInt16(10, value)
        End Set
    End Property

    Public Property AlarmTempHiEnable As Boolean
        Get
            Return Data(12) <> 0
        End Get
        Set(value As Boolean)
            Data(12) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTempHi As Int16
        Get
            Return GetInvertedInt16(13)
        End Get
        Set(value As Int16)
            SetInvertedInt16(13, value)
        End Set
    End Property

    Public Property AlarmTempHyEnable As Boolean
        Get
            Return Data(15) <> 0
        End Get
        Set(value As Boolean)
            Data(15) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTempHy As Int16
        Get
            Return GetInvertedInt16(16)
        End Get
        Set(value As Int16)
            SetInvertedInt16(16, value)
        End Set
    End Property

    ''' <summary>
    ''' Dp block, k = 2, spanning Data 18..26.
    ''' </summary>
    Public Property AlarmDpLowEnable As Boolean
        Get
            Return Data(18) <> 0
        End Get
        Set(value As Boolean)
            Data(18) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDewpointLow As Int16
        Get
            Return GetInvertedInt16(19)
        End Get
        Set(value As Int16)
            SetInvertedInt16(19, value)
        End Set
    End Property

    Public Property AlarmDpHiEnable As Boolean
        Get
            Return Data(21) <> 0
        End Get
        Set(value As Boolean)
            Data(21) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDewpointHi As Int16
        Get
            Return GetInvertedInt16(22)
        End Get
        Set(value As Int16)
            SetInvertedInt16(22, value)
        End Set
    End Property

    Public Property AlarmDpHyEnable As Boolean
        Get
            Return Data(24) <> 0
        End Get
        Set(value As Boolean)
            Data(24) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDewpointHy As Int16
        Get
            Return GetInvertedInt16(25)
        End Get
        Set(value As Int16)
            SetInvertedInt16(25, value)
        End Set
    End Property

    ''' <summary>
    ''' Fp block, spanning Data 27..35.
    ''' </summary>
    Public Property AlarmFpLowEnable As Boolean
        Get
            Return Data(27) <> 0
        End Get
        Set(value As Boolean)
            Data(27) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmFpLow As Int16
        Get
            Return GetInvertedInt16(28)
        End Get
        Set(value As Int16)
            SetInvertedInt16(28, value)
        End Set
    End Property

    Public Property AlarmFpHiEnable As Boolean
        Get
            Return Data(30) <> 0
        End Get
        Set(value As Boolean)
            Data(30) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmFpHi As Int16
        Get
            Return GetInvertedInt16(31)
        End Get
        Set(value As Int16)
            SetInvertedInt16(31, value)
        End Set
    End Property

    Public Property AlarmFpHyEnable As Boolean
        Get
            Return Data(33) <> 0
        End Get
        Set(value As Boolean)
            Data(33) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmFpHy As Int16
        Get
            Return GetInvertedInt16(34)
        End Get
        Set(value As Int16)
            SetInvertedInt16(34, value)
        End Set
    End Property

    ''' <summary>
    ''' Tw block, spanning Data 36..44.
    ''' </summary>
    Public Property AlarmTwLowEnable As Boolean
        Get
            Return Data(36) <> 0
        End Get
        Set(value As Boolean)
            Data(36) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTwLow As Int16
        Get
            Return GetInvertedInt16(37)
        End Get
        Set(value As Int16)
            SetInvertedInt16(37, value)
        End Set
    End Property

    Public Property AlarmTwHiEnable As Boolean
        Get
            Return Data(39) <> 0
        End Get
        Set(value As Boolean)
            Data(39) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTwHi As Int16
        Get
            Return GetInvertedInt16(40)
        End Get
        Set(value As Int16)
            SetInvertedInt16(40, value)
        End Set
    End Property

    Public Property AlarmTwHyEnable As Boolean
        Get
            Return Data(42) <> 0
        End Get
        Set(value As Boolean)
            Data(42) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmTwHy As Int16
        Get
            Return GetInvertedInt16(43)
        End Get
        Set(value As Int16)
            SetInvertedInt16(43, value)
        End Set
    End Property

    ''' <summary>
    ''' H block, spanning Data 45..53.
    ''' </summary>
    Public Property AlarmHLowEnable As Boolean
        Get
            Return Data(45) <> 0
        End Get
        Set(value As Boolean)
            Data(45) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmHLow As Int16
        Get
            Return GetInvertedInt16(46)
        End Get
        Set(value As Int16)
            SetInvertedInt16(46, value)
        End Set
    End Property

    Public Property AlarmHHiEnable As Boolean
        Get
            Return Data(48) <> 0
        End Get
        Set(value As Boolean)
            Data(48) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmHHi As Int16
        Get
            Return GetInvertedInt16(49)
        End Get
        Set(value As Int16)
            SetInvertedInt16(49, value)
        End Set
    End Property

    Public Property AlarmHHyEnable As Boolean
        Get
            Return Data(51) <> 0
        End Get
        Set(value As Boolean)
            Data(51) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmHHy As Int16
        Get
            Return GetInvertedInt16(52)
        End Get
        Set(value As Int16)
            SetInvertedInt16(52, value)
        End Set
    End Property

    ''' <summary>
    ''' Dv block, spanning Data 54..62.
    ''' </summary>
    Public Property AlarmDvLowEnable As Boolean
        Get
            Return Data(54) <> 0
        End Get
        Set(value As Boolean)
            Data(54) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDvLow As Int16
        Get
            Return GetInvertedInt16(55)
        End Get
        Set(value As Int16)
            SetInvertedInt16(55, value)
        End Set
    End Property

    Public Property AlarmDvHiEnable As Boolean
        Get
            Return Data(57) <> 0
        End Get
        Set(value As Boolean)
            Data(57) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDvHi As Int16
        Get
            Return GetInvertedInt16(58)
        End Get
        Set(value As Int16)
            SetInvertedInt16(58, value)
        End Set
    End Property

    Public Property AlarmDvHyEnable As Boolean
        Get
            Return Data(60) <> 0
        End Get
        Set(value As Boolean)
            Data(60) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmDvHy As Int16
        Get
            Return GetInvertedInt16(61)
        End Get
        Set(value As Int16)
            SetInvertedInt16(61, value)
        End Set
    End Property

    ''' <summary>
    ''' Q block, spanning Data 63..71. GetData sends Data 48..63 in packet 3 and 64..79 in packet 4,
    ''' so this enable byte and its value at 64..65 go out in different packets.
    ''' </summary>
    Public Property AlarmQLowEnable As Boolean
        Get
            Return Data(63) <> 0
        End Get
        Set(value As Boolean)
            Data(63) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmQLow As Int16
        Get
            Return GetInvertedInt16(64)
        End Get
        Set(value As Int16)
            SetInvertedInt16(64, value)
        End Set
    End Property

    Public Property AlarmQHiEnable As Boolean
        Get
            Return Data(66) <> 0
        End Get
        Set(value As Boolean)
            Data(66) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmQHi As Int16
        Get
            Return GetInvertedInt16(67)
        End Get
        Set(value As Int16)
            SetInvertedInt16(67, value)
        End Set
    End Property

    Public Property AlarmQHyEnable As Boolean
        Get
            Return Data(69) <> 0
        End Get
        Set(value As Boolean)
            Data(69) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmQHy As Int16
        Get
            Return GetInvertedInt16(70)
        End Get
        Set(value As Int16)
            SetInvertedInt16(70, value)
        End Set
    End Property

    ''' <summary>
    ''' R block, spanning Data 72..80. AlarmRHy at 79..80 straddles packet 4 (64..79) and packet 5
    ''' (80..95), so its two bytes are written by separate commands.
    ''' </summary>
    Public Property AlarmRLowEnable As Boolean
        Get
            Return Data(72) <> 0
        End Get
        Set(value As Boolean)
            Data(72) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmRLow As Int16
        Get
            Return GetInvertedInt16(73)
        End Get
        Set(value As Int16)
            SetInvertedInt16(73, value)
        End Set
    End Property

    Public Property AlarmRHiEnable As Boolean
        Get
            Return Data(75) <> 0
        End Get
        Set(value As Boolean)
            Data(75) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmRHi As Int16
        Get
            Return GetInvertedInt16(76)
        End Get
        Set(value As Int16)
            SetInvertedInt16(76, value)
        End Set
    End Property

    Public Property AlarmRHyEnable As Boolean
        Get
            Return Data(78) <> 0
        End Get
        Set(value As Boolean)
            Data(78) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmRHy As Int16
        Get
            Return GetInvertedInt16(79)
        End Get
        Set(value As Int16)
            SetInvertedInt16(79, value)
        End Set
    End Property

    ''' <summary>
    ''' E block, spanning Data 81..89.
    ''' </summary>
    Public Property AlarmELowEnable As Boolean
        Get
            Return Data(81) <> 0
        End Get
        Set(value As Boolean)
            Data(81) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmELow As Int16
        Get
            Return GetInvertedInt16(82)
        End Get
        Set(value As Int16)
            SetInvertedInt16(82, value)
        End Set
    End Property

    Public Property AlarmEHiEnable As Boolean
        Get
            Return Data(84) <> 0
        End Get
        Set(value As Boolean)
            Data(84) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmEHi As Int16
        Get
            Return GetInvertedInt16(85)
        End Get
        Set(value As Int16)
            SetInvertedInt16(85, value)
        End Set
    End Property

    Public Property AlarmEHyEnable As Boolean
        Get
            Return Data(87) <> 0
        End Get
        Set(value As Boolean)
            Data(87) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmEHy As Int16
        Get
            Return GetInvertedInt16(88)
        End Get
        Set(value As Int16)
            SetInvertedInt16(88, value)
        End Set
    End Property

    ''' <summary>
    ''' Ew block, spanning Data 90..98.
    ''' </summary>
    Public Property AlarmEwLowEnable As Boolean
        Get
            Return Data(90) <> 0
        End Get
        Set(value As Boolean)
            Data(90) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmEwLow As Int16
        Get
            Return GetInvertedInt16(91)
        End Get
        Set(value As Int16)
            SetInvertedInt16(91, value)
        End Set
    End Property

    Public Property AlarmEwHiEnable As Boolean
        Get
            Return Data(93) <> 0
        End Get
        Set(value As Boolean)
            Data(93) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmEwHi As Int16
        Get
            Return GetInvertedInt16(94)
        End Get
        Set(value As Int16)
            SetInvertedInt16(94, value)
        End Set
    End Property

    Public Property AlarmEwHyEnable As Boolean
        Get
            Return Data(96) <> 0
        End Get
        Set(value As Boolean)
            Data(96) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmEwHy As Int16
        Get
            Return GetInvertedInt16(97)
        End Get
        Set(value As Int16)
            SetInvertedInt16(97, value)
        End Set
    End Property

    ''' <summary>
    ''' SVD block, k = 11, spanning Data 99..107: enables at 99, 102 and 105, values at 100, 103 and
    ''' 106.
    ''' </summary>
    Public Property AlarmSVDLowEnable As Boolean
        Get
            Return Data(99) <> 0
        End Get
        Set(value As Boolean)
            Data(99) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmSVDLow As Int16
        Get
            Return GetInvertedInt16(100)
        End Get
        Set(value As Int16)
            SetInvertedInt16(100, value)
        End Set
    End Property

    Public Property AlarmSVDHiEnable As Boolean
        Get
            Return Data(102) <> 0
        End Get
        Set(value As Boolean)
            Data(102) = If(value, 1, 0)
        End Set
    End Property

    Public Property AlarmSVDHi As Int16
        Get
            Return GetInvertedInt16(103)
        End Get
        Set(value As Int16)
            SetInvertedInt16(103, value)
        End Set
    End Property

    Public Property AlarmSVDHyEnable As Boolean
        Get
            Return Data(105) <> 0
        End Get
        Set(value As Boolean)
            Data(105) = If(value, 1, 0)
        End Set
    End Property

    ''' <summary>
    ''' The low byte of this value is Data(107), the final element, which is sent in the 12-byte
    ''' last packet.
    ''' </summary>
    Public Property AlarmSVDHy As Int16
        Get
            Return GetInvertedInt16(106)
        End Get
        Set(value As Int16)
            SetInvertedInt16(106, value)
        End Set
    End Property

    ''' <summary>
    ''' With the default 108-byte buffer this yields "ERD 0;0063;108;", with Address padded to four
    ''' digits and the byte count to three.
    ''' </summary>
    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return $"ERD 0;{Address:0000};{Data.Length:000};"
        End Get
    End Property

    ''' <summary>
    ''' Stores the given array itself rather than a copy, so later changes by the caller show up in
    ''' the properties. Clone relies on passing a fresh copy here.
    ''' </summary>
    Public Sub SetData(newData() As Byte)
        Me.Data = newData
    End Sub

    ''' <summary>
    ''' Parses each field as one byte into Data in order, without resizing Data; for example,
    ''' "1;0;44;" sets Data(0)=1, Data(1)=0 and Data(2)=44. A non-number, a value outside 0..255, or
    ''' more fields than Data holds throws an exception. The error goes to
    ''' Communication.ExceptionHandling and is not rethrown, and bytes written before the failure
    ''' stay changed.
    ''' </summary>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim DataStrings() As String = DataString.Split(";")

            For i As Integer = 0 To DataStrings.Length - 2 ' Last element is empty, so -2
                Me.Data(i) = Byte.Parse(DataStrings(i))
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Hidden from property grids. Returns one "EWR" per packet, giving 7 for 108 bytes because
    ''' Ceiling(108 / 16) = Ceiling(6.75) = 7. Element i pairs with element i of GetData.
    ''' </summary>
    <System.ComponentModel.Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            'Einzelne Pakete bestehen aus: Password + Block Start Adresse + 16 Byte Block Daten
            Dim PackageCount As Integer = Math.Ceiling(Data.Length / WR_PACKAGE_SIZE)
            Dim commands(PackageCount - 1) As String

            For i As Integer = 0 To PackageCount - 1
                commands(i) = "EWR"
            Next

            Return commands
        End Get
    End Property

    ''' <summary>
    ''' Builds one payload per packet: "0;" plus the packet's four-digit start address, then its
    ''' bytes as three-digit fields. For 108 bytes, packet 0 is "0;0063;" followed by Data(0..15),
    ''' and packet 6 is "0;0159;" followed by only the 12 bytes 96..107.
    ''' </summary>
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim PackageCount As Integer = Math.Ceiling(Data.Length / WR_PACKAGE_SIZE)
        Dim commands(PackageCount - 1) As String

        For i As Integer = 0 To PackageCount - 1
            Dim duty As String = $"0;{Address + i * WR_PACKAGE_SIZE:0000};"

            For j As Integer = 0 To 15
                Dim index As Integer = i * 16 + j
                ' Ends the last, shorter packet at the end of Data instead of reading past it.
                If index >= Data.Length Then Exit For
                ' Each byte is zero-padded to three digits; for example, 5 becomes "005;".
                duty = $"{duty}{Data(index):000};"
            Next
            commands(i) = duty
        Next

        Return commands
    End Function

    Public Function Clone() As DeviceAlarms
        ' The new instance's 108-byte buffer is replaced by a copy of this one, so the clone keeps
        ' the source's length and later edits on either side do not affect the other.
        Dim clon As New DeviceAlarms
        Dim dataCopy(Me.Data.Length - 1) As Byte
        System.Array.Copy(Me.Data, dataCopy, Me.Data.Length)
        clon.SetData(dataCopy)
        Return clon
    End Function

    ''' <summary>
    ''' Reads Data(dataIdx) as the high byte and Data(dataIdx + 1) as the low byte. On a
    ''' little-endian machine, BitConverter.ToInt16 expects the low byte first, so the reverse puts
    ''' the pair into the order it needs. dataIdx + 1 must lie inside Data.
    ''' </summary>
    Private Function GetInvertedInt16(dataIdx As Integer) As Int16
        Dim bytes(1) As Byte
        Array.Copy(Data, dataIdx, bytes, 0, 2)
        Array.Reverse(bytes)
        Return BitConverter.ToInt16(bytes, 0)
    End Function

    ''' <summary>
    ''' Inverse of GetInvertedInt16: on a little-endian machine GetBytes yields the low byte first,
    ''' and the reverse puts the high byte first. Only these two bytes are overwritten, so the
    ''' neighbouring enable bytes stay untouched.
    ''' </summary>
    Private Sub SetInvertedInt16(dataIdx As Integer, value As Int16)
        Dim bytes As Byte() = BitConverter.GetBytes(value)
        Array.Reverse(bytes)
        Array.Copy(bytes, 0, Data, dataIdx, 2)
    End Sub

End Class
End Namespace
