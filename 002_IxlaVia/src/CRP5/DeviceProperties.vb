' Holds the device's entire 1024-byte configuration image in one private array and exposes each
' setting as a typed property that reads or writes a fixed offset in it. The offsets come from the
' private address enums near the end of the class. Flags share bytes and are changed with masks so
' that neighbouring bits survive. Multi-byte numbers go through BitConverter in host byte order.
' SetData fills the image from a semicolon-separated reply to ReadCommand, and GetData cuts the
' image into 32-byte text chunks that pair, index for index, with the names from WriteCommand. The
' constructor fills in network, colour and backlight defaults, and every other byte starts at zero
' until SetData runs.
Imports System.Drawing

Namespace CRP5
''' <summary>
''' Category attributes group the properties in a property grid, and Browsable(False) hides a
''' property there. XmlIgnore keeps a property out of XML serialization, so an XmlSerializer writes
''' and reads only the other public read-write properties. The read-only MAC is skipped either way.
''' </summary>
Public Class DeviceProperties
    Implements IReadProperty
    Implements IWriteProperty
    Implements IWriteProtection

    ''' <summary>
    ''' Serves two purposes. It sets the element count of Data, because an upper bound of Address -
    ''' 1 gives 1024 elements. It is also the device start address that ReadCommand and GetData
    ''' place in their command text. The highest byte used by any property is 997, the end of
    ''' ValvesZeroAdjustRepeatTime, so every field lies inside the array.
    ''' </summary>
    Private Const Address As Integer = &H400
    ''' <summary>
    ''' The configuration image itself. Every property works on it directly, with no checks beyond
    ''' the array bounds, so the offset enums alone decide which bytes belong to which setting.
    ''' </summary>
    Private Data(Address - 1) As Byte


    ''' <summary>
    ''' Bit 0 (mask 1) of byte 0. The getter ANDs the byte with the mask, and CBool turns any
    ''' nonzero result into True.
    ''' </summary>
    <ComponentModel.Category("Device")>
    Public Property TrendEnable As Boolean
        Get
            ' ANDing a Byte with the enum mask produces an Integer, so CBool sees 0 or the mask
            ' value and nothing else.
            Return CBool(Data(eAdrDevice.D_Bits1) And Device1Bits.TrendEnable)
        End Get
        Set(value As Boolean)
            ' Setting ORs the mask in and clearing ANDs with its complement, so the other flags in
            ' the same byte keep their values. If byte 0 holds 3, clearing TrendEnable leaves 2.
            If value Then
                Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) Or Device1Bits.TrendEnable
            Else
                ' Not of the mask 1 is -2. ANDing that with a byte still gives a value from 0 to
                ' 255, so the implicit narrowing back to Byte cannot overflow.
                Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) And Not Device1Bits.TrendEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Bit 1 (mask 2) of byte 0, the same byte TrendEnable uses. XML serialization skips it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LoggingEnable As Boolean
        Get
            Return CBool(Data(eAdrDevice.D_Bits1) And Device1Bits.LoggingEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) Or Device1Bits.LoggingEnable
            Else
                Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) And Not Device1Bits.LoggingEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Two bytes at offsets 2 and 3, low byte first on a little-endian host. For example, bytes
    ''' 0x2C and 0x01 read as 300. XML serialization skips it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property MeasureIntervall As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrDevice.D_Interval)
        End Get
        Set(value As UShort)
            ' GetBytes of a UShort returns exactly two bytes, and the copy lays them over the
            ' field without touching bytes 1 or 4.
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrDevice.D_Interval, 2)
        End Set
    End Property
    ''' <summary>
    ''' Bytes 4 and 5, using the same two-byte encoding as MeasureIntervall, and also skipped by XML
    ''' serialization.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LogIntervall As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrDevice.D_LogInterval)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrDevice.D_LogInterval, 2)
        End Set
    End Property
    ''' <summary>
    ''' Bytes 6 and 7. Unlike the two interval properties, it stays in XML serialization and shows
    ''' under the Device group.
    ''' </summary>
    <ComponentModel.Category("Device")>
    Public Property DPressureFilter As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrDevice.D_DiffPrFilter)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrDevice.D_DiffPrFilter, 2)
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 8 as a whole. Any nonzero byte reads as True, while the setter writes exactly 1 or
    ''' 0. IIf returns an Object, which CByte converts back to a byte.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property Protection As Boolean Implements IWriteProtection.Protection
        Get
            Return CBool(Data(eAdrDevice.D_LockState))
        End Get
        Set(value As Boolean)
            Data(eAdrDevice.D_LockState) = CByte(IIf(value, 1, 0))
        End Set
    End Property
    ''' <summary>
    ''' Eight bytes at offsets 10 through 17. The getter decodes them as UTF-8, strips NUL
    ''' characters from both ends and then strips whitespace, so the space padding the setter adds
    ''' never comes back.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property Password As String Implements IWriteProtection.Password
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDevice.D_LockPw, 8).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            ' Padding fills the field with spaces. Longer input keeps only the leading characters
            ' whose encoding fits in eight bytes, and Nothing throws here.
            value = value.PadRight(8)
            WriteFixedText(value, Data, eAdrDevice.D_LockPw, 8)
        End Set
    End Property
    ''' <summary>
    ''' Signed 32-bit value at offsets 22 through 25, placed after the four-byte FDADate field at 18
    ''' through 21.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property FDA_ID As Integer
        Get
            Return BitConverter.ToInt32(Data, eAdrDevice.D_FDA_ID)
        End Get
        Set(value As Integer)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrDevice.D_FDA_ID, 4)
        End Set
    End Property
    ''' <summary>
    ''' Bytes 18 through 21 count five-second steps from the fixed epoch written in both accessors.
    ''' A stored count of 720 reads as 3600 seconds, one hour after that epoch.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property FDADate As Date
        Get
            Dim S As UInt32 = BitConverter.ToUInt32(Data, eAdrDevice.D_FDADate)
            ' A field with every bit set, equal to UInt32.MaxValue, reads as the epoch itself
            ' rather than as a date far in the future.
            If S = UInt32.MaxValue Then S = 0
            Dim D As Date = #1/1/2000#
            ' S * 5 multiplies a UInteger by an Integer, which VB widens to Long, so even the
            ' largest count does not overflow before AddSeconds.
            Return D.AddSeconds(S * 5)
        End Get
        Set(value As Date)
            ' DateDiff returns whole seconds as a Long, and dividing by 5 gives a Double.
            ' Convert.ToUInt32 rounds that Double to the nearest integer, with ties going to the
            ' even value. For example, 12 seconds gives 2.4 and stores 2, so a round trip can
            ' shift the time by up to two and a half seconds. A date before the epoch gives a
            ' negative value, and Convert throws OverflowException.
            Dim s As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, #1/1/2000#, value) / 5)
            Dim Val() As Byte = BitConverter.GetBytes(s)
            Array.Copy(Val, 0, Data, eAdrDevice.D_FDADate, 4)
        End Set
    End Property
    ''' <summary>
    ''' Twelve bytes at offsets 64 through 75. The fourteen description texts sit back to back in
    ''' 12-byte slots from 64 to 231, so the length passed here must match the spacing in
    ''' eAdrDescriptions.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property Description As String
        Get
            ' Decodes the whole slot as UTF-8, then trims NULs and whitespace. A value stored as
            ' "Room" plus eight spaces reads back as "Room".
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Device, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            ' The value is padded with spaces first. A longer value keeps only the leading
            ' characters whose encoding fits in 12 bytes, and Nothing throws at PadRight.
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Device, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 76 through 87, directly after the device description.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionPressure As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_DiffPress, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_DiffPress, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 88 through 99. The six relay description slots follow in steps of 12, up to
    ''' 159.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay1 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel1, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            ' Padding to the slot length means a shorter new text fully covers any longer old text
            ' in the slot. A Nothing value throws at PadRight before any byte changes.
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel1, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 100 through 111.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay2 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel2, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel2, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 112 through 123.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay3 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel3, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel3, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 124 through 135.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay4 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel4, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel4, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 136 through 147.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay5 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel5, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel5, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 148 through 159, the last of the six relay descriptions.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionRelay6 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel6, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Rel6, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 160 through 171.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionHC2 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Probe, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_Probe, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 172 through 183.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionAnalogIn1 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AIn1, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_AIn1, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 184 through 195.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionAnalogIn2 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AIn2, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_AIn2, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 196 through 207. The longer texts shown for this input's two states sit
    ''' elsewhere, at 738 and 758.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionDigitalIn1 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_DIn1, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_DIn1, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 208 through 219.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionDigitalIn2 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_DIn2, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_DIn2, 12)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 220 through 231, the last slot before the reserve entry at 232.
    ''' </summary>
    <ComponentModel.Category("Description")>
    Public Property DescriptionAmbientPressure As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AmbiPressure, 12).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(12)
            WriteFixedText(value, Data, eAdrDescriptions.D_AmbiPressure, 12)
        End Set
    End Property
    ''' <summary>
    ''' Single byte at offset 256, cast straight to the enum with no range check, so a byte outside
    ''' the one defined member still converts. XML serialization skips it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property UnitHumi As eHumiUnit
        Get
            Return CType(Data(eAdrUnit.U_Humi), eHumiUnit)
        End Get
        Set(value As eHumiUnit)
            ' CType from an enum to Byte is checked, so a value above 255 would throw
            ' OverflowException. Every defined member of the enums stored in single bytes here is
            ' below 256.
            Data(eAdrUnit.U_Humi) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 258. The unit selectors use every second byte from 256 to 268, and no property here
    ''' uses the odd bytes between them.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitTemp As eTempUnit
        Get
            Return CType(Data(eAdrUnit.U_Temp), eTempUnit)
        End Get
        Set(value As eTempUnit)
            Data(eAdrUnit.U_Temp) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 260, holding an eAmbiPressUnit value from 0 to 2.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitAmbiPressure As eAmbiPressUnit
        Get
            Return CType(Data(eAdrUnit.U_AmbiPress), eAmbiPressUnit)
        End Get
        Set(value As eAmbiPressUnit)
            Data(eAdrUnit.U_AmbiPress) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 262, holding an eEnthalpyUnit value of 0 or 1.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitEnthalpy As eEnthalpyUnit
        Get
            Return CType(Data(eAdrUnit.U_Enthalpy), eEnthalpyUnit)
        End Get
        Set(value As eEnthalpyUnit)
            Data(eAdrUnit.U_Enthalpy) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 264, holding an eConcVolUnit value of 0 or 1.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitConcentration1 As eConcVolUnit
        Get
            Return CType(Data(eAdrUnit.U_ConcVol), eConcVolUnit)
        End Get
        Set(value As eConcVolUnit)
            Data(eAdrUnit.U_ConcVol) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 266, holding an eConcWeightUnit value of 0 or 1.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitConcentration2 As eConcWeightUnit
        Get
            Return CType(Data(eAdrUnit.U_ConcWeight), eConcWeightUnit)
        End Get
        Set(value As eConcWeightUnit)
            Data(eAdrUnit.U_ConcWeight) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 268, holding an eDiffPressUnit value from 0 to 7.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitDiffPressure As eDiffPressUnit
        Get
            Return CType(Data(eAdrUnit.U_DiffPress), eDiffPressUnit)
        End Get
        Set(value As eDiffPressUnit)
            Data(eAdrUnit.U_DiffPress) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Two-byte text at 270; a longer value keeps only the leading characters that fit in two bytes.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitHumiString As String
        Get
            ' Reads bytes 270 and 271 only, so the text holds at most two ASCII characters or one
            ' two-byte UTF-8 character.
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrUnit.U_HumiStr, 2).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(2)
            WriteFixedText(value, Data, eAdrUnit.U_HumiStr, 2)
        End Set
    End Property
    ''' <summary>
    ''' Four-byte text at 272; UnitAnalogIn2 follows at 276, and a longer value keeps only the
    ''' leading characters that fit in four bytes.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitAnalogIn1 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrUnit.U_AIn1, 4).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(4)
            WriteFixedText(value, Data, eAdrUnit.U_AIn1, 4)
        End Set
    End Property
    ''' <summary>
    ''' Bytes 276 through 279, ending just before the unit reserve entry at 280.
    ''' </summary>
    <ComponentModel.Category("Unit")>
    Public Property UnitAnalogIn2 As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrUnit.U_AIn2, 4).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(4)
            WriteFixedText(value, Data, eAdrUnit.U_AIn2, 4)
        End Set
    End Property
    ''' <summary>
    ''' Bit 0 (mask 1) of byte 320. The eight FixValue enable flags fill every bit of this byte,
    ''' from EnableDP at mask 1 to EnableCalc at mask 128, and each setter leaves the other seven
    ''' bits alone.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDPEnable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableDP)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableDP
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableDP
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueHumiEnable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableHumi)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableHumi
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableHumi
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 4 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueTempEnable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableTemp)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableTemp
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableTemp
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 8 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueAnalogIn1Enable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableAIn1)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableAIn1
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableAIn1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 16 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueAnalogIn2Enable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableAIn2)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableAIn2
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableAIn2
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 32 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDigitalIn1Enable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableDIn1)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableDIn1
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableDIn1
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 64 of byte 320.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDigitalIn2Enable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableDIn2)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableDIn2
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableDIn2
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 128 of byte 320, the top bit. CBool still gives True because the AND result is an
    ''' Integer of 128, not a signed byte.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueCalcEnable As Boolean
        Get
            Return CBool(Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableCalc)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableCalc
            Else
                Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And Not FixValue1Bits.EnableCalc
            End If
        End Set
    End Property
    ''' <summary>
    ''' IEEE 754 single-precision value at offsets 322 through 325, in host byte order. The
    ''' following FixValue floats continue in four-byte steps through 341.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDP As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_DiffPress)
        End Get
        Set(value As Single)
            ' GetBytes of a Single always returns four bytes, matching the copy length. NaN and
            ' infinities are stored bit for bit like any other value.
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_DiffPress, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 326 through 329.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueHumi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_Humi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_Humi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 330 through 333.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueTemp As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_Temp)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_Temp, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 334 through 337.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueAnalogIn1 As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_AIn1)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_AIn1, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 338 through 341, just before the two digital bytes.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueAnalogIn2 As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_AIn2)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_AIn2, 4)
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 342 as a whole. A nonzero byte reads as True, and the setter writes 1 or 0.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDigitalIn1 As Boolean
        Get
            Return CBool(Data(eAdrFix.F_DIn1))
        End Get
        Set(value As Boolean)
            Data(eAdrFix.F_DIn1) = CByte(IIf(value, 1, 0))
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 344 as a whole, with the same 1 or 0 encoding as FixValueDigitalIn1.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueDigitalIn2 As Boolean
        Get
            Return CBool(Data(eAdrFix.F_DIn2))
        End Get
        Set(value As Boolean)
            Data(eAdrFix.F_DIn2) = CByte(IIf(value, 1, 0))
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 346 through 349, after the two digital bytes.
    ''' </summary>
    <ComponentModel.Category("FixValue")>
    Public Property FixValueCalc As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrFix.F_Calc)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrFix.F_Calc, 4)
        End Set
    End Property
    ''' <summary>
    ''' First byte of output block 1, at offset 384. Each of the four output blocks is eight bytes
    ''' long. A field's address is the block base plus an eAdrOut2 offset: the selector at +0, the
    ''' range at +2, the low scale at +4 and the high scale at +6.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out1Select As eDataSelect
        Get
            Return CType(Data(eAdrOut.O_DAC1), eDataSelect)
        End Get
        Set(value As eDataSelect)
            Data(eAdrOut.O_DAC1) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 386, the block base 384 plus O_Range 2.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out1Range As eEndstufe
        Get
            Return CType(Data(eAdrOut.O_DAC1 + eAdrOut2.O_Range), eEndstufe)
        End Get
        Set(value As eEndstufe)
            Data(eAdrOut.O_DAC1 + eAdrOut2.O_Range) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 388 and 389, the block base plus O_ScaleLo 4.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out1Low As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleLo)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 390 and 391, the last two bytes of block 1.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out1Hi As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleHi)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 416 and 417. The four load-resistor fields sit together
    ''' after all four blocks instead of inside them.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out1LoadResistor As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC1_LoadRes)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC1_LoadRes, 2)
        End Set
    End Property
    ''' <summary>
    ''' Selector byte of block 2, at offset 392.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out2Select As eDataSelect
        Get
            Return CType(Data(eAdrOut.O_DAC2), eDataSelect)
        End Get
        Set(value As eDataSelect)
            Data(eAdrOut.O_DAC2) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 394, which is 392 plus 2.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out2Range As eEndstufe
        Get
            Return CType(Data(eAdrOut.O_DAC2 + eAdrOut2.O_Range), eEndstufe)
        End Get
        Set(value As eEndstufe)
            Data(eAdrOut.O_DAC2 + eAdrOut2.O_Range) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 396 and 397.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out2Low As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleLo)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 398 and 399.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out2Hi As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleHi)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 418 and 419.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out2LoadResistor As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC2_LoadRes)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC2_LoadRes, 2)
        End Set
    End Property
    ''' <summary>
    ''' Selector byte of block 3, at offset 400.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out3Select As eDataSelect
        Get
            Return CType(Data(eAdrOut.O_DAC3), eDataSelect)
        End Get
        Set(value As eDataSelect)
            Data(eAdrOut.O_DAC3) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 402.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out3Range As eEndstufe
        Get
            Return CType(Data(eAdrOut.O_DAC3 + eAdrOut2.O_Range), eEndstufe)
        End Get
        Set(value As eEndstufe)
            Data(eAdrOut.O_DAC3 + eAdrOut2.O_Range) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 404 and 405.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out3Low As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleLo)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 406 and 407, which is 400 plus O_ScaleHi 6.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out3Hi As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleHi)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 420 and 421.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out3LoadResistor As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC3_LoadRes)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC3_LoadRes, 2)
        End Set
    End Property
    ''' <summary>
    ''' Selector byte of block 4, at offset 408.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out4Select As eDataSelect
        Get
            Return CType(Data(eAdrOut.O_DAC4), eDataSelect)
        End Get
        Set(value As eDataSelect)
            Data(eAdrOut.O_DAC4) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 410.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out4Range As eEndstufe
        Get
            Return CType(Data(eAdrOut.O_DAC4 + eAdrOut2.O_Range), eEndstufe)
        End Get
        Set(value As eEndstufe)
            Data(eAdrOut.O_DAC4 + eAdrOut2.O_Range) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 412 and 413.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out4Low As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC4 + eAdrOut2.O_ScaleLo)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC4 + eAdrOut2.O_ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 414 and 415, the last bytes before the load-resistor fields.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out4Hi As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrOut.O_DAC4 + eAdrOut2.O_ScaleHi)
        End Get
        Set(value As Short)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC4 + eAdrOut2.O_ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 422 and 423, the last of the four load-resistor fields.
    ''' </summary>
    <ComponentModel.Category("Output")>
    Public Property Out4LoadResistor As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC4_LoadRes)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrOut.O_DAC4_LoadRes, 2)
        End Set
    End Property
    ''' <summary>
    ''' Bit 0 of byte 448. No other property here changes that byte, and the setter keeps its
    ''' remaining bits as they are.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayAlarmBlink As Boolean
        Get
            Return CBool(Data(eAdrDisp.D_Bits1) And Disp1Bits.Blink)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrDisp.D_Bits1) = Data(eAdrDisp.D_Bits1) Or Disp1Bits.Blink
            Else
                Data(eAdrDisp.D_Bits1) = Data(eAdrDisp.D_Bits1) And Not Disp1Bits.Blink
            End If
        End Set
    End Property
    ''' <summary>
    ''' Byte 450. The six row selectors use every second byte from 450 to 460.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow1 As eDisplaySel123
        Get
            Return CType(Data(eAdrDisp.D_Row1), eDisplaySel123)
        End Get
        Set(value As eDisplaySel123)
            Data(eAdrDisp.D_Row1) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 452, using the same eDisplaySel123 choices as row 1.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow2 As eDisplaySel123
        Get
            Return CType(Data(eAdrDisp.D_Row2), eDisplaySel123)
        End Get
        Set(value As eDisplaySel123)
            Data(eAdrDisp.D_Row2) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 454, using the same eDisplaySel123 choices as row 1.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow3 As eDisplaySel123
        Get
            Return CType(Data(eAdrDisp.D_Row3), eDisplaySel123)
        End Get
        Set(value As eDisplaySel123)
            Data(eAdrDisp.D_Row3) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 456, which takes its values from eDisplaySel4 instead.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow4 As eDisplaySel4
        Get
            Return CType(Data(eAdrDisp.D_Row4), eDisplaySel4)
        End Get
        Set(value As eDisplaySel4)
            Data(eAdrDisp.D_Row4) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 458, holding an eDisplaySel5 value.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow51 As eDisplaySel5
        Get
            Return CType(Data(eAdrDisp.D_Row51), eDisplaySel5)
        End Get
        Set(value As eDisplaySel5)
            Data(eAdrDisp.D_Row51) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 460, holding an eDisplaySel5 value.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property DisplayRow52 As eDisplaySel5
        Get
            Return CType(Data(eAdrDisp.D_Row52), eDisplaySel5)
        End Get
        Set(value As eDisplaySel5)
            Data(eAdrDisp.D_Row52) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Bytes 466 and 467 hold a 16-bit colour with 5 red, 6 green and 5 blue bits. The getter
    ''' expands it to 8 bits per channel without filling the low bits, so the White written by the
    ''' constructor reads back as 248, 252, 248. XML serialization uses PixelColorStr instead.
    ''' </summary>
    <ComponentModel.Category("Display"),
        Xml.Serialization.XmlIgnore>
    Public Property PixelColor As Color
        Get
            Dim Col As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_PixCol)
            Return UShortToColor(Col)
        End Get
        Set(value As Color)
            ' ColorToBytes drops the alpha channel and the low 3, 2 and 3 bits of red, green and
            ' blue before packing, so only 65536 distinct colours can be stored.
            Dim Val() As Byte = ColorToBytes(value)
            Array.Copy(Val, 0, Data, eAdrDisp.D_PixCol, 2)
        End Set
    End Property
    ''' <summary>
    ''' Hidden string form of PixelColor, which carries the value through XML serialization because
    ''' PixelColor itself is XmlIgnore. The getter goes through the 16-bit form, so a stored white
    ''' gives the hex text #F8FCF8 rather than a colour name.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property PixelColorStr As String
        Get
            Return System.Drawing.ColorTranslator.ToHtml(PixelColor)
        End Get
        Set(value As String)
            ' FromHtml accepts hex text and colour names and throws on text it cannot parse. The
            ' PixelColor setter then reduces the result to 16 bits.
            PixelColor = System.Drawing.ColorTranslator.FromHtml(value)
        End Set
    End Property
    ''' <summary>
    ''' Same 16-bit colour encoding at offsets 468 and 469. The constructor's Red stores 0xF800 and
    ''' reads back as 248, 0, 0.
    ''' </summary>
    <ComponentModel.Category("Display"),
        Xml.Serialization.XmlIgnore>
    Public Property PixelColorAlarm As Color
        Get
            Dim Col As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_PixColAlarm)
            Return UShortToColor(Col)
        End Get
        Set(value As Color)
            Dim Val() As Byte = ColorToBytes(value)
            Array.Copy(Val, 0, Data, eAdrDisp.D_PixColAlarm, 2)
        End Set
    End Property
    ''' <summary>
    ''' XML form of PixelColorAlarm, passing through the same 16-bit reduction on the way out.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property PixelColorAlarmStr As String
        Get
            Return System.Drawing.ColorTranslator.ToHtml(PixelColorAlarm)
        End Get
        Set(value As String)
            PixelColorAlarm = System.Drawing.ColorTranslator.FromHtml(value)
        End Set
    End Property
    ''' <summary>
    ''' Colour at offsets 474 and 475. No property here uses bytes 470 through 473. The
    ''' constructor's Black stores 0 and reads back exactly.
    ''' </summary>
    <ComponentModel.Category("Display"),
        Xml.Serialization.XmlIgnore>
    Public Property BackgroundColor As Color
        Get
            Dim Col As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_BackColor)
            Return UShortToColor(Col)
        End Get
        Set(value As Color)
            Dim Val() As Byte = ColorToBytes(value)
            Array.Copy(Val, 0, Data, eAdrDisp.D_BackColor, 2)
        End Set
    End Property
    ''' <summary>
    ''' XML form of BackgroundColor. Black reads back as #000000.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public Property BackgroundColorStr As String
        Get
            Return System.Drawing.ColorTranslator.ToHtml(BackgroundColor)
        End Get
        Set(value As String)
            BackgroundColor = System.Drawing.ColorTranslator.FromHtml(value)
        End Set
    End Property
    ''' <summary>
    ''' Byte 476. eDisplayDim numbers its members from 0, so BL100 is stored as 0 and each following
    ''' step adds one, up to BL20 as 8.
    ''' </summary>
    <ComponentModel.Category("Display")>
    Public Property BacklightBrightness As eDisplayDim
        Get
            Return CType(Data(eAdrDisp.D_Dimm), eDisplayDim)
        End Get
        Set(value As eDisplayDim)
            Data(eAdrDisp.D_Dimm) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 512, holding an eCalculation member. The enum has no explicit values, so its ten
    ''' members are stored as 0 through 9 in declaration order, and reordering them would change the
    ''' meaning of existing images.
    ''' </summary>
    <ComponentModel.Category("Calculation")>
    Public Property Calculation As eCalculation
        Get
            Return CType(Data(eAdrCalculation.C_CalcType), eCalculation)
        End Get
        Set(value As eCalculation)
            Data(eAdrCalculation.C_CalcType) = CType(value, Byte)
        End Set
    End Property

    ''' <summary>
    ''' Bit 0 (mask 1) of byte 544. The eight alarm enable flags fill this byte, from
    ''' DiffPressureEnable at mask 1 to DigitalIn2Enable at mask 128.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDPEnable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.DiffPressureEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.DiffPressureEnable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.DiffPressureEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmHumiEnable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.HumiEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.HumiEnable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.HumiEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 4 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmTempEnable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.TempEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.TempEnable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.TempEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 8 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmCalcEnable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.CalcEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.CalcEnable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.CalcEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 16 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn1Enable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.AnalogIn1Enable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.AnalogIn1Enable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.AnalogIn1Enable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 32 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn2Enable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.AnalogIn2Enable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.AnalogIn2Enable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.AnalogIn2Enable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 64 of byte 544.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDigitalIn1Enable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.DigitalIn1Enable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.DigitalIn1Enable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.DigitalIn1Enable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 128 of byte 544, the top bit of the alarm enable byte.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDigitalIn2Enable As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_Bits1) And Alarm1Bits.DigitalIn2Enable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.DigitalIn2Enable
            Else
                Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And Not Alarm1Bits.DigitalIn2Enable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 546 through 549. The alarm thresholds come in Low, Hi and Hy groups of
    ''' four-byte floats, six groups from 546 up to 617, and each property reads only its own four
    ''' bytes. Nothing here checks that Low stays below Hi.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDPLow As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressLow)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_DiffPressLow, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 550 through 553.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDPHi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressHi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_DiffPressHi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 554 through 557, the end of the first group.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDPHy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressHy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_DiffPressHy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 558 through 561.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmHumiLow As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiLow)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_HumiLow, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 562 through 565.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmHumiHi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiHi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_HumiHi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 566 through 569.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmHumiHy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiHy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_HumiHy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 570 through 573.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmTempLow As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempLow)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_TempLow, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 574 through 577.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmTempHi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempHi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_TempHi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 578 through 581.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmTempHy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempHy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_TempHy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 582 through 585.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmCalcLow As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcLow)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_CalcLow, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 586 through 589.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmCalcHi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcHi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_CalcHi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 590 through 593.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmCalcHy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcHy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_CalcHy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 594 through 597.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn1Low As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn1Low)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn1Low, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 598 through 601.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn1Hi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn1Hi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn1Hi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 602 through 605.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn1Hy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn1Hy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn1Hy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 606 through 609.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn2Low As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn2Low)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn2Low, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 610 through 613.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn2Hi As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn2Hi)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn2Hi, 4)
        End Set
    End Property
    ''' <summary>
    ''' Single at offsets 614 through 617, the last float in the alarm block.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmAnalogIn2Hy As Single
        Get
            Return BitConverter.ToSingle(Data, eAdrAlarm.A_AIn2Hy)
        End Get
        Set(value As Single)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrAlarm.A_AIn2Hy, 4)
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 618 as a whole. Any nonzero byte reads as True, and the setter writes 1 or 0.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDigitalIn1 As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_DIn1))
        End Get
        Set(value As Boolean)
            Data(eAdrAlarm.A_DIn1) = CByte(IIf(value, 1, 0))
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 620 as a whole, with the same 1 or 0 encoding.
    ''' </summary>
    <ComponentModel.Category("Alarm")>
    Public Property AlarmDigitalIn2 As Boolean
        Get
            Return CBool(Data(eAdrAlarm.A_DIn2))
        End Get
        Set(value As Boolean)
            Data(eAdrAlarm.A_DIn2) = CByte(IIf(value, 1, 0))
        End Set
    End Property

    ''' <summary>
    ''' First byte of relay block 1, at offset 640. Each relay has an eight-byte block starting at
    ''' 640 plus 8 for each relay before it. Inside a block, eAdrRelais2 places the source at +0,
    ''' the off flags at +2, the on-delay at +4 and the timeout at +6.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais1AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais1), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais1) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 642, the off-flags byte of block 1. Setting or clearing it leaves the
    ''' AfterMaxTime bit at mask 2 unchanged.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais1OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 642, shared with Relais1OffEndOfAlarm.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais1OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais1 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 644 and 645.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais1AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais1 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais1 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 646 and 647, the last two bytes of block 1.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais1AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais1 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais1 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property
    ''' <summary>
    ''' Source byte of block 2, at offset 648.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais2AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais2), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais2) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 650.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais2OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 650.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais2OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais2 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 652 and 653.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais2AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais2 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais2 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 654 and 655.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais2AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais2 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais2 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property
    ''' <summary>
    ''' Source byte of block 3, at offset 656.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais3AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais3), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais3) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 658.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais3OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 658.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais3OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais3 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 660 and 661.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais3AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais3 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais3 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 662 and 663.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais3AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais3 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais3 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property
    ''' <summary>
    ''' Source byte of block 4, at offset 664.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais4AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais4), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais4) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 666.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais4OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 666.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais4OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais4 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 668 and 669.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais4AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais4 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais4 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 670 and 671, which is 664 plus 6.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais4AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais4 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais4 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property
    ''' <summary>
    ''' Source byte of block 5, at offset 672.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais5AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais5), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais5) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 674.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais5OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 674.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais5OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais5 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 676 and 677.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais5AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais5 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais5 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 678 and 679.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais5AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais5 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais5 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property
    ''' <summary>
    ''' Source byte of block 6, at offset 680.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais6AlarmSource As eRelaisSource
        Get
            Return CType(Data(eAdrRelais.R_Relais6), eRelaisSource)
        End Get
        Set(value As eRelaisSource)
            Data(eAdrRelais.R_Relais6) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 in byte 682.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais6OffEndOfAlarm As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) And RelaisBits.EndOfAlarm)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) Or RelaisBits.EndOfAlarm
            Else
                Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.EndOfAlarm
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 in byte 682.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais6OffAfterMaxTime As Boolean
        Get
            Return CBool(Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) And RelaisBits.AfterMaxTime)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) Or RelaisBits.AfterMaxTime
            Else
                Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) = Data(eAdrRelais.R_Relais6 + eAdrRelais2.R2_OffFlags) And Not RelaisBits.AfterMaxTime
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 684 and 685.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais6AlarmOnDelay As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais6 + eAdrRelais2.R2_OnDelay)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais6 + eAdrRelais2.R2_OnDelay, 2)
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 16-bit value at offsets 686 and 687, the last bytes of the relay blocks.
    ''' </summary>
    <ComponentModel.Category("Relais")>
    Public Property Relais6AlarmTimeout As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRelais.R_Relais6 + eAdrRelais2.R2_AlarmTimeout)
        End Get
        Set(value As UShort)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrRelais.R_Relais6 + eAdrRelais2.R2_AlarmTimeout, 2)
        End Set
    End Property

    ''' <summary>
    ''' Mask 1 of byte 704. AnalogIn2AutoUnit uses mask 2 of the same byte, and each setter keeps
    ''' the other flag intact.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1AutoUnit As Boolean
        Get
            Return CBool(Data(eAdrAnalogIn.A_Bits1) And Analog1Bits.Input1AutoUnit)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) Or Analog1Bits.Input1AutoUnit
            Else
                Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) And Not Analog1Bits.Input1AutoUnit
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 of byte 704.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2AutoUnit As Boolean
        Get
            Return CBool(Data(eAdrAnalogIn.A_Bits1) And Analog1Bits.Input2AutoUnit)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) Or Analog1Bits.Input2AutoUnit
            Else
                Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) And Not Analog1Bits.Input2AutoUnit
            End If
        End Set
    End Property
    ''' <summary>
    ''' Byte 706, holding an eAnalogIn member, 0 for Voltage or 1 for Current.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1Type As eAnalogIn
        Get
            Return CType(Data(eAdrAnalogIn.A_AIn1Select), eAnalogIn)
        End Get
        Set(value As eAnalogIn)
            Data(eAdrAnalogIn.A_AIn1Select) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Byte 708, two bytes after the first input's selector.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2Type As eAnalogIn
        Get
            Return CType(Data(eAdrAnalogIn.A_AIn2Select), eAnalogIn)
        End Get
        Set(value As eAnalogIn)
            Data(eAdrAnalogIn.A_AIn2Select) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 710 and 711. The eight range and scale values for both inputs
    ''' follow each other in two-byte steps up to 725, and nothing here checks their order.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1RangeLow As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn1RangeLo)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn1RangeLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 712 and 713.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1RangeHigh As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn1RangeHigh)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn1RangeHigh, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 714 and 715.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1ScaleLow As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn1ScaleLo)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn1ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 716 and 717.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn1ScaleHigh As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn1ScaleHi)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn1ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 718 and 719.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2RangeLow As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn2RangeLo)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn2RangeLo, 2)
        End Set

    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 720 and 721.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2RangeHigh As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn2RangeHigh)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn2RangeHigh, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 722 and 723.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2ScaleLow As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn2ScaleLo)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn2ScaleLo, 2)
        End Set
    End Property
    ''' <summary>
    ''' Signed 16-bit value at offsets 724 and 725.
    ''' </summary>
    <ComponentModel.Category("AnalogIn")>
    Public Property AnalogIn2ScaleHigh As Short
        Get
            Return BitConverter.ToInt16(Data, eAdrAnalogIn.A_AIn2ScaleHi)
        End Get
        Set(value As Short)
            Dim val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(val, 0, Data, eAdrAnalogIn.A_AIn2ScaleHi, 2)
        End Set
    End Property
    ''' <summary>
    ''' Twenty bytes at offsets 738 through 757. The four digital-input texts use 20-byte slots from
    ''' 738 to 817. The setter pads to 20 characters first, so a Nothing value throws there.
    ''' </summary>
    <ComponentModel.Category("DigtalIn")>
    Public Property DescriptionDigitalIn1Low As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDigitalIn.D_DIn1DescriptLo, 20).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(20)
            WriteFixedText(value, Data, eAdrDigitalIn.D_DIn1DescriptLo, 20)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 758 through 777.
    ''' </summary>
    <ComponentModel.Category("DigtalIn")>
    Public Property DescriptionDigitalIn1High As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDigitalIn.D_DIn1DescriptHi, 20).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(20)
            WriteFixedText(value, Data, eAdrDigitalIn.D_DIn1DescriptHi, 20)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 778 through 797.
    ''' </summary>
    <ComponentModel.Category("DigtalIn")>
    Public Property DescriptionDigitalIn2Low As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDigitalIn.D_DIn2DescriptLo, 20).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(20)
            WriteFixedText(value, Data, eAdrDigitalIn.D_DIn2DescriptLo, 20)
        End Set
    End Property
    ''' <summary>
    ''' Slot at offsets 798 through 817.
    ''' </summary>
    <ComponentModel.Category("DigtalIn")>
    Public Property DescriptionDigitalIn2High As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrDigitalIn.D_DIn2DescriptHi, 20).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(20)
            WriteFixedText(value, Data, eAdrDigitalIn.D_DIn2DescriptHi, 20)
        End Set
    End Property

    ''' <summary>
    ''' Mask 1 of byte 832, the only flag of the Ethernet block that any property here uses.
    ''' </summary>
    <ComponentModel.Category("Ethernet")>
    Public Property DHCP As Boolean
        Get
            Return CBool(Data(eAdrEthernet.D_Bits1) And Ethernet1Bits.DHCPEnable)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrEthernet.D_Bits1) = Data(eAdrEthernet.D_Bits1) Or Ethernet1Bits.DHCPEnable
            Else
                Data(eAdrEthernet.D_Bits1) = Data(eAdrEthernet.D_Bits1) And Not Ethernet1Bits.DHCPEnable
            End If
        End Set
    End Property
    ''' <summary>
    ''' Seventeen ASCII bytes at offsets 834 through 850. With no setter, the value changes only
    ''' when SetData loads an image. String.Trim removes whitespace only, so NUL bytes in this
    ''' field, unlike in the UTF-8 text fields, stay in the returned text.
    ''' </summary>
    <ComponentModel.Category("Ethernet")>
    Public ReadOnly Property MAC As String
        Get
            Return System.Text.Encoding.ASCII.GetString(Data, eAdrEthernet.D_MAC, 17).Trim
        End Get
    End Property
    ''' <summary>
    ''' Sixteen ASCII bytes at offsets 852 through 867, holding the address as text padded with
    ''' spaces. The getter trims the padding.
    ''' </summary>
    <ComponentModel.Category("Ethernet")>
    Public Property IP As String
        Get
            Return System.Text.Encoding.ASCII.GetString(Data, eAdrEthernet.D_IP, 16).Trim
        End Get
        Set(value As String)
            ' TryParse replaces the placeholder instance. Input it rejects raises FormatException
            ' before any byte changes, so a failed assignment leaves the previous address stored.
            Dim IPAdr As Net.IPAddress = New Net.IPAddress(0)
            If Not Net.IPAddress.TryParse(value, IPAdr) Then
                Throw New FormatException("Invalid IP")
            End If
            ' The address is stored in the text form IPAddress produces, not as typed. The longest
            ' dotted IPv4 text is 15 characters, so padding brings it to exactly 16 bytes. A
            ' longer text, such as some IPv6 forms, keeps only its first 16 bytes because the copy
            ' length is fixed.
            value = IPAdr.ToString.PadRight(16)
            Array.Copy(System.Text.Encoding.ASCII.GetBytes(value), 0, Data, eAdrEthernet.D_IP, 16)
        End Set
    End Property
    ''' <summary>
    ''' Same text encoding and validation as IP, stored in bytes 868 through 883.
    ''' </summary>
    <ComponentModel.Category("Ethernet")>
    Public Property Subnet As String
        Get
            Return System.Text.Encoding.ASCII.GetString(Data, eAdrEthernet.D_SUB, 16).Trim
        End Get
        Set(value As String)
            Dim IP As Net.IPAddress = New Net.IPAddress(0)
            If Not Net.IPAddress.TryParse(value, IP) Then
                Throw New FormatException("Invalid IP")
            End If
            value = IP.ToString.PadRight(16)
            Array.Copy(System.Text.Encoding.ASCII.GetBytes(value), 0, Data, eAdrEthernet.D_SUB, 16)
        End Set
    End Property
    ''' <summary>
    ''' Same text encoding and validation as IP, stored in bytes 884 through 899.
    ''' </summary>
    <ComponentModel.Category("Ethernet")>
    Public Property Gateway As String
        Get
            Return System.Text.Encoding.ASCII.GetString(Data, eAdrEthernet.D_GATE, 16).Trim
        End Get
        Set(value As String)
            Dim IP As Net.IPAddress = New Net.IPAddress(0)
            If Not Net.IPAddress.TryParse(value, IP) Then
                Throw New FormatException("Invalid IP")
            End If
            value = IP.ToString.PadRight(16)
            Array.Copy(System.Text.Encoding.ASCII.GetBytes(value), 0, Data, eAdrEthernet.D_GATE, 16)
        End Set
    End Property

    ''' <summary>
    ''' Unsigned 16-bit value at offsets 928 and 929.
    ''' </summary>
    <ComponentModel.Category("RS485")>
    Public Property RS485Address As UShort
        Get
            Return BitConverter.ToUInt16(Data, eAdrRS485.R_Addr)
        End Get
        Set(value As UShort)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrRS485.R_Addr, 2)
        End Set
    End Property
    ''' <summary>
    ''' Byte 930. eModbusMode has no explicit values, so WordSwap is stored as 0 and NoChange as 3.
    ''' </summary>
    <ComponentModel.Category("RS485")>
    Public Property ModbusMode As eModbusMode
        Get
            Return CType(Data(eAdrRS485.R_ModBusMode), eModbusMode)
        End Get
        Set(value As eModbusMode)
            Data(eAdrRS485.R_ModBusMode) = CType(value, Byte)
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 of byte 944. This property and the other switch properties have no Category
    ''' attribute, so a property grid lists them under its default group.
    ''' </summary>
    Public Property EnableSwitchCleaning As Boolean
        Get
            Return CBool(Data(eAdrSwitches.S_Bits1) And Switchtes1Bits.EnableCleaning)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrSwitches.S_Bits1) = Data(eAdrSwitches.S_Bits1) Or Switchtes1Bits.EnableCleaning
            Else
                Data(eAdrSwitches.S_Bits1) = Data(eAdrSwitches.S_Bits1) And Not Switchtes1Bits.EnableCleaning
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 2 of byte 944, shared with EnableSwitchCleaning.
    ''' </summary>
    Public Property EnableSwitchDelay As Boolean
        Get
            Return CBool(Data(eAdrSwitches.S_Bits1) And Switchtes1Bits.EnableDelay)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrSwitches.S_Bits1) = Data(eAdrSwitches.S_Bits1) Or Switchtes1Bits.EnableDelay
            Else
                Data(eAdrSwitches.S_Bits1) = Data(eAdrSwitches.S_Bits1) And Not Switchtes1Bits.EnableDelay
            End If
        End Set
    End Property
    ''' <summary>
    ''' Uses byte 950 as a whole. A nonzero byte reads as True, and the setter writes 1 or 0.
    ''' </summary>
    Public Property SwitchLockState As Boolean
        Get
            Return CBool(Data(eAdrSwitches.S_Lock))
        End Get
        Set(value As Boolean)
            Data(eAdrSwitches.S_Lock) = CByte(IIf(value, 1, 0))
        End Set
    End Property
    ''' <summary>
    ''' Eight bytes at offsets 952 through 959, encoded like Password: UTF-8, space padded, with
    ''' NULs and whitespace trimmed on read. A Nothing value throws at PadRight.
    ''' </summary>
    Public Property SwitchLockPassword As String
        Get
            Return System.Text.Encoding.UTF8.GetString(Data, eAdrSwitches.S_LockPw, 8).Trim(Chr(0)).Trim
        End Get
        Set(value As String)
            value = value.PadRight(8)
            WriteFixedText(value, Data, eAdrSwitches.S_LockPw, 8)
        End Set
    End Property

    ''' <summary>
    ''' Mask 2 of byte 992. ValvesEnableZeroAdjust uses mask 1 of the same byte.
    ''' </summary>
    <ComponentModel.Category("Valves")>
    Public Property ValvesEnableCalibration As Boolean
        Get
            Return CBool(Data(eAdrValves.V_Bits1) And Valves1Bits.EnableCalibration)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrValves.V_Bits1) = Data(eAdrValves.V_Bits1) Or Valves1Bits.EnableCalibration
            Else
                Data(eAdrValves.V_Bits1) = Data(eAdrValves.V_Bits1) And Not Valves1Bits.EnableCalibration
            End If
        End Set
    End Property
    ''' <summary>
    ''' Mask 1 of byte 992.
    ''' </summary>
    <ComponentModel.Category("Valves")>
    Public Property ValvesEnableZeroAdjust As Boolean
        Get
            Return CBool(Data(eAdrValves.V_Bits1) And Valves1Bits.EnableZeroAdjust)
        End Get
        Set(value As Boolean)
            If value Then
                Data(eAdrValves.V_Bits1) = Data(eAdrValves.V_Bits1) Or Valves1Bits.EnableZeroAdjust
            Else
                Data(eAdrValves.V_Bits1) = Data(eAdrValves.V_Bits1) And Not Valves1Bits.EnableZeroAdjust
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned 32-bit value at offsets 994 through 997, the highest bytes any property here uses.
    ''' </summary>
    <ComponentModel.Category("Valves")>
    Public Property ValvesZeroAdjustRepeatTime As UInt32
        Get
            Return BitConverter.ToUInt32(Data, eAdrValves.V_ZAdjRep)
        End Get
        Set(value As UInt32)
            Dim Val() As Byte = BitConverter.GetBytes(value)
            Array.Copy(Val, 0, Data, eAdrValves.V_ZAdjRep, 4)
        End Set
    End Property

    ''' <summary>
    ''' Requests the whole image from the start address. With Address 1024 and a 1024-byte array,
    ''' the text is ERD 0;01024;1024;. The {1:000} format only sets a minimum of three digits, so
    ''' the four-digit length is not cut.
    ''' </summary>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return String.Format("ERD 0;{0:00000};{1:000};", Address, Data.Length)
        End Get
    End Property
    ''' <summary>
    ''' Expects one decimal byte value for each array element, each followed by a semicolon, and
    ''' copies them into Data starting at index 0. The ByRef argument is read but never reassigned.
    ''' </summary>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim Val() As String = DataString.Split(";")
            ' The loop stops one short of the last piece because the trailing semicolon leaves an
            ' empty string. For example, 12;34; splits into 12, 34 and an empty piece, and only
            ' the first two are parsed. A shorter reply leaves the rest of Data unchanged.
            For I As Integer = 0 To Val.Length - 2
                ' Byte.Parse throws on text outside 0 to 255 or that is not a number, and more
                ' pieces than Data can hold throw IndexOutOfRangeException. Either way the Catch
                ' ends the loop, leaving earlier bytes already replaced and later ones as they
                ' were.
                Data(I) = Byte.Parse(Val(I))
            Next
        Catch ex As Exception
            ' The error goes to Communication.ExceptionHandling with its message and stack trace
            ' instead of propagating, so the caller gets no exception when the load stops partway.
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns one command name per entry of GetData, in the same order, and hides itself from the
    ''' property grid.
    ''' </summary>
    <ComponentModel.Browsable(False)>
    Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            ' Math.Ceiling of a Double division rounds a partial chunk up. 1024 / 32 is exactly
            ' 32, while a 1000-byte array would give 32 chunks with 8 bytes in the last. GetData
            ' uses the same formula, and the two must change together so the name and payload
            ' arrays keep the same length.
            Dim I As Integer = CInt(Math.Ceiling(Data.Length / 32))
            ' Dim Val(I) gives I + 1 slots, one for each chunk plus the final entry.
            Dim Val(I) As String
            For n As Integer = 0 To I - 1
                Val(n) = "EWR"
            Next
            ' The final slot is TST, matched with the 1;0;0; payload at the same index in GetData.
            Val(I) = "TST"
            Return Val
        End Get
    End Property
    ''' <summary>
    ''' Splits Data into 32-byte chunks. Each chunk starts with 0; and the chunk's device address as
    ''' five digits, followed by each byte as three decimal digits and a semicolon.
    ''' </summary>
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim I As Integer = CInt(Math.Ceiling(Data.Length / 32))
        Dim Val(I) As String
        Dim Counter As Integer
        For n As Integer = 0 To I - 1
            ' Chunk n starts at device address Address + 32 * n. The second chunk begins with
            ' 0;01056; and carries bytes 32 through 63.
            Val(n) = String.Format("0;{0:00000};", Address + (n * 32))
            For i1 As Integer = 0 To 31
                Counter = n * 32 + i1
                ' Matters only when the array length is not a multiple of 32, in which case the
                ' last chunk stops at the final byte. With 1024 bytes, every chunk carries exactly
                ' 32 values.
                If Counter >= Data.Length Then Exit For
                ' Three-digit formatting pads small bytes, so 7 becomes 007, and each chunk
                ' carries 128 characters of byte text after its header.
                Val(n) = String.Format("{0}{1:000};", Val(n), Data(n * 32 + i1))
            Next
        Next
        ' Fixed trailing entry that WriteCommand pairs with TST at the same index.
        Val(I) = "1;0;0;"
        Return Val
    End Function

    ''' <summary>
    ''' Sets only the network, colour and backlight fields. Every other byte, including flags,
    ''' thresholds and texts, stays zero until SetData loads an image or a property is assigned.
    ''' </summary>
    Public Sub New()
        ' Goes through the validating setters, so the defaults are stored in the same padded ASCII
        ' form as user input.
        IP = "192.168.1.1"
        Subnet = "255.255.255.0"
        Gateway = "192.168.1.0"
        ' The colour setters pack these into 16-bit values: White as 0xFFFF, Red as 0xF800 and
        ' Black as 0.
        PixelColor = Color.White
        PixelColorAlarm = Color.Red
        BackgroundColor = Color.Black
        ' BL100 is member 0, so this writes 0 into byte 476, the value the new array already held
        ' there.
        BacklightBrightness = eDisplayDim.BL100
    End Sub

#Region "Define Bits"
    ''' <summary>
    ''' Absolute byte offsets of the alarm block, from 544 up to the reserve entry at 622. Threshold
    ''' entries are four apart because each holds a Single, while the two digital entries are two
    ''' apart.
    ''' </summary>
    Private Enum eAdrAlarm
        A_Bits1 = 544
        A_Bits2 = 545
        A_DiffPressLow = 546
        A_DiffPressHi = 550
        A_DiffPressHy = 554
        A_HumiLow = 558
        A_HumiHi = 562
        A_HumiHy = 566
        A_TempLow = 570
        A_TempHi = 574
        A_TempHy = 578
        A_CalcLow = 582
        A_CalcHi = 586
        A_CalcHy = 590
        A_AIn1Low = 594
        A_AIn1Hi = 598
        A_AIn1Hy = 602
        A_AIn2Low = 606
        A_AIn2Hi = 610
        A_AIn2Hy = 614
        A_DIn1 = 618
        A_DIn2 = 620
        A_Reserve1 = 622
    End Enum
    ''' <summary>
    ''' Single-bit masks for byte A_Bits1. Each value is a distinct power of two, so OR and AND NOT
    ''' change one flag only.
    ''' </summary>
    Private Enum Alarm1Bits
        DiffPressureEnable = 1
        HumiEnable = 2
        TempEnable = 4
        CalcEnable = 8
        AnalogIn1Enable = 16
        AnalogIn2Enable = 32
        DigitalIn1Enable = 64
        DigitalIn2Enable = 128
    End Enum
    ''' <summary>
    ''' Offsets of the analogue input block, starting at 704. The selectors are two bytes apart even
    ''' though each is read as one byte, and the eight range and scale values are 16-bit.
    ''' </summary>
    Private Enum eAdrAnalogIn
        A_Bits1 = 704
        A_Bits2 = 705
        A_AIn1Select = 706
        A_AIn2Select = 708
        A_AIn1RangeLo = 710
        A_AIn1RangeHigh = 712
        A_AIn1ScaleLo = 714
        A_AIn1ScaleHi = 716
        A_AIn2RangeLo = 718
        A_AIn2RangeHigh = 720
        A_AIn2ScaleLo = 722
        A_AIn2ScaleHi = 724
        A_Reserver1 = 726
    End Enum
    ''' <summary>
    ''' Masks in byte 704 for the two automatic-unit flags.
    ''' </summary>
    Private Enum Analog1Bits
        Input1AutoUnit = 1
        Input2AutoUnit = 2
    End Enum
    ''' <summary>
    ''' The calculation type occupies byte 512, and the next entry starts two bytes later.
    ''' </summary>
    Private Enum eAdrCalculation
        C_CalcType = 512
        C_Reserve1 = 514
    End Enum
    ''' <summary>
    ''' Start offsets of the 12-byte text slots, each 12 above the previous one. Changing the slot
    ''' length in a property without changing these offsets would let neighbouring texts overwrite
    ''' each other.
    ''' </summary>
    Private Enum eAdrDescriptions
        D_Device = 64
        D_DiffPress = 76
        D_Rel1 = 88
        D_Rel2 = 100
        D_Rel3 = 112
        D_Rel4 = 124
        D_Rel5 = 136
        D_Rel6 = 148
        D_Probe = 160
        D_AIn1 = 172
        D_AIn2 = 184
        D_DIn1 = 196
        D_DIn2 = 208
        D_AmbiPressure = 220
        D_Reserve1 = 232
    End Enum
    ''' <summary>
    ''' Offsets of the device block at the very start of the image, written in hex. The password
    ''' starts at 10 and spans eight bytes, the date starts at 18, and the ID starts at 22.
    ''' </summary>
    Private Enum eAdrDevice
        D_Bits1 = &H00
        D_Bits2 = &H01
        D_Interval = &H02
        D_LogInterval = &H04
        D_DiffPrFilter = &H06
        D_LockState = &H08
        D_LockPw = &H0A
        D_FDADate = &H12
        D_FDA_ID = &H16
        D_Reserve1 = &H1E
    End Enum
    ''' <summary>
    ''' Masks in byte 0 for the two device flags.
    ''' </summary>
    Private Enum Device1Bits
        TrendEnable = 1
        LoggingEnable = 2
    End Enum
    ''' <summary>
    ''' Offsets of the 20-byte text slots from 738. Consecutive entries differ by exactly 20, the
    ''' length the properties read and write.
    ''' </summary>
    Private Enum eAdrDigitalIn
        D_Bits1 = 736
        D_Bits2 = 737
        D_DIn1DescriptLo = 738
        D_DIn1DescriptHi = 758
        D_DIn2DescriptLo = 778
        D_DIn2DescriptHi = 798
        D_Reserve1 = 818
    End Enum
    ''' <summary>
    ''' Display block from 448. Row selectors are two bytes apart, and the colours are 16-bit, with
    ''' four bytes between the alarm pixel colour and the background colour.
    ''' </summary>
    Private Enum eAdrDisp
        D_Bits1 = 448
        D_Bits2 = 449
        D_Row1 = 450
        D_Row2 = 452
        D_Row3 = 454
        D_Row4 = 456
        D_Row51 = 458
        D_Row52 = 460
        D_PixCol = 466
        D_PixColAlarm = 468
        D_BackColor = 474
        D_Dimm = 476
        D_Reserve1 = 478
    End Enum
    ''' <summary>
    ''' Mask in byte 448 for the alarm blink flag.
    ''' </summary>
    Private Enum Disp1Bits
        Blink = 1
    End Enum
    ''' <summary>
    ''' The MAC slot runs from 834 to 851, although its property reads 17 bytes. The three address
    ''' slots are 16 bytes each.
    ''' </summary>
    Private Enum eAdrEthernet
        D_Bits1 = 832
        D_Bits2 = 833
        D_MAC = 834
        D_IP = 852
        D_SUB = 868
        D_GATE = 884
        D_Reserve1 = 900
    End Enum
    ''' <summary>
    ''' Mask in byte 832 for the DHCP flag.
    ''' </summary>
    Private Enum Ethernet1Bits
        DHCPEnable = 1
    End Enum
    ''' <summary>
    ''' FixValue offsets from 320. The floats are four apart and the two digital entries two apart.
    ''' </summary>
    Private Enum eAdrFix
        F_EnableBits1 = 320
        F_EnableBits2 = 321
        F_DiffPress = 322
        F_Humi = 326
        F_Temp = 330
        F_AIn1 = 334
        F_AIn2 = 338
        F_DIn1 = 342
        F_DIn2 = 344
        F_Calc = 346
        F_Reserve1 = 346
    End Enum
    ''' <summary>
    ''' One mask per FixValue, using all eight bits of byte 320.
    ''' </summary>
    Private Enum FixValue1Bits
        EnableDP = 1
        EnableHumi = 2
        EnableTemp = 4
        EnableAIn1 = 8
        EnableAIn2 = 16
        EnableDIn1 = 32
        EnableDIn2 = 64
        EnableCalc = 128
    End Enum
    ''' <summary>
    ''' Output block bases eight apart for the four outputs, followed by four consecutive 16-bit
    ''' load-resistor fields.
    ''' </summary>
    Private Enum eAdrOut
        O_DAC1 = 384
        O_DAC2 = 392
        O_DAC3 = 400
        O_DAC4 = 408
        O_DAC1_LoadRes = 416
        O_DAC2_LoadRes = 418
        O_DAC3_LoadRes = 420
        O_DAC4_LoadRes = 422
    End Enum
    ''' <summary>
    ''' Offsets inside an output block, added to an eAdrOut base. O_Select is 0, so the Select
    ''' properties use the base alone.
    ''' </summary>
    Private Enum eAdrOut2
        O_Select = 0
        O_Range = 2
        O_ScaleLo = 4
        O_ScaleHi = 6
    End Enum
    ''' <summary>
    ''' RS485 block from 928: the 16-bit address at 928 and the mode byte at 930.
    ''' </summary>
    Private Enum eAdrRS485
        R_Addr = 928
        R_ModBusMode = 930
        R_Reserve1 = 932
    End Enum
    Private Enum RS1Bits
        EnableRS485 = 1
    End Enum
    ''' <summary>
    ''' Relay block bases eight apart, one for each relay from 640 to 680.
    ''' </summary>
    Private Enum eAdrRelais
        R_Relais1 = 640
        R_Relais2 = 648
        R_Relais3 = 656
        R_Relais4 = 664
        R_Relais5 = 672
        R_Relais6 = 680
        R_Reserve1 = 682
    End Enum
    ''' <summary>
    ''' Offsets inside a relay block, added to an eAdrRelais base. R2_Cfg is 0, so the AlarmSource
    ''' properties use the base alone.
    ''' </summary>
    Private Enum eAdrRelais2
        R2_Cfg = 0
        R2_OffFlags = 2
        R2_OnDelay = 4
        R2_AlarmTimeout = 6
    End Enum
    ''' <summary>
    ''' Masks inside a relay's off-flags byte.
    ''' </summary>
    Private Enum RelaisBits
        EndOfAlarm = 1
        AfterMaxTime = 2
    End Enum
    ''' <summary>
    ''' Switch block from 944. The lock byte is at 950 and the eight-byte password at 952.
    ''' </summary>
    Private Enum eAdrSwitches
        S_Bits1 = 944
        S_Bits2 = 945
        S_Lock = 950
        S_LockPw = 952
        S_Reserve1 = 960
    End Enum
    ''' <summary>
    ''' Masks in byte 944 for the two switch flags.
    ''' </summary>
    Private Enum Switchtes1Bits
        EnableCleaning = 1
        EnableDelay = 2
    End Enum
    ''' <summary>
    ''' Unit block from 256. One-byte selectors sit on even offsets up to 268, followed by a
    ''' two-byte text and two four-byte texts ending at 279.
    ''' </summary>
    Private Enum eAdrUnit
        U_Humi = 256
        U_Temp = 258
        U_AmbiPress = 260
        U_Enthalpy = 262
        U_ConcVol = 264
        U_ConcWeight = 266
        U_DiffPress = 268
        U_HumiStr = 270
        U_AIn1 = 272
        U_AIn2 = 276
        U_Reserve1 = 280
    End Enum
    ''' <summary>
    ''' Valve block from 992. The 32-bit repeat time starts at 994.
    ''' </summary>
    Private Enum eAdrValves
        V_Bits1 = 992
        V_Bits2 = 993
        V_ZAdjRep = 994
        V_Reserve1 = 1000
    End Enum
    ''' <summary>
    ''' Masks in byte 992. Zero adjust is mask 1 and calibration is mask 2, the reverse of the order
    ''' in which the properties appear.
    ''' </summary>
    Private Enum Valves1Bits
        EnableZeroAdjust = 1
        EnableCalibration = 2
    End Enum
