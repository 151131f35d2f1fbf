' Keeps a 256-byte image of a device's manufacturing data and exposes typed properties that read
' and write fields at fixed offsets inside it, grouped for a property grid and serialisable to
' XML. The image is filled by SetData from a semicolon-separated list of decimal byte values,
' returned for the request built by ReadCommand, which covers the whole block. GetData sends it
' back as 32-byte chunks, each prefixed with its start address, and WriteCommand yields the same
' number of "EWR" entries. Every property except FileVersion and WriteMode works on the one shared
' Data array, so its fields only mean something after SetData or the setters have filled it.
Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.Xml.Serialization

Namespace PF5
''' <summary>
''' Manufacturing data memory
''' </summary>
<TypeConverter(GetType(ExpandableObjectConverter))>
Public Class DeviceMFG
    Implements IReadProperty
    Implements IWriteProperty

    ''' <summary>
    ''' Base address of the block in device memory; ReadCommand uses it and GetData adds it to each
    ''' chunk's start offset.
    ''' </summary>
    Private Const Address = 0
    ''' <summary>
    ''' Upper bound 255 gives 256 bytes, and Data.Length sets both the count requested by
    ''' ReadCommand (256) and the number of 32-byte chunks (8).
    ''' </summary>
    Private Data(255) As Byte  'max Größe

    ''' <summary>
    ''' Held only in this object, outside Data, so it is never part of the bytes read from or
    ''' written to the device.
    ''' </summary>
    Private m_FileVersion As String

    Public Enum eWriteMode
        WRITE_FILE_RELEVANT = 0
        WRITE_ALL = 1
        WRITE_SERIALNUMBER = 2
    End Enum

    Public Enum PF5PressureSensorType As Byte
        DLVR_10Pa = 0
        DLVR_25Pa = 1
        DLVR_50Pa = 2
        DLVR_100Pa = 3
        DLVR_250Pa = 4
        DLVR_500Pa = 5
        LDE_10Pa = &H10
        LDE_25Pa = &H11
        LDE_50Pa = &H12
        LDE_100Pa = &H13
        LDE_250Pa = &H14
        LDE_500Pa = &H15
    End Enum

    ''' <summary>
    ''' Byte offsets into Data: Name spans 6–17 (12 bytes), ProdDate 22–25, SerialNr 28–37, DAC_Nr
    ''' 38–39 and MAC 40–45; each property reads exactly these widths.
    ''' </summary>
    Public Enum eAdr
        MFG_Bits1 = 0
        MFG_Bits2 = 1
        MFG_ID = 2
        MFG_Device = 4
        MFG_Name = 6
        MFG_PressSensorTyp = 18
        MFG_HWVersion = 20
        MFG_ProdDate = 22
        MFG_ProdID = 26
        MFG_SerialNr = 28
        MFG_DAC_Nr = 38
        MFG_MAC = 40
        MFG_Reserve1 = 46
    End Enum

    <Category("Write-Settings")>
    <XmlIgnore>
    Public ReadOnly Property WriteMode As eWriteMode
        Get
            ' Fixed value with XmlIgnore, so it is neither settable nor saved with the other
            ' settings.
            Return eWriteMode.WRITE_ALL
        End Get
    End Property
#Region "Bit1"

    <Category("MFG-Bits")>
    Public Property DiffPressureEnable() As Boolean
        Get
            ' Each flag is one bit of byte 0 (or byte 1 below); the setter ORs the mask in or ANDs
            ' it out, leaving the other bits of that byte unchanged.
            Return (Data(eAdr.MFG_Bits1) And &H1) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H1  'MGF on
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And Not &H1 'MFG off
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property Pt100Enable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits1) And &H2) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H2  'MGF on
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And Not &H2 'MFG off
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property HC2Enable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits1) And &H4) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H4  'MGF on
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And Not &H4 'MFG off
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property HF5Enable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits1) And &H8) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H8  'MGF on
            Else
                Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And Not &H8 'MFG off
            End If
        End Set
    End Property


#End Region

#Region "Bit2"
    <Category("MFG-Bits")>
    Public Property EthernetEnable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits2) And &H1) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H1  'MGF on
            Else
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And Not &H1 'MFG off
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property BluetoothEnable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits2) And &H2) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H2  'MGF on
            Else
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And Not &H2 'MFG off
            End If
        End Set
    End Property

    <Category("MFG-Bits")>
    Public Property RS485Enable() As Boolean
        Get
            Return (Data(eAdr.MFG_Bits2) And &H4) > 0
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H4  'MGF on
            Else
                Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And Not &H4 'MFG off
            End If
        End Set
    End Property


#End Region

    <Category("MFG")>
    Public Property IDChar() As Char
        Get
            Return Chr(Data(eAdr.MFG_ID))
        End Get
        Set(ByVal value As Char)
            Data(eAdr.MFG_ID) = Asc(value)
        End Set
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
    <Category("MFG")>
    Public Property DeviceName() As String
        Get
            Dim me_string As ASCIIEncoding = New ASCIIEncoding()
            ' Decodes the 12 bytes at offset 6; Trim strips the padding spaces the setter adds, so
            ' an all-space name reads as an empty string.
            Return me_string.GetString(Data, eAdr.MFG_Name, 12).Trim
        End Get
        Set(ByVal value As String)
            ' Padding to 12 makes sure all 12 bytes are overwritten; only the first 12 characters
            ' of a longer name are encoded, and ASCIIEncoding turns non-ASCII characters into '?'.
            value = value.PadRight(12)
            Dim me_string As ASCIIEncoding = New ASCIIEncoding()
            me_string.GetBytes(value, 0, 12, Data, eAdr.MFG_Name)
        End Set
    End Property

    <Category("MFG")>
    Public Property PressSensorTyp() As PF5PressureSensorType
        Get
            ' The byte is cast without checking, so a value outside 0–5 and &H10–&H15 shows up as
            ' a plain number of the enum.
            Return CType(Data(eAdr.MFG_PressSensorTyp), PF5PressureSensorType)
        End Get
        Set(ByVal value As PF5PressureSensorType)
            Data(eAdr.MFG_PressSensorTyp) = value
        End Set
    End Property

    <Category("MFG")>
    Public Property HWVersion() As Byte
        Get
            Return Data(eAdr.MFG_HWVersion)
        End Get
        Set(ByVal value As Byte)
            Data(eAdr.MFG_HWVersion) = value
        End Set
    End Property
    <Category("MFG")>
    Public Property ProdDate() As Date
        Get
            Dim tmp = BitConverter.ToUInt32(Data, eAdr.MFG_ProdDate)
            Dim me_result As Date = New Date(2007, 1, 1)
            ' The stored UInt32 counts 5-second steps since 1 Jan 2007, e.g. a count of 12 gives
            ' 00:01:00 on that day; the full range covers roughly 680 years.
            Return me_result.AddSeconds(CLng(tmp) * 5)

        End Get
        Set(ByVal value As Date)
            ' Integer division truncates to the 5-second step: 00:01:03 is 63 s, stored as 12, and
            ' reads back as 00:01:00; dates before 2007 give a negative count, which CUInt rejects
            ' with an overflow.
            Dim tmp As UInt32 = CUInt(DateDiff(DateInterval.Second, New Date(2007, 1, 1), value) \ 5)

            Dim tmp1 = BitConverter.GetBytes(tmp)
            Data(eAdr.MFG_ProdDate) = tmp1(0)
            Data(eAdr.MFG_ProdDate + 1) = tmp1(1)
            Data(eAdr.MFG_ProdDate + 2) = tmp1(2)
            Data(eAdr.MFG_ProdDate + 3) = tmp1(3)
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
    <Category("MFG")>
    Public ReadOnly Property ProdIDString() As String
        Get
            ' Joins ProdID with the production time in seconds since 2007, zero-padded to 10
            ' digits; ProdID 3 and a stored count of 12 give "3-0000000060".
            Return ProdID & "-" & DateDiff(DateInterval.Second, New Date(2007, 1, 1), ProdDate).ToString("0000000000")
        End Get
    End Property

    <Category("MFG")>
    Public Property SerialNumber() As String
        Get
            Dim me_string As ASCIIEncoding = New ASCIIEncoding()
            Return me_string.GetString(Data, eAdr.MFG_SerialNr, 10).Trim
        End Get
        Set(ByVal value As String)
            ' Left-padding with '0' fills all 10 bytes, so "1234" is stored as "0000001234"; only
            ' the first 10 characters of a longer value are written.
            value = value.PadLeft(10, "0"c)

            Dim me_string As ASCIIEncoding = New ASCIIEncoding()
            me_string.GetBytes(value, 0, 10, Data, eAdr.MFG_SerialNr)
        End Set
    End Property

    <Category("MFG")>
    Public Property DACCount() As UShort
        Get
            ' Two bytes at offset 38, combined in BitConverter's byte order, the same order the
            ' setter uses to split them.
            Return BitConverter.ToUInt16(Data, eAdr.MFG_DAC_Nr)
        End Get
        Set(ByVal value As UShort)
            Dim tmp1 = BitConverter.GetBytes(value)
            Array.Copy(tmp1, 0, Data, eAdr.MFG_DAC_Nr, tmp1.Length)
        End Set
    End Property
    <Browsable(False)>
    <XmlElement("MAC")>
    Public Property MACStr() As String
        Get
            ' Text form used only for XML, since MAC itself carries XmlIgnore;
            ' PhysicalAddress.ToString gives plain hex digits, which PhysicalAddress.Parse accepts
            ' again on load.
            Return MAC.ToString
        End Get
        Set(ByVal value As String)
            MAC = PhysicalAddress.Parse(value)
        End Set
    End Property

    <Category("MFG")>
    <XmlIgnore>
    Public Property MAC() As PhysicalAddress
        Get
            Dim tmp1(5) As Byte
            ' Always reads the six bytes at offset 40; the setter copies as many bytes as the
            ' address it is given holds.
            Array.Copy(Data, eAdr.MFG_MAC, tmp1, 0, tmp1.Length)
            Return New PhysicalAddress(tmp1)
        End Get
        Set(ByVal value As PhysicalAddress)
            Dim tmp1() As Byte = value.GetAddressBytes
            Array.Copy(tmp1, 0, Data, eAdr.MFG_MAC, tmp1.Length)
        End Set
    End Property

    <Category("Version")>
    Public Property FileVersion As String
        Get
            Return m_FileVersion
        End Get
        Set(value As String)
            m_FileVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Build Readcommand
    ''' In this case the complete dataarray of manufacturing 0
    ''' </summary>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' With Address 0 and 256 bytes the request is "ERD 0;00000;256;", covering the whole
            ' block in one read.
            Return String.Format("ERD {0:0};{1:00000};{2:000};", 0, CInt(Address), Data.Length)

        End Get

    End Property

#Region "IWriteProperty"
    <Browsable(False)>
    Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get

            ' One entry per 32-byte chunk, the same count GetData produces: Ceiling(256 / 32) = 8.
            Dim tmp_Len2 As Integer = CInt(Math.Ceiling(Data.Length / 32))

            Dim me_tmp_command(tmp_Len2 - 1) As String
            For i = 0 To tmp_Len2 - 1
                me_tmp_command(i) = "EWR"
            Next

            Return me_tmp_command
        End Get
    End Property
#End Region

#Region "Getdata"
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' A reply like "12;0;255;" splits into "12", "0", "255" and a trailing empty element,
            ' so the loop stops one short of the array end and fills Data from index 0.
            Dim tmp = DataString.Split(";")
            For i = 0 To tmp.Length - 2
                Data(i) = Byte.Parse(tmp(i))
            Next
        Catch ex As Exception
            ' A value that is not a byte, or more than 256 values, ends parsing here; bytes parsed
            ' before the error stay in Data, and the error goes to the shared handler instead of
            ' the caller.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try

    End Sub
#End Region

#Region "GetData"
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim tmp_Len2 As Integer = CInt(Math.Ceiling(Data.Length / 32))
        Dim me_tmp_command(tmp_Len2 - 1) As String
        'Max 32 byte / readcommand
        For i = 0 To tmp_Len2 - 1
            ' Each chunk starts with "0;" and its five-digit start offset, e.g. "0;00032;" for the
            ' second chunk, followed by its bytes as three-digit decimals such as "007;".
            Dim tmp = String.Format("{0:0};{1:00000};", 0, CInt(Address + (i * 32)))
            For j = 0 To 32 - 1
                Dim tmp_ReadPos As Integer = (i * 32) + j
                ' Stops a final chunk early when the array length is not a multiple of 32; with
                ' 256 bytes every chunk holds exactly 32 values.
                If tmp_ReadPos < Data.Length Then
                    tmp = String.Format("{0}{1:000};", tmp, (Data(tmp_ReadPos)))
                Else
                    Exit For
                End If
            Next
            me_tmp_command(i) = tmp
        Next
        Return me_tmp_command
    End Function
#End Region


    Sub New()
        ' Goes through the setters, so the serial bytes become "00????????" after zero-padding,
        ' and the name bytes become 12 spaces, which DeviceName reads back as empty.
        SerialNumber = "????????"
        DeviceName = Space(12)
    End Sub
End Class
End Namespace