#End Region

#Region "Define Enumeration"
    ''' <summary>
    ''' These public enums are stored as single bytes by the unit, output, display, relay, analogue
    ''' input and Modbus properties. Their numeric values are what the image holds, so inserting or
    ''' renumbering members changes the meaning of stored bytes.
    ''' </summary>
    Public Enum eAmbiPressUnit
        Unit_HPA = 0
        Unit_InHG = 1
        Unit_PSI = 2
    End Enum
    Public Enum eAnalogIn
        Voltage = 0
        Current = 1
    End Enum
    ''' <summary>
    ''' Implicitly numbered 0 through 9 in declaration order.
    ''' </summary>
    Public Enum eCalculation
        CALC_DEWPOINT_DP
        CALC_FROSTPOINT_FP
        CALC_WETBULB_Tw
        CALC_ENTHALPY_H
        CALC_VAPOR_CONC_Dv
        CALC_SPEC_HUMI_Q
        CALC_MIXING_RATIO_R
        CALC_CONC_AT_SAT_Dvs
        CALC_PARTIAL_PR_E
        CALC_SATURATION_PR_Ew
    End Enum
    Public Enum eConcVolUnit
        Unit_G_M3 = 0
        Unit_GR_FT3 = 1
    End Enum
    Public Enum eConcWeightUnit
        Unit_G_KG = 0
        Unit_GR_LB = 1
    End Enum
    ''' <summary>
    ''' Output source selector, with Unused as 0 and DigitalInput2 as 8.
    ''' </summary>
    Public Enum eDataSelect
        Unused = 0
        DiffPressure = 1
        Humi = 2
        Temp = 3
        Calc = 4
        AnalogInput1 = 5
        AnalogInput2 = 6
        DigitalInput1 = 7
        DigitalInput2 = 8
    End Enum
    Public Enum eDiffPressUnit
        Unit_Pa = 0
        Unit_inH2O = 1
        Unit_PSI = 2
        Unit_mBar = 3
        Unit_mmHG = 4
        Unit_mmH2O = 5
        Unit_Torr = 6
        Unit_gcm2 = 7
    End Enum
    ''' <summary>
    ''' Brightness steps numbered from 0 for BL100 to 8 for BL20.
    ''' </summary>
    Public Enum eDisplayDim
        BL100
        BL90
        BL80
        BL70
        BL60
        BL50
        BL40
        BL30
        BL20
    End Enum
    Public Enum eDisplaySel123
        DiffPressure = 0
        Humi = 1
        Temp = 2
    End Enum
    Public Enum eDisplaySel4
        None = 0
        Calc = 1
        AnalogIn1 = 2
        AnalogIn2 = 3
    End Enum
    Public Enum eDisplaySel5
        None = 0
        DigitalIn1 = 1
        DigitalIn2 = 2
        AmbientPressure = 3
    End Enum
    ''' <summary>
    ''' Output range codes 0 to 4, stored in the +2 byte of each output block.
    ''' </summary>
    Public Enum eEndstufe
        Endstufe0_1V = 0
        Endstufe0_5V = 1
        Endstufe0_10V = 2
        Endstufe0_20mA = 3
        Endstufe4_20mA = 4
    End Enum
    Public Enum eEnthalpyUnit
        Unit_KJKG = 0
        Unit_BTU_LB = 1
    End Enum
    ''' <summary>
    ''' Has a single member, 0, which the zero-filled image already holds.
    ''' </summary>
    Public Enum eHumiUnit
        Unit_RH = 0
    End Enum
    ''' <summary>
    ''' Implicitly numbered 0 to 3.
    ''' </summary>
    Public Enum eModbusMode
        WordSwap
        ByteSwap
        ByteWordSwap
        NoChange
    End Enum
    ''' <summary>
    ''' Implicitly numbered from 0 for Unused to 16 for AlarmDIn2High, with a Low and a High member
    ''' for each alarm source.
    ''' </summary>
    Public Enum eRelaisSource
        Unused
        AlarmDiffPressLow
        AlarmDiffPressHigh
        AlarmHumiLow
        AlarmHumiHigh
        AlarmTempLow
        AlarmTempHigh
        AlarmCalcLow
        AlarmCalcHigh
        AlarmAIn1Low
        AlarmAIn1High
        AlarmAIn2Low
        AlarmAIn2High
        AlarmDIn1Low
        AlarmDIn1High
        AlarmDIn2Low
        AlarmDIn2High
    End Enum
    Public Enum eTempUnit
        Unit_C = 0
        Unit_F = 1
    End Enum
#End Region

    ' 5, 6 and 5 bits into 16 bits:
    '     rrrrrggggggbbbbb
    Private Shared ReadOnly redMask As ushort = &HF800   ' F800h = 1111100000000000b
    Private Shared ReadOnly greenMask As UShort = &H7E0     ' 07E0h = 0000011111100000b
    Private Shared ReadOnly blueMask As UShort = &H1F       ' 001Fh = 0000000000011111b
    ''' <summary>
    ''' Expands a packed colour by shifting each field to the top of an 8-bit channel: red bits 15
    ''' to 11 shift right by 8, green bits 10 to 5 right by 3, and blue bits 4 to 0 left by 3. The
    ''' low bits stay zero, so 0xFFFF gives 248, 252, 248, and the three-argument FromArgb sets
    ''' alpha to 255.
    ''' </summary>
    Private Function UShortToColor(ByVal c As UShort) As Color
        Dim R As UShort = (c And redMask) >> 8
        Dim G As UShort = (c And greenMask) >> 3
        Dim B As UShort = (c And blueMask) << 3
        Return Drawing.Color.FromArgb(R, G, B)
    End Function
    ''' <summary>
    ''' Packs a Color into the 16-bit layout and returns its two bytes in host order, ready for
    ''' Array.Copy into a colour field.
    ''' </summary>
    Private Function ColorToBytes(ByVal c As Drawing.Color) As Byte()
        Dim R As UShort = CUShort(c.R)
        Dim G As UShort = CUShort(c.G)
        Dim B As UShort = CUShort(c.B)
        Dim Val As UShort = &H0
        ' Shifting red left by 8 and masking keeps its top five bits in bits 15 to 11, so 255
        ' becomes 0xFF00 and then 0xF800. Green shifted left by 3 keeps six bits, with 255 giving
        ' 0x07E0, and blue shifted right by 3 keeps five, with 255 giving 0x1F. The masks do not
        ' overlap, so adding works like ORing and the sum cannot exceed 0xFFFF.
        Val += (R << 8) And redMask
        Val += (G << 3) And greenMask
        Val += (B >> 3) And blueMask
        Return BitConverter.GetBytes(Val)
    End Function
End Class
End Namespace
