' Keeps a device's whole configuration as one 1024-byte image and exposes each setting as a typed
' property that reads or writes fixed offsets inside it, so the property grid, the XML serializer
' and the device link all work on the same bytes. Loading uses ReadCommand, whose reply text goes
' to SetData to fill the array from offset 0. Saving goes the other way: GetData cuts the array
' into 32-byte blocks that line up, index by index, with the command names from WriteCommand.
' Multi-byte numbers go through BitConverter and so follow host byte order, which is little-endian
' on the usual .NET platforms. Colors are stored as 16-bit RGB565 words and reach XML through hex
' string twins, and GetHiddenProperties lists the categories and properties that a given factory
' setup should hide.
Imports System.Drawing.Color
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Net
Imports System.Text
Imports System.ComponentModel

Namespace PF5

    ''' <summary>
    ''' All state lives in Data, so what a property returns is always what GetData would send. A
    ''' derived class can reach Data and the Protected offset enums directly.
    ''' </summary>
    Public Class DeviceProperties
        Implements IReadProperty, IWriteProperty, IHiddenProperties, IWriteProtection

        ''' <summary>
        ''' Used twice. It sets the array size, so Data covers indices 0 to 1023. It is also the
        ''' device memory address where the image starts in ReadCommand and GetData, so changing it
        ''' moves both.
        ''' </summary>
        Private Const Address As Integer = 1024

        ''' <summary>
        ''' Bytes that the constructor does not set start as zero until SetData or a setter
        ''' overwrites them.
        ''' </summary>
        Protected Data(Address - 1) As Byte

        ''' <summary>
        ''' The gaps between members give the field widths. D_Interval at 2 and D_DiffPrFilter at 4
        ''' leave two bytes for the interval. D_FDA_Date at 6 and D_FDA_ID at &amp;HA leave four
        ''' bytes for the date count.
        ''' </summary>
        Protected Enum eAdrDevice As Integer
            D_Bits1 = &H0
            D_Bits2 = &H1
            D_Interval = &H2
            D_DiffPrFilter = &H4
            D_FDA_Date = &H6
            D_FDA_ID = &HA
            D_LockState = &HE
            ''' <summary>
            ''' The password runs from &amp;H10 up to D_Reserve1 at &amp;H18, which is eight bytes
            ''' and matches the width the Password property reads and writes.
            ''' </summary>
            D_LockPw = &H10
            D_Reserve1 = &H18
        End Enum
        ''' <summary>
        ''' Two flag bytes, then a selector byte with one more byte in its slot, then four 4-byte
        ''' floats starting at &amp;H264, &amp;H268, &amp;H26C and &amp;H270.
        ''' </summary>
        Private Enum eAdrAnalogIn As Integer
            A_Bits1 = &H260
            A_Bits2 = &H261
            A_AInSelect = &H262
            A_AInRangeLo = &H264
            A_AInRangeHigh = &H268
            A_AInScaleLo = &H26C
            A_AInScaleHi = &H270
            A_Reserve1 = &H274
        End Enum
        ''' <summary>
        ''' The four bytes at D_IP and at D_DHCP_IP hold IPv4 octets in dotted order, first octet
        ''' first.
        ''' </summary>
        Private Enum eAdrEthernet As Integer
            D_Bits1 = &H280
            D_Bits2 = &H281
            D_IP = &H282
            D_DHCP_IP = &H286
            D_Reserve1 = &H28E
        End Enum
        ''' <summary>
        ''' Each description slot is 12 bytes wide (&amp;H2C minus &amp;H20 is 12), which is the
        ''' length every Description property reads and writes.
        ''' </summary>
        Private Enum eAdrDescriptions As Integer
            D_Device = &H20
            D_DiffPress = &H2C
            D_Rel = &H38
            D_Probe = &H44
            D_AIn = &H50
            D_AirFlF = &H5C
            D_AirFlV = &H68
            D_AmbiPressure = &H74
            D_PT100 = &H80
            D_Reserve1 = &H8C
        End Enum
        ''' <summary>
        ''' The name uses the six bytes from &amp;H2F2 up to Bt_Nr at &amp;H2F8, and the number uses
        ''' the two bytes after that.
        ''' </summary>
        Private Enum eAdrBluetooth As Integer
            Bt_Bits1 = &H2F0
            Bt_Bits2 = &H2F1
            Bt_Name = &H2F2
            Bt_Nr = &H2F8
            Bt_Reserve1 = &H302
        End Enum
        ''' <summary>
        ''' The address is a 2-byte value at &amp;H2A0. The Modbus mode uses only the first byte of
        ''' its 2-byte slot.
        ''' </summary>
        Private Enum eAdrRS485 As Integer
            R_Addr = &H2A0
            R_ModBusMode = &H2A2
            R_Reserve1 = &H2A4
        End Enum
        ''' <summary>
        ''' Enum unit selectors sit two bytes apart, but each property stores only the low byte. The
        ''' two text units span U_HumiStr to U_AIn (6 bytes) and U_AIn to U_Reserve2 (4 bytes).
        ''' </summary>
        Private Enum eAdrUnit As Integer
            U_Humi = &HD0
            U_Temp = &HD2
            U_AmbiPress = &HD4  'PF4: bis D0
            U_Enthalpy = &HD6
            U_ConcVol = &HD8
            U_ConcWeight = &HDA
            U_DiffPress = &HDC
            U_Reserve1 = &HDE
            U_AirFlF = &HE4
            U_AirFlV = &HE6
            U_AirFlA = &HE8
            U_HumiStr = &HEA
            U_AIn = &HF0
            U_Reserve2 = &HF4
        End Enum
        ''' <summary>
        ''' The first byte holds the FixValue1Bits enable flags. It is followed by eight 4-byte
        ''' floats, one per quantity, from &amp;H102 to &amp;H11E.
        ''' </summary>
        Private Enum eAdrFix As Integer
            F_EnableBits1 = &H100
            F_EnableBits2 = &H101
            F_DiffPress = &H102
            F_Humi = &H106
            F_Temp = &H10A
            F_Calc = &H10E
            F_AIn = &H112
            F_AmbiP = &H116
            F_Flow = &H11A
            F_VFlow = &H11E
            F_Reserve1 = &H122
        End Enum
        ''' <summary>
        ''' Start offsets of the three analog output blocks, 12 bytes apart, plus the separate
        ''' 2-byte load resistor words that follow the third block.
        ''' </summary>
        Protected Enum eAdrOut As Integer  'aus pfx_output
            O_DAC1 = &H130
            O_DAC2 = &H13C
            O_DAC3 = &H148
            O_DAC1_LoadRes = &H154
            O_DAC2_LoadRes = &H156
            O_DAC3_LoadRes = &H158
        End Enum
        ''' <summary>
        ''' These offsets are relative to one eAdrOut block, not to Data, so they are added to
        ''' O_DAC1, O_DAC2 or O_DAC3. For example, Out2Hi reads four bytes at &amp;H13C + 8 =
        ''' &amp;H144.
        ''' </summary>
        Protected Enum eAdrOut2 As Integer  'aus pfx_output
            O_Select = &H0
            O_Range = &H2
            O_ScaleLo = &H4
            O_ScaleHi = &H8
        End Enum
        ''' <summary>
        ''' Row selectors and brightness use only the first byte of their 2-byte slots, while the
        ''' four color entries are full 2-byte RGB565 words.
        ''' </summary>
        Private Enum eAdrDisp As Integer
            D_Bits1 = &H160
            D_Bits2 = &H161
            D_Row1 = &H162
            D_Row2 = &H164
            D_Row3 = &H166
            D_Row4 = &H168
            D_PixCol = &H16A
            D_PixColAlarm = &H16C
            D_PixColPreAlarm = &H16E
            D_BackColor = &H170
            D_Dimm = &H172
            D_Reserve1 = &H174
        End Enum
        ''' <summary>
        ''' Two flag bytes, then the area and the factor as 4-byte floats at &amp;H2D2 and
        ''' &amp;H2D6.
        ''' </summary>
        Private Enum eAdrFlow As Integer
            F_Bits1 = &H2D0
            F_Bits2 = &H2D1
            F_Area = &H2D2
            F_KLFact = &H2D6
            F_Reserve1 = &H2DA
        End Enum
        ''' <summary>
        ''' The repeat time is a 4-byte unsigned value filling &amp;H2C2 to &amp;H2C5.
        ''' </summary>
        Private Enum eAdrValves As Integer
            V_Bits1 = &H2C0
            V_Bits2 = &H2C1
            V_ZAdjRep = &H2C2
            V_Reserve1 = &H2C6
        End Enum
        ''' <summary>
        ''' Only the first byte of the two-byte calculation slot is read or written, and it holds an
        ''' eCalculation number.
        ''' </summary>
        Private Enum eAdrCalculation As Integer
            C_CalcType = &H190
            C_Reserve1 = &H192
        End Enum
        ''' <summary>
        ''' S_Lock uses only its first byte. S_Code is a full 2-byte value ending where S_Reserve1
        ''' begins.
        ''' </summary>
        Private Enum eAdrSwitches As Integer
            S_Bits1 = &H2B0
            S_Bits2 = &H2B1
            S_Lock = &H2B2
            S_Code = &H2B4
            S_Reserve1 = &H2B6
        End Enum
        ''' <summary>
        ''' One eRelaisAlarmMode byte per quantity in 2-byte slots from &amp;H240, then the off-flag
        ''' byte and the on-delay, timeout and mute values.
        ''' </summary>
        Private Enum eAdrRelais As Integer
            R_SrcDp = &H240
            R_SrcHumi = &H242
            R_SrcTemp = &H244
            R_SrcCalc = &H246
            R_SrcAIn = &H248
            R_SrcFlow = &H24A
            R_SrcVFlow = &H24C
            R_OffFlags = &H24E
            R_OnDelay = &H250
            R_AlarmTimeout = &H252
            R_Mute = &H254  'ab V1.3
            R_MuteDelay = &H256   'ab V1.3
            R_Reserve1 = &H258
        End Enum
        ''' <summary>
        ''' Enable bits sit at &amp;H1A0. Then, for each of seven quantities, come five 4-byte
        ''' floats in the order low, high, hysteresis, pre-alarm low and pre-alarm high. Each
        ''' quantity therefore takes 20 bytes (&amp;H1B6 - &amp;H1A2 = &amp;H14).
        ''' </summary>
        Private Enum eAdrAlarm As Integer
            A_Bits1 = &H1A0
            A_Bits2 = &H1A1
            A_DiffPressLow = &H1A2
            A_DiffPressHi = &H1A6
            A_DiffPressHy = &H1AA
            A_PreDiffPressLow = &H1AE
            A_PreDiffPressHi = &H1B2
            A_HumiLow = &H1B6
            A_HumiHi = &H1BA
            A_HumiHy = &H1BE
            A_PreHumiLow = &H1C2
            A_PreHumiHi = &H1C6
            A_TempLow = &H1CA
            A_TempHi = &H1CE
            A_TempHy = &H1D2
            A_PreTempLow = &H1D6
            A_PreTempHi = &H1DA
            A_CalcLow = &H1DE
            A_CalcHi = &H1E2
            A_CalcHy = &H1E6
            A_PreCalcLow = &H1EA
            A_PreCalcHi = &H1EE
            A_AInLow = &H1F2
            A_AInHi = &H1F6
            A_AInHy = &H1FA
            A_PreAInLow = &H1FE
            A_PreAInHi = &H202
            A_FlowLow = &H206
            A_FlowHi = &H20A
            A_FlowHy = &H20E
            A_PreFlowLow = &H212
            A_PreFlowHi = &H216
            A_VFlowLow = &H21A
            A_VFlowHi = &H21E
            A_VFlowHy = &H222
            A_PreVFlowLow = &H226
            A_PreVFlowHi = &H22A
            A_Reserve1 = &H22E
        End Enum
        ''' <summary>
        ''' Bit masks for the flag bytes above. Each Boolean property sets or clears only its own
        ''' bit and leaves the other bits of the byte as they were.
        ''' </summary>
        Private Enum Device1Bits As Integer
            TrendEnable = 1
        End Enum
        ''' <summary>
        ''' One bit per quantity in F_EnableBits1, and all eight bits of that byte are assigned.
        ''' </summary>
        Private Enum FixValue1Bits As Integer
            EnableDP = 1
            EnableHumi = 2
            EnableTemp = 4
            EnableCalc = 8
            EnableAIn = 16
            EnableAmbiP = 32
            EnableFlow = 64
            EnableVFlow = 128
        End Enum
        Private Enum Disp1Bits As Integer
            Blink = 1
        End Enum
        Private Enum Flow1Bits As Integer
            FlowEnable = 1
        End Enum
        Private Enum Analog1Bits As Integer
            InputAutoUnit = 1
        End Enum
        ''' <summary>
        ''' Seven enable bits in A_Bits1, in the same quantity order as the threshold groups in
        ''' eAdrAlarm.
        ''' </summary>
        Private Enum Alarm1Bits As Integer
            DiffPressureEnable = 1
            HumiEnable = 2
            TempEnable = 4
            CalcEnable = 8
            AnalogInEnable = 16
            FlowEnable = 32
            VFlowEnable = 64
        End Enum
        ''' <summary>
        ''' The bits 1 and 2 match eRelaisAlarmMode numerically: LowAlarm is 1, HighAlarm is 2, and
        ''' BothAlarm is 3, which is both bits together.
        ''' </summary>
        Private Enum RelaisSrcBits As Integer
            OnLowAarm = 1
            OnHighAarm = 2
        End Enum
        ''' <summary>
        ''' Bits in R_OffFlags. Both can be set at once, because each has its own property.
        ''' </summary>
        Private Enum RelaisOffBits As Integer
            EndOfAlarm = 1
            AfterMaxTime = 2
        End Enum
        Private Enum Ethernet1Bits As Integer
            DHCPEnable = 1
        End Enum

        ''' <summary>
        ''' Writes defaults into Data through the setters. Everything else starts as zero bytes, so
        ''' PixelColorPreAlarm reads back as black. XmlSerializer also runs this constructor before
        ''' it applies stored values, so these defaults survive only for values the XML does not
        ''' carry, such as DhcpIp.
        ''' </summary>
        Public Sub New()
            IP = "192.168.1.1"
            DhcpIp = "192.168.1.1"
            ' White and red pass through RGB565, so they read back as (248, 252, 248) and (248, 0,
            ' 0), not as the exact original values.
            PixelColor = Color.White
            PixelColorAlarm = Color.Red
            BackgroundColor = Color.Black
            ' BL100 is the ninth member of eDisplayDim, so the byte stored at D_Dimm is 8.
            BacklightBrightness = eDisplayDim.BL100
        End Sub

        ''' <summary>
        ''' Bit 0 of D_Bits1. The setter ORs the bit in, or ANDs with its complement. Not CInt(1) is
        ''' -2, whose low eight bits are 11111110, so only bit 0 is cleared and the result still
        ''' fits a byte.
        ''' </summary>
        <Category("Device")>
        Public Property TrendEnable As Boolean
            Get
                Return (Data(eAdrDevice.D_Bits1) And Device1Bits.TrendEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) Or Device1Bits.TrendEnable
                Else
                    Data(eAdrDevice.D_Bits1) = Data(eAdrDevice.D_Bits1) And (Not CInt(Device1Bits.TrendEnable))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at D_Interval in host byte order. On a little-endian machine, 300 is stored as
        ''' 2C 01.
        ''' </summary>
        <Category("Device")>
        Public Property MeasureIntervall As UShort
            Get
                Return BitConverter.ToUInt16(Data, eAdrDevice.D_Interval)
            End Get
            Set(value As UShort)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrDevice.D_Interval, 2)
            End Set
        End Property

        'had to leave FDADate even if not read or written for binary read compatibility.
        ' did not use Datetime (8 bytes) as replacement for FDADate not to break read data array structure 

        <XmlIgnore>
        Public Property FDA_ID As Integer
            Get
                ' Signed 4-byte value from &HA up to D_LockState at &HE. XmlIgnore keeps it out of
                ' XML, so it travels only in the binary image.
                Return BitConverter.ToInt32(Data, eAdrDevice.D_FDA_ID)
            End Get
            Set(value As Integer)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrDevice.D_FDA_ID, 4)
            End Set
        End Property

        ''' <summary>
        ''' The stored count is unsigned, so the getter can only yield dates from the 2000 base
        ''' onward.
        ''' </summary>
        <XmlIgnore>
        Public Property FDADate As Date
            Get
                ' The field holds the number of 5-second steps since 2000-01-01 00:00:00, so 720
                ' means 01:00:00 on that day. The field is 4 bytes long, up to D_FDA_ID.
                Dim FDADateOffset As UInt32 = BitConverter.ToUInt32(Data, eAdrDevice.D_FDA_Date)
                ' A field with every bit set reads as the base date itself, instead of a point
                ' about 680 years later.
                If FDADateOffset = UInt32.MaxValue Then
                    FDADateOffset = 0
                End If

                ' FDADateOffset * 5 multiplies UInteger by Integer, which VB widens to Long, so
                ' the product cannot overflow before AddSeconds.
                Return New Date(2000, 1, 1, 0, 0, 0, 0).AddSeconds(FDADateOffset * 5)
            End Get
            Set(value As Date)
                ' DateDiff counts whole seconds, and dividing by 5 gives a Double that
                ' Convert.ToUInt32 rounds to the nearest integer. For example, 00:00:12 gives 2.4,
                ' stores 2 and reads back as 00:00:10. A date more than 2.5 seconds before the
                ' base gives a quotient below -0.5, and Convert.ToUInt32 throws OverflowException.
                Dim DateDifference As UInt32 = Convert.ToUInt32(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0, 0), value) / 5)

                Dim bytes = BitConverter.GetBytes(DateDifference)
                Array.Copy(bytes, 0, Data, eAdrDevice.D_FDA_Date, 4)
            End Set
        End Property

        <XmlIgnore>
        Public Property Protection As Boolean Implements IWriteProtection.Protection
            Get
                ' Any non-zero byte reads as protected, and writing stores exactly 1 or 0.
                Return Data(eAdrDevice.D_LockState) > 0
            End Get
            Set(value As Boolean)
                ' IIf returns an Object holding an Integer, so CType narrows it to the single lock
                ' byte.
                Data(eAdrDevice.D_LockState) = CType(IIf(value, 1, 0), Byte)
            End Set
        End Property

        <XmlIgnore>
        Public Property Password As String Implements IWriteProtection.Password
            Get
                ' The password uses the 8 bytes at D_LockPw. Reading trims NULs and
                ' then whitespace at both ends, so leading or trailing spaces in a password do not
                ' survive a round trip.
                Return Encoding.UTF8.GetString(Data, eAdrDevice.D_LockPw, 8).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                ' Padding fills the field with spaces. Longer input keeps only the leading characters
                ' whose encoding fits in eight bytes. A Nothing value throws here.
                value = value.PadRight(8)
                ' The padded text, the target array, the start offset and the field width go to
                ' WriteFixedText, the same helper every text property here uses with its own
                ' width.
                WriteFixedText(value, Data, eAdrDevice.D_LockPw, 8)
            End Set
        End Property

        ''' <summary>
        ''' The getter decodes exactly 12 bytes as UTF-8, so stored bytes that end inside a
        ''' multi-byte sequence decode as U+FFFD. NULs are trimmed before whitespace, so NULs
        ''' followed by padding spaces stay in the result.
        ''' </summary>
        <Category("Device")>
        Public Property Description As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Device, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                ' Padding fills the field with spaces, and longer text keeps only the leading
                ' characters whose encoding fits in 12 bytes. A Nothing value throws here.
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_Device, 12)
            End Set
        End Property
        ''' <summary>
        ''' Second 12-byte slot, &amp;H2C to &amp;H37, with the same padding and trimming as
        ''' Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionPressure As String  'PF5: geändert
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_DiffPress, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_DiffPress, 12)
            End Set
        End Property
        ''' <summary>
        ''' Third 12-byte slot, from &amp;H38, read and written like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionRelay As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Rel, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_Rel, 12)
            End Set
        End Property
        ''' <summary>
        ''' Slot at &amp;H44, 12 bytes, handled like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionHC2 As String   'PF5: geändert
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_Probe, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_Probe, 12)
            End Set
        End Property
        ''' <summary>
        ''' Slot at &amp;H50, 12 bytes, handled like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionAnalogIn As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AIn, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_AIn, 12)
            End Set
        End Property
        ''' <summary>
        ''' Slot at &amp;H5C, 12 bytes, handled like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionFlow As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AirFlF, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_AirFlF, 12)
            End Set
        End Property
        ''' <summary>
        ''' Slot at &amp;H68, 12 bytes, handled like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionVFlow As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AirFlV, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_AirFlV, 12)
            End Set
        End Property
        ''' <summary>
        ''' Slot at &amp;H74, 12 bytes, handled like Description.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionAmbientPressure As String 'PF5: geändert
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_AmbiPressure, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_AmbiPressure, 12)
            End Set
        End Property
        ''' <summary>
        ''' Last description slot, &amp;H80 to &amp;H8B, ending where D_Reserve1 begins.
        ''' </summary>
        <Category("Device")>
        Public Property DescriptionPT100 As String   'PF5: geändert
            Get
                Return Encoding.UTF8.GetString(Data, eAdrDescriptions.D_PT100, 12).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(12)
                WriteFixedText(value, Data, eAdrDescriptions.D_PT100, 12)
            End Set
        End Property

        ''' <summary>
        ''' Unit choices are numbered from 0 in declaration order, and that number is the byte
        ''' stored in the unit slot. For example, Unit_F is 1 and Unit_mmH2O is 5.
        ''' </summary>
        Public Enum eHumiUnit As Integer : Unit_RH : End Enum
        Public Enum eTempUnit As Integer : Unit_C : Unit_F : End Enum
        Public Enum eAmbiPressUnit As Integer : Unit_HPA : Unit_InHG : Unit_PSI : End Enum
        Public Enum eEnthalpyUnit As Integer : Unit_KJKG : Unit_BTU_LB : End Enum
        Public Enum eConcVolUnit As Integer : Unit_G_M3 : Unit_GR_FT3 : End Enum
        Public Enum eConcWeightUnit As Integer : Unit_G_KG : Unit_GR_LB : End Enum
        Public Enum eDiffPressUnit As Integer : Unit_Pa : Unit_inH2O : Unit_PSI : Unit_mBar : Unit_mmHG : Unit_mmH2O : Unit_Torr : Unit_gcm2 : End Enum
        Public Enum eFlowUnit As Integer : Unit_M_S : Unit_KM_H : Unit_FT_S : Unit_MPH : End Enum
        Public Enum eVFlowUnit As Integer : Unit_M3_H : Unit_M3_MIN : Unit_L_MIN : Unit_L_S : Unit_CFM : Unit_CFS : End Enum
        Public Enum eAreaUnit As Integer : Unit_CM2 : Unit_M2 : Unit_IN2 : Unit_YA2 : End Enum
        ''' <summary>
        ''' The setter narrows the Integer-based enum to a Byte, so under VB's default overflow
        ''' checking a value outside 0 to 255 throws OverflowException. The getter casts any stored
        ''' byte, including one with no matching member, without checking.
        ''' </summary>
        <Category("Unit")>
        Public Property UnitHumi As eHumiUnit
            Get
                Return CType(Data(eAdrUnit.U_Humi), eHumiUnit)
            End Get
            Set(value As eHumiUnit)
                Data(eAdrUnit.U_Humi) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitTemp As eTempUnit
            Get
                Return CType(Data(eAdrUnit.U_Temp), eTempUnit)
            End Get
            Set(value As eTempUnit)
                Data(eAdrUnit.U_Temp) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitAmbiPressure As eAmbiPressUnit
            Get
                Return CType(Data(eAdrUnit.U_AmbiPress), eAmbiPressUnit)
            End Get
            Set(value As eAmbiPressUnit)
                Data(eAdrUnit.U_AmbiPress) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitEnthalpy As eEnthalpyUnit
            Get
                Return CType(Data(eAdrUnit.U_Enthalpy), eEnthalpyUnit)
            End Get
            Set(value As eEnthalpyUnit)
                Data(eAdrUnit.U_Enthalpy) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitConcentration1 As eConcVolUnit
            Get
                Return CType(Data(eAdrUnit.U_ConcVol), eConcVolUnit)
            End Get
            Set(value As eConcVolUnit)
                Data(eAdrUnit.U_ConcVol) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitConcentration2 As eConcWeightUnit
            Get
                Return CType(Data(eAdrUnit.U_ConcWeight), eConcWeightUnit)
            End Get
            Set(value As eConcWeightUnit)
                Data(eAdrUnit.U_ConcWeight) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitDiffPressure As eDiffPressUnit
            Get
                Return CType(Data(eAdrUnit.U_DiffPress), eDiffPressUnit)
            End Get
            Set(value As eDiffPressUnit)
                Data(eAdrUnit.U_DiffPress) = value
            End Set
        End Property
        ''' <summary>
        ''' Free-text unit of six bytes at &amp;HEA, ending where U_AIn starts, with the same
        ''' padding and trimming as the descriptions.
        ''' </summary>
        <Category("Unit")>
        Public Property UnitHumiString As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrUnit.U_HumiStr, 6).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(6)
                WriteFixedText(value, Data, eAdrUnit.U_HumiStr, 6)
            End Set
        End Property
        ''' <summary>
        ''' Four bytes at &amp;HF0, so at most four single-byte characters fit.
        ''' </summary>
        <Category("Unit")>
        Public Property UnitAnalogIn As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrUnit.U_AIn, 4).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(4)
                WriteFixedText(value, Data, eAdrUnit.U_AIn, 4)
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitFlow As eFlowUnit
            Get
                Return CType(Data(eAdrUnit.U_AirFlF), eFlowUnit)
            End Get
            Set(value As eFlowUnit)
                Data(eAdrUnit.U_AirFlF) = value
            End Set
        End Property
        <Category("Unit")>
        Public Property UnitVFlow As eVFlowUnit
            Get
                Return CType(Data(eAdrUnit.U_AirFlV), eVFlowUnit)
            End Get
            Set(value As eVFlowUnit)
                Data(eAdrUnit.U_AirFlV) = value
            End Set
        End Property
        ''' <summary>
        ''' Stored at U_AirFlA (&amp;HE8), the slot between the volume flow unit and the humidity
        ''' string.
        ''' </summary>
        <Category("Unit")>
        Public Property UnitArea As eAreaUnit
            Get
                Return CType(Data(eAdrUnit.U_AirFlA), eAreaUnit)
            End Get
            Set(value As eAreaUnit)
                Data(eAdrUnit.U_AirFlA) = value
            End Set
        End Property


        ''' <summary>
        ''' The literal offset 4 is the same position as eAdrDevice.D_DiffPrFilter, so both names
        ''' refer to the same two bytes. Overridable lets a derived class replace this mapping.
        ''' </summary>
        <Category("DiffPressure")>
        Public Overridable Property DPressureFilter As UInt16
            Get
                Return BitConverter.ToUInt16(Data, 4)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, 4, 2)
            End Set
        End Property

        ''' <summary>
        ''' Value 1 in F_EnableBits1. The other FixValue enable flags share this byte, and each
        ''' setter keeps the other bits intact.
        ''' </summary>
        <Category("DiffPressure")>
        Public Property FixValueDPEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableDP) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableDP
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableDP))
                End If
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property FixValueHumiEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableHumi) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableHumi
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableHumi))
                End If
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property FixValueTempEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableTemp) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableTemp
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableTemp))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Numbered 0 to 9 in declaration order and stored as one byte in C_CalcType.
        ''' </summary>
        <Category("HC2Calc")>
        Public Enum eCalculation As Integer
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
        ''' <summary>
        ''' Any byte read back is cast to eCalculation, even one outside 0 to 9.
        ''' </summary>
        <Category("HC2Calc")>
        Public Property Calculation As eCalculation
            Get
                Return CType(Data(eAdrCalculation.C_CalcType), eCalculation)
            End Get
            Set(value As eCalculation)
                Data(eAdrCalculation.C_CalcType) = value
            End Set
        End Property

        ''' <summary>
        ''' Value 8 in F_EnableBits1.
        ''' </summary>
        <Category("HC2Calc")>
        Public Property FixValueCalcEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableCalc) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableCalc
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableCalc))
                End If
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueAnalogInEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableAIn) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableAIn
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableAIn))
                End If
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueAmbientPressureEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableAmbiP) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableAmbiP
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableAmbiP))
                End If
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueFlowEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableFlow) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableFlow
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableFlow))
                End If
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueVFlowEnable As Boolean
            Get
                Return (Data(eAdrFix.F_EnableBits1) And FixValue1Bits.EnableVFlow) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) Or FixValue1Bits.EnableVFlow
                Else
                    Data(eAdrFix.F_EnableBits1) = Data(eAdrFix.F_EnableBits1) And (Not CInt(FixValue1Bits.EnableVFlow))
                End If
            End Set
        End Property
        ''' <summary>
        ''' 4-byte Single at &amp;H102 in host byte order. The floats for the other quantities
        ''' follow every four bytes, up to &amp;H11E.
        ''' </summary>
        <Category("DiffPressure")>
        Public Property FixValueDP As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_DiffPress)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_DiffPress, 4)
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property FixValueHumi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_Humi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_Humi, 4)
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property FixValueTemp As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_Temp)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_Temp, 4)
            End Set
        End Property

        <Category("HC2Calc")>
        Public Property FixValueCalc As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_Calc)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_Calc, 4)
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueAnalogIn As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_AIn)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_AIn, 4)
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueAmbientPressure As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_AmbiP)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_AmbiP, 4)
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueFlow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_Flow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_Flow, 4)
            End Set
        End Property
        <Category("FixValue")>
        Public Property FixValueVFlow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFix.F_VFlow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFix.F_VFlow, 4)
            End Set
        End Property

        ''' <summary>
        ''' Byte-based, from Unused = 0 to VFlow = 8, in the same order and with the same numbers as
        ''' eDisplaySel123.
        ''' </summary>
        Public Enum eDataSelect As Byte
            Unused
            DiffPressure
            Humi
            Temp
            Calc
            AnalogInput
            AmbiP
            Flow
            VFlow
        End Enum
        ''' <summary>
        ''' Range codes 0 to 4, stored in each output's O_Range byte.
        ''' </summary>
        Public Enum eEndstufe As Integer
            Endstufe0_1V
            Endstufe0_5V
            Endstufe0_10V
            Endstufe0_20mA
            Endstufe4_20mA
        End Enum

        ''' <summary>
        ''' Byte at O_DAC1 + O_Select = &amp;H130.
        ''' </summary>
        <Category("Output1")>
        Public Property Out1Select As eDataSelect
            Get
                Return CType(Data(eAdrOut.O_DAC1 + eAdrOut2.O_Select), eDataSelect)
            End Get
            Set(value As eDataSelect)
                Data(eAdrOut.O_DAC1 + eAdrOut2.O_Select) = value
            End Set
        End Property
        ''' <summary>
        ''' Byte at &amp;H132. The setter narrows the Integer-based enum to that byte.
        ''' </summary>
        <Category("Output1")>
        Public Property Out1Range As eEndstufe
            Get
                Return CType(Data(eAdrOut.O_DAC1 + eAdrOut2.O_Range), eEndstufe)
            End Get
            Set(value As eEndstufe)
                Data(eAdrOut.O_DAC1 + eAdrOut2.O_Range) = value
            End Set
        End Property
        ''' <summary>
        ''' Four bytes at &amp;H134, with Out1Hi following at &amp;H138.
        ''' </summary>
        <Category("Output1")>
        Public Property Out1Low As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleLo)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleLo, 4)
            End Set
        End Property
        <Category("Output1")>
        Public Property Out1Hi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC1 + eAdrOut2.O_ScaleHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H154, outside the 12-byte output block, in host byte order.
        ''' </summary>
        <Category("Output1")>
        Public Property Out1LoadResistor As UInt16 'Enumeration nicht wirklich nötig
            Get
                Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC1_LoadRes)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC1_LoadRes, 2)
            End Set
        End Property


        ''' <summary>
        ''' Output 2 uses the same layout from &amp;H13C: select &amp;H13C, range &amp;H13E, low
        ''' &amp;H140, high &amp;H144.
        ''' </summary>
        <Category("Output2")>
        Public Property Out2Select As eDataSelect
            Get
                Return CType(Data(eAdrOut.O_DAC2 + eAdrOut2.O_Select), eDataSelect)
            End Get
            Set(value As eDataSelect)
                Data(eAdrOut.O_DAC2 + eAdrOut2.O_Select) = value
            End Set
        End Property
        <Category("Output2")>
        Public Property Out2Range As eEndstufe
            Get
                Return CType(Data(eAdrOut.O_DAC2 + eAdrOut2.O_Range), eEndstufe)
            End Get
            Set(value As eEndstufe)
                Data(eAdrOut.O_DAC2 + eAdrOut2.O_Range) = value
            End Set
        End Property
        <Category("Output2")>
        Public Property Out2Low As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleLo)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleLo, 4)
            End Set
        End Property
        <Category("Output2")>
        Public Property Out2Hi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC2 + eAdrOut2.O_ScaleHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H156.
        ''' </summary>
        <Category("Output2")>
        Public Property Out2LoadResistor As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC2_LoadRes)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC2_LoadRes, 2)
            End Set
        End Property
        ''' <summary>
        ''' Output 3 block from &amp;H148. Its high limit at &amp;H150 ends at &amp;H153, right
        ''' before the load resistor words begin at &amp;H154.
        ''' </summary>
        <Category("Output3")>
        Public Property Out3Select As eDataSelect
            Get
                Return CType(Data(eAdrOut.O_DAC3 + eAdrOut2.O_Select), eDataSelect)
            End Get
            Set(value As eDataSelect)
                Data(eAdrOut.O_DAC3 + eAdrOut2.O_Select) = value
            End Set
        End Property
        <Category("Output3")>
        Public Property Out3Range As eEndstufe
            Get
                Return CType(Data(eAdrOut.O_DAC3 + eAdrOut2.O_Range), eEndstufe)
            End Get
            Set(value As eEndstufe)
                Data(eAdrOut.O_DAC3 + eAdrOut2.O_Range) = value
            End Set
        End Property
        <Category("Output3")>
        Public Property Out3Low As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleLo)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleLo, 4)
            End Set
        End Property
        <Category("Output3")>
        Public Property Out3Hi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC3 + eAdrOut2.O_ScaleHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H158.
        ''' </summary>
        <Category("Output3")>
        Public Property Out3LoadResistor As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrOut.O_DAC3_LoadRes)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrOut.O_DAC3_LoadRes, 2)
            End Set
        End Property

        ''' <summary>
        ''' Values 0 to 8 match eDataSelect numerically.
        ''' </summary>
        <Category("Display")>
        Public Enum eDisplaySel123 As Integer
            None
            DiffPressure
            Humi
            Temp
            Calc
            AnalogInput
            AmbiP
            Flow
            VFlow
        End Enum
        ''' <summary>
        ''' Adds Area = 9, which only DisplayRow4 can hold.
        ''' </summary>
        <Category("Display")>
        Public Enum eDisplaySel4 As Integer
            None
            DiffPressure
            Humi
            Temp
            Calc
            AnalogInput
            AmbiP
            Flow
            VFlow
            Area
        End Enum
        ''' <summary>
        ''' Byte at &amp;H162. Rows 2 to 4 follow at &amp;H164, &amp;H166 and &amp;H168.
        ''' </summary>
        <Category("Display")>
        Public Property DisplayRow1 As eDisplaySel123
            Get
                Return CType(Data(eAdrDisp.D_Row1), eDisplaySel123)
            End Get
            Set(value As eDisplaySel123)
                Data(eAdrDisp.D_Row1) = value
            End Set
        End Property
        <Category("Display")>
        Public Property DisplayRow2 As eDisplaySel123
            Get
                Return CType(Data(eAdrDisp.D_Row2), eDisplaySel123)
            End Get
            Set(value As eDisplaySel123)
                Data(eAdrDisp.D_Row2) = value
            End Set
        End Property
        <Category("Display")>
        Public Property DisplayRow3 As eDisplaySel123
            Get
                Return CType(Data(eAdrDisp.D_Row3), eDisplaySel123)
            End Get
            Set(value As eDisplaySel123)
                Data(eAdrDisp.D_Row3) = value
            End Set
        End Property
        <Category("Display")>
        Public Property DisplayRow4 As eDisplaySel4
            Get
                Return CType(Data(eAdrDisp.D_Row4), eDisplaySel4)
            End Get
            Set(value As eDisplaySel4)
                Data(eAdrDisp.D_Row4) = value
            End Set
        End Property

        'Displayfarben
        Private Shared ReadOnly redMask As UInt16 = &HF800US
        ''' <summary>
        ''' RGB565 layout: red in bits 15 to 11, green in bits 10 to 5, blue in bits 4 to 0.
        ''' </summary>
        Private Shared ReadOnly greenMask As UInt16 = &H7E0US
        Private Shared ReadOnly blueMask As UInt16 = &H1FUS
        ''' <summary>
        ''' Moves each field to the top of an 8-bit channel and leaves the low bits zero, so red and
        ''' blue top out at 248 and green at 252. For example, &amp;HFFFF becomes (248, 252, 248).
        ''' FromArgb with three arguments gives alpha 255.
        ''' </summary>
        Private Function UShortToColor(ByVal value As UInt16) As Color
            Dim R, G, B As UInt16
            ' Masking with &HF800 and shifting right by 8 leaves the five red bits in bits 7 to 3
            ' of R.
            R = (value And redMask) >> 8
            G = (value And greenMask) >> 3
            B = (value And blueMask) << 3
            Return Color.FromArgb(R, G, B)
        End Function
        '''<summary>
        ''' Wandelt ein RGB Farbwert als 16Bit Wert nach Byte[2] um
        '''</summary>
        Private Function ColorToBytes(ByVal value As Color) As Byte()
            ' Reverses UShortToColor. It drops the low three bits of red and blue and the low two
            ' bits of green, and ignores alpha. Pure red (255, 0, 0) gives &HF800, stored as 00 F8
            ' on a little-endian machine.
            Dim R As UInt16 = value.R
            Dim G As UInt16 = value.G
            Dim B As UInt16 = value.B
            Dim color16 As UInt16 = 0
            ' Widening to UInt16 first lets R << 8 keep all eight bits before masking. The three
            ' masked fields never overlap, so the additions act like OR.
            color16 += (R << 8) And redMask
            color16 += (G << 3) And greenMask
            color16 += (B >> 3) And blueMask
            Dim bytes As Byte() = BitConverter.GetBytes(color16)
            Return bytes
        End Function

        ''' <summary>
        ''' Two bytes at &amp;H16A. XmlIgnore keeps it out of XML, and PixelColorStr carries it
        ''' there instead.
        ''' </summary>
        <Category("Display")>
        <XmlIgnore>
        Public Property PixelColor As Color
            Get
                Dim value As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_PixCol)
                Return UShortToColor(value)
            End Get
            Set(value As Color)
                Dim bytes As Byte() = ColorToBytes(value)
                Array.Copy(bytes, 0, Data, eAdrDisp.D_PixCol, 2)
            End Set
        End Property
        ''' <summary>
        ''' Hidden from the property grid but still serialized to XML. Colors built by FromArgb are
        ''' not known colors, so ToHtml gives hex such as #F8FCF8 rather than a name. #F8FCF8
        ''' re-encodes to &amp;HFFFF, so the text round trip is stable.
        ''' </summary>
        <Browsable(False)>
        Public Property PixelColorStr As String
            Get
                Return ColorTranslator.ToHtml(PixelColor)
            End Get
            Set(value As String)
                PixelColor = ColorTranslator.FromHtml(value)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H16C, with the same RGB565 conversion as PixelColor.
        ''' </summary>
        <Category("Display")>
        <XmlIgnore>
        Public Property PixelColorAlarm As Color
            Get
                Dim value As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_PixColAlarm)
                Return UShortToColor(value)
            End Get
            Set(value As Color)
                Dim bytes As Byte() = ColorToBytes(value)
                Array.Copy(bytes, 0, Data, eAdrDisp.D_PixColAlarm, 2)
            End Set
        End Property
        <Browsable(False)>
        Public Property PixelColorAlarmStr As String
            Get
                Return ColorTranslator.ToHtml(PixelColorAlarm)
            End Get
            Set(value As String)
                PixelColorAlarm = ColorTranslator.FromHtml(value)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H16E. The constructor does not set it, so it starts as black.
        ''' </summary>
        <Category("Display")>
        <XmlIgnore>
        Public Property PixelColorPreAlarm As Color
            Get
                Dim value As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_PixColPreAlarm)
                Return UShortToColor(value)
            End Get
            Set(value As Color)
                Dim bytes As Byte() = ColorToBytes(value)
                Array.Copy(bytes, 0, Data, eAdrDisp.D_PixColPreAlarm, 2)
            End Set
        End Property
        <Browsable(False)>
        Public Property PixelColorPreAlarmStr As String
            Get
                Return ColorTranslator.ToHtml(PixelColorPreAlarm)
            End Get
            Set(value As String)
                PixelColorPreAlarm = ColorTranslator.FromHtml(value)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H170.
        ''' </summary>
        <Category("Display")>
        <XmlIgnore>
        Public Property BackgroundColor As Color
            Get
                Dim value As UInt16 = BitConverter.ToUInt16(Data, eAdrDisp.D_BackColor)
                Return UShortToColor(value)
            End Get
            Set(value As Color)
                Dim bytes As Byte() = ColorToBytes(value)
                Array.Copy(bytes, 0, Data, eAdrDisp.D_BackColor, 2)
            End Set
        End Property
        <Browsable(False)>
        Public Property BackgroundColorStr As String
            Get
                Return ColorTranslator.ToHtml(BackgroundColor)
            End Get
            Set(value As String)
                BackgroundColor = ColorTranslator.FromHtml(value)
            End Set
        End Property

        ''' <summary>
        ''' BL20 = 0 through BL100 = 8, stored as one byte at D_Dimm.
        ''' </summary>
        Public Enum eDisplayDim As Byte : BL20 : BL30 : BL40 : BL50 : BL60 : BL70 : BL80 : BL90 : BL100 : End Enum
        <Category("Display")>
        Public Property BacklightBrightness As eDisplayDim
            Get
                Return CType(Data(eAdrDisp.D_Dimm), eDisplayDim)
            End Get
            Set(value As eDisplayDim)
                Data(eAdrDisp.D_Dimm) = value
            End Set
        End Property

        'Alarme
        <Category("DiffPressure")>
        Public Property AlarmDPEnable As Boolean
            Get
                ' Value 1 in A_Bits1. The six other alarm enable flags share this byte, and each
                ' setter touches only its own bit.
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.DiffPressureEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.DiffPressureEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.DiffPressureEnable))
                End If
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property AlarmHumiEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.HumiEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.HumiEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.HumiEnable))
                End If
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property AlarmTempEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.TempEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.TempEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.TempEnable))
                End If
            End Set
        End Property
        <Category("HC2Calc")>
        Public Property AlarmCalcEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.CalcEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.CalcEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.CalcEnable))
                End If
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmAnalogInEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.AnalogInEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.AnalogInEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.AnalogInEnable))
                End If
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmFlowEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.FlowEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.FlowEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.FlowEnable))
                End If
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmVFlowEnable As Boolean
            Get
                Return (Data(eAdrAlarm.A_Bits1) And Alarm1Bits.VFlowEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) Or Alarm1Bits.VFlowEnable
                Else
                    Data(eAdrAlarm.A_Bits1) = Data(eAdrAlarm.A_Bits1) And (Not CInt(Alarm1Bits.VFlowEnable))
                End If
            End Set
        End Property
        ''' <summary>
        ''' First of the five differential-pressure floats at &amp;H1A2. The high limit, hysteresis
        ''' and the two pre-alarm limits follow in four-byte steps up to &amp;H1B2. The setters do
        ''' not compare low against high.
        ''' </summary>
        <Category("DiffPressure")>
        Public Property AlarmDPLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_DiffPressLow, 4)
            End Set
        End Property
        <Category("DiffPressure")>
        Public Property AlarmDPHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_DiffPressHi, 4)
            End Set
        End Property
        <Category("DiffPressure")>
        Public Property AlarmDPHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_DiffPressHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_DiffPressHy, 4)
            End Set
        End Property
        <Category("DiffPressure")>
        Public Property PreAlarmDPLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreDiffPressLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreDiffPressLow, 4)
            End Set
        End Property
        <Category("DiffPressure")>
        Public Property PreAlarmDPHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreDiffPressHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreDiffPressHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Humidity group starts at &amp;H1B6 and uses the same five-float order.
        ''' </summary>
        <Category("HC2Humi")>
        Public Property AlarmHumiLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_HumiLow, 4)
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property AlarmHumiHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_HumiHi, 4)
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property AlarmHumiHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_HumiHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_HumiHy, 4)
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property PreAlarmHumiLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreHumiLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreHumiLow, 4)
            End Set
        End Property
        <Category("HC2Humi")>
        Public Property PreAlarmHumiHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreHumiHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreHumiHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Temperature group starts at &amp;H1CA.
        ''' </summary>
        <Category("HC2Temp")>
        Public Property AlarmTempLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_TempLow, 4)
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property AlarmTempHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_TempHi, 4)
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property AlarmTempHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_TempHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_TempHy, 4)
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property PreAlarmTempLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreTempLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreTempLow, 4)
            End Set
        End Property
        <Category("HC2Temp")>
        Public Property PreAlarmTempHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreTempHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreTempHi, 4)
            End Set
        End Property

        ''' <summary>
        ''' Calculation group starts at &amp;H1DE.
        ''' </summary>
        <Category("HC2Calc")>
        Public Property AlarmCalcLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_CalcLow, 4)
            End Set
        End Property
        <Category("HC2Calc")>
        Public Property AlarmCalcHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_CalcHi, 4)
            End Set
        End Property
        <Category("HC2Calc")>
        Public Property AlarmCalcHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_CalcHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_CalcHy, 4)
            End Set
        End Property
        <Category("HC2Calc")>
        Public Property PreAlarmCalcLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreCalcLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreCalcLow, 4)
            End Set
        End Property
        <Category("HC2Calc")>
        Public Property PreAlarmCalcHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreCalcHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreCalcHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Analog input group starts at &amp;H1F2.
        ''' </summary>
        <Category("Alarm")>
        Public Property AlarmAnalogInLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_AInLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_AInLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmAnalogInHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_AInHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_AInHi, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmAnalogInHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_AInHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_AInHy, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmAnalogInLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreAInLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreAInLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmAnalogInHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreAInHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreAInHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Flow group starts at &amp;H206.
        ''' </summary>
        <Category("Alarm")>
        Public Property AlarmFlowLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_FlowLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_FlowLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmFlowHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_FlowHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_FlowHi, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmFlowHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_FlowHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_FlowHy, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmFlowLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreFlowLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreFlowLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmFlowHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreFlowHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreFlowHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Volume flow group starts at &amp;H21A. Its last float at &amp;H22A ends where A_Reserve1
        ''' begins.
        ''' </summary>
        <Category("Alarm")>
        Public Property AlarmVFlowLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_VFlowLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_VFlowLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmVFlowHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_VFlowHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_VFlowHi, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property AlarmVFlowHy As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_VFlowHy)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_VFlowHy, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmVFlowLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreVFlowLow)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreVFlowLow, 4)
            End Set
        End Property
        <Category("Alarm")>
        Public Property PreAlarmVFlowHi As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAlarm.A_PreVFlowHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAlarm.A_PreVFlowHi, 4)
            End Set
        End Property
        ''' <summary>
        ''' Off = 0 through BothAlarm = 3, stored as one byte per quantity.
        ''' </summary>
        Public Enum eRelaisAlarmMode As Integer
            Off
            LowAlarm
            HighAlarm
            BothAlarm
        End Enum
        ''' <summary>
        ''' Byte at &amp;H240. The other relay source properties use the first byte of each
        ''' following 2-byte slot, up to &amp;H24C.
        ''' </summary>
        <Category("Relais")>
        Public Property RelaisDiffPressureAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcDp), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcDp) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisHumiAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcHumi), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcHumi) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisTempAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcTemp), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcTemp) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisCalcAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcCalc), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcCalc) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisAnalogInAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcAIn), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcAIn) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisFlowAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcFlow), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcFlow) = value
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisVFlowAlarm As eRelaisAlarmMode
            Get
                Return CType(Data(eAdrRelais.R_SrcVFlow), eRelaisAlarmMode)
            End Get
            Set(value As eRelaisAlarmMode)
                Data(eAdrRelais.R_SrcVFlow) = value
            End Set
        End Property
        ''' <summary>
        ''' Bit value 1 in R_OffFlags. RelaisOffAfterMaxTime uses bit value 2 in the same byte.
        ''' </summary>
        <Category("Relais")>
        Public Property RelaisOffEndOfAlarm As Boolean
            Get
                Return (Data(eAdrRelais.R_OffFlags) And RelaisOffBits.EndOfAlarm) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrRelais.R_OffFlags) = Data(eAdrRelais.R_OffFlags) Or RelaisOffBits.EndOfAlarm
                Else
                    Data(eAdrRelais.R_OffFlags) = Data(eAdrRelais.R_OffFlags) And (Not CInt(RelaisOffBits.EndOfAlarm))
                End If
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisOffAfterMaxTime As Boolean
            Get
                Return (Data(eAdrRelais.R_OffFlags) And RelaisOffBits.AfterMaxTime) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrRelais.R_OffFlags) = Data(eAdrRelais.R_OffFlags) Or RelaisOffBits.AfterMaxTime
                Else
                    Data(eAdrRelais.R_OffFlags) = Data(eAdrRelais.R_OffFlags) And (Not CInt(RelaisOffBits.AfterMaxTime))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H250 in host byte order. The timeout and mute delay use the same
        ''' encoding at &amp;H252 and &amp;H256.
        ''' </summary>
        <Category("Relais")>
        Public Property RelaisAlarmOnDelay As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrRelais.R_OnDelay)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrRelais.R_OnDelay, 2)
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisAlarmTimeout As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrRelais.R_AlarmTimeout)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrRelais.R_AlarmTimeout, 2)
            End Set
        End Property
        ''' <summary>
        ''' If(value, 1, 0) yields Integer 1 or 0, narrowed to the byte. Any non-zero byte reads
        ''' back as True.
        ''' </summary>
        <Category("Relais")>
        Public Property RelaisMute As Boolean
            Get
                Return Data(eAdrRelais.R_Mute) > 0
            End Get
            Set(value As Boolean)
                Data(eAdrRelais.R_Mute) = If(value, 1, 0)
            End Set
        End Property
        <Category("Relais")>
        Public Property RelaisMuteDelay As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrRelais.R_MuteDelay)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrRelais.R_MuteDelay, 2)
            End Set
        End Property

        ''' <summary>
        ''' Value 1 in A_Bits1 at &amp;H260.
        ''' </summary>
        <Category("AnalogIn")>
        Public Property AnalogInAutoUnit As Boolean
            Get
                Return (Data(eAdrAnalogIn.A_Bits1) And Analog1Bits.InputAutoUnit) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) Or Analog1Bits.InputAutoUnit
                Else
                    Data(eAdrAnalogIn.A_Bits1) = Data(eAdrAnalogIn.A_Bits1) And (Not CInt(Analog1Bits.InputAutoUnit))
                End If
            End Set
        End Property
        Public Enum eAnalogIn As Integer 'nur 0 oder 1 erlaubt
            Voltage
            Current
        End Enum
        ''' <summary>
        ''' One byte at &amp;H262. The setter passes on whatever value fits in a byte.
        ''' </summary>
        <Category("AnalogIn")>
        Public Property AnalogInType As eAnalogIn
            Get
                Return CType(Data(eAdrAnalogIn.A_AInSelect), eAnalogIn)
            End Get
            Set(value As eAnalogIn)
                Data(eAdrAnalogIn.A_AInSelect) = value
            End Set
        End Property
        ''' <summary>
        ''' 4-byte Single at &amp;H264. The high end of the range follows at &amp;H268.
        ''' </summary>
        <Category("AnalogIn")>
        Public Property AnalogInRangeLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAnalogIn.A_AInRangeLo)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAnalogIn.A_AInRangeLo, 4)
            End Set
        End Property
        <Category("AnalogIn")>
        Public Property AnalogInRangeHigh As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAnalogIn.A_AInRangeHigh)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAnalogIn.A_AInRangeHigh, 4)
            End Set
        End Property
        ''' <summary>
        ''' Scale floats at &amp;H26C and &amp;H270, separate from the range floats above.
        ''' </summary>
        <Category("AnalogIn")>
        Public Property AnalogInScaleLow As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAnalogIn.A_AInScaleLo)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAnalogIn.A_AInScaleLo, 4)
            End Set
        End Property
        <Category("AnalogIn")>
        Public Property AnalogInScaleHigh As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrAnalogIn.A_AInScaleHi)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrAnalogIn.A_AInScaleHi, 4)
            End Set
        End Property


        ''' <summary>
        ''' Value 1 in the Ethernet flag byte at &amp;H280.
        ''' </summary>
        <Category("Ethernet")>
        Public Property DHCP As Boolean
            Get
                Return (Data(eAdrEthernet.D_Bits1) And Ethernet1Bits.DHCPEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrEthernet.D_Bits1) = Data(eAdrEthernet.D_Bits1) Or Ethernet1Bits.DHCPEnable
                Else
                    Data(eAdrEthernet.D_Bits1) = Data(eAdrEthernet.D_Bits1) And (Not CInt(Ethernet1Bits.DHCPEnable))
                End If
            End Set
        End Property

        <Category("Ethernet")>
        Public Property IP As String
            Get
                Dim addressBytes(3) As Byte 'kp warum klappt das mit GetAddressBytes nicht?
                ' Copies the four octets into an array of their own, because the IPAddress
                ' constructor treats the whole array it receives as the address. For example, C0
                ' A8 01 01 reads as 192.168.1.1.
                Array.Copy(Data, eAdrEthernet.D_IP, addressBytes, 0, 4)
                Return New IPAddress(addressBytes).ToString
            End Get
            Set(value As String)
                ' TryParse overwrites the 0L address through its ByRef argument. Text that does
                ' not parse throws FormatException before Data changes. TryParse also accepts
                ' short forms, so "10.1" is stored as 10.0.0.1.
                Dim address As New IPAddress(0L)
                If Not IPAddress.TryParse(value, address) Then Throw New FormatException("Invalid IP")
                Dim b As Byte() = address.GetAddressBytes
                Array.Copy(b, 0, Data, eAdrEthernet.D_IP, 4)
            End Set
        End Property

        <XmlIgnore>
        Public Property DhcpIp As String 'schreibgeschützt
            Get
                ' Same encoding as IP, at D_DHCP_IP (&H286). XmlIgnore keeps it out of XML, so it
                ' comes from the constructor default, SetData or a direct assignment.
                Dim addressBytes(3) As Byte 'kp warum klappt das mit GetAddressBytes nicht?
                Array.Copy(Data, eAdrEthernet.D_DHCP_IP, addressBytes, 0, 4)
                Return New IPAddress(addressBytes).ToString
            End Get
            Set(value As String)
                Dim address As New IPAddress(0L)
                If Not IPAddress.TryParse(value, address) Then Throw New FormatException("Invalid IP")
                Dim b As Byte() = address.GetAddressBytes
                Array.Copy(b, 0, Data, eAdrEthernet.D_DHCP_IP, 4)
            End Set
        End Property

        ''' <summary>
        ''' WordSwap = 0 through NoChange = 3, stored as one byte at R_ModBusMode.
        ''' </summary>
        Public Enum eModbusMode As Integer
            WordSwap
            ByteSwap
            ByteWordSwap 'Byte und Word
            NoChange
        End Enum
        ''' <summary>
        ''' Two bytes at &amp;H2A0 in host byte order.
        ''' </summary>
        <Category("RS485")>
        Public Property RS485Address As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrRS485.R_Addr)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrRS485.R_Addr, 2)
            End Set
        End Property
        <Category("RS485")>
        Public Property ModbusMode As eModbusMode
            Get
                Return CType(Data(eAdrRS485.R_ModBusMode), eModbusMode)
            End Get
            Set(value As eModbusMode)
                Data(eAdrRS485.R_ModBusMode) = value
            End Set
        End Property
        <Category("Switches")>
        Public Property SwitchLockState As Boolean 'Schalter an Seitenverkleidung (eigentlich readonly)
            Get
                ' Any non-zero byte reads as True. The setter's IIf returns an Object that VB
                ' converts to Byte at run time.
                Return Data(eAdrSwitches.S_Lock) > 0
            End Get
            Set(value As Boolean)
                Data(eAdrSwitches.S_Lock) = IIf(value, 1, 0)
            End Set
        End Property
        ''' <summary>
        ''' Two bytes at &amp;H2B4.
        ''' </summary>
        <Category("Switches")>
        Public Property SwitchCode As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrSwitches.S_Code)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrSwitches.S_Code, 2)
            End Set
        End Property
        ''' <summary>
        ''' Four unsigned bytes at &amp;H2C2 in host byte order.
        ''' </summary>
        <Category("Valves")>
        Public Property ValvesZeroAdjustRepeatTime As UInt32
            Get
                Return BitConverter.ToUInt32(Data, eAdrValves.V_ZAdjRep)
            End Get
            Set(value As UInt32)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrValves.V_ZAdjRep, 4)
            End Set
        End Property
        ''' <summary>
        ''' Bit value 1 in F_Bits1 at &amp;H2D0. This is a different byte from the
        ''' FixValueFlowEnable bit in &amp;H100.
        ''' </summary>
        <Category("Flow")>
        Public Property FlowEnable As Boolean
            Get
                Return (Data(eAdrFlow.F_Bits1) And Flow1Bits.FlowEnable) > 0
            End Get
            Set(value As Boolean)
                If value Then
                    Data(eAdrFlow.F_Bits1) = Data(eAdrFlow.F_Bits1) Or Flow1Bits.FlowEnable
                Else
                    Data(eAdrFlow.F_Bits1) = Data(eAdrFlow.F_Bits1) And (Not CInt(Flow1Bits.FlowEnable))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Single at &amp;H2D2. FlowKLFact follows at &amp;H2D6.
        ''' </summary>
        <Category("Flow")>
        Public Property FlowArea As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFlow.F_Area)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFlow.F_Area, 4)
            End Set
        End Property
        <Category("Flow")>
        Public Property FlowKLFact As Single
            Get
                Return BitConverter.ToSingle(Data, eAdrFlow.F_KLFact)
            End Get
            Set(value As Single)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrFlow.F_KLFact, 4)
            End Set
        End Property
        ''' <summary>
        ''' Six bytes at &amp;H2F2, padded and trimmed like the descriptions, and kept out of XML.
        ''' </summary>
        <XmlIgnore>
        Public Property BluetoothName As String
            Get
                Return Encoding.UTF8.GetString(Data, eAdrBluetooth.Bt_Name, 6).Trim(Chr(0)).Trim
            End Get
            Set(value As String)
                value = value.PadRight(6)
                WriteFixedText(value, Data, eAdrBluetooth.Bt_Name, 6)
            End Set
        End Property

        ''' <summary>
        ''' Two bytes at &amp;H2F8 in host byte order, kept out of XML.
        ''' </summary>
        <XmlIgnore>
        Public Property BluetoothNumber As UInt16
            Get
                Return BitConverter.ToUInt16(Data, eAdrBluetooth.Bt_Nr)
            End Get
            Set(value As UInt16)
                Dim b = BitConverter.GetBytes(value)
                Array.Copy(b, 0, Data, eAdrBluetooth.Bt_Nr, 2)
            End Set
        End Property

        ''' <summary>
        ''' Built from Address and the array length. Address formats as 01024, and the length 1024
        ''' keeps all four digits despite the 000 pattern, giving ERD 0;01024;1024;.
        ''' </summary>
        <Browsable(False)>
        ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return $"ERD 0;{Address.ToString("00000")};{Data.Length.ToString("000")};"
            End Get
        End Property

        ''' <summary>
        ''' Expects decimal byte values separated by semicolons with a trailing semicolon. For
        ''' example, 12;0;255; splits into four parts, and the loop skips the empty last part to
        ''' fill Data(0) to Data(2). Bytes past the reply keep their old values.
        ''' </summary>
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                ' A string without any semicolon gives a single part, so the loop runs zero times
                ' and Data is unchanged.
                Dim reply As String() = DataString.Split(";")
                For n As Integer = 0 To reply.Length - 2
                    ' Byte.Parse throws on non-numeric text or values above 255, and more than
                    ' 1024 values run past index 1023. In either case the bytes already written
                    ' stay, and the exception goes to Communication.ExceptionHandling instead of
                    ' the caller.
                    Data(n) = Byte.Parse(reply(n))
                Next
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Returns one entry more than there are blocks. With 1024 bytes that is 32 blocks, so
        ''' indices 0 to 31 hold EWR and index 32 holds TST. Each entry pairs with the GetData entry
        ''' at the same index.
        ''' </summary>
        <Browsable(False)>
        ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                'Jedes Array darf maximal 32 Byte lang sein
                Dim AnzArray As Integer = Math.Ceiling(Data.Length / 32)
                ' VB array bounds are upper indices, so WriteCommands(AnzArray) has AnzArray + 1
                ' elements, and the last one is for TST.
                Dim WriteCommands(AnzArray) As String
                For n1 As Integer = 0 To AnzArray - 1
                    WriteCommands(n1) = "EWR"
                Next
                WriteCommands(AnzArray) = "TST"
                Return WriteCommands
            End Get
        End Property

        ''' <summary>
        ''' Each block string starts with 0; and its device address, Address + n * 32 in five
        ''' digits: block 1 gives 01056 and block 31 gives 02016. Its bytes follow as three-digit
        ''' decimals, so a byte of 7 is written as 007;.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            ' Anz. der Write-Kommandos (in Blöcken á 32 Byte)
            Dim AnzArray As Integer = Math.Ceiling(Data.Length / 32)
            '+1 wg. Kommando TST
            Dim ReturnValue(AnzArray) As String
            ' The loop covers only the data blocks. After it, the extra last slot gets 1;0;0;, the
            ' arguments for the TST entry of WriteCommand.
            For n1 As Integer = 0 To AnzArray - 1
                'jacke alle Bytes je Block (32 B)
                ReturnValue(n1) = $"0;{Address + (n1 * 32):00000};"
                For n2 As Integer = 0 To 32 - 1
                    ' Stops at the end of Data when the last block is short. With 1024 bytes every
                    ' block is full, so this never triggers.
                    If (n1 * 32) + n2 >= Data.Length Then Exit For
                    ReturnValue(n1) &= $"{Data((n1 * 32) + n2):000};"
                Next
            Next
            'Test Kommando
            ReturnValue(AnzArray) = "1;0;0;"
            Return ReturnValue
        End Function

        'Vererbung Factory Ethernet / Nicht-Ethernet
        Public Function GetHiddenProperties(factoryObject As IReadProperty) As String Implements IHiddenProperties.GetHiddenProperties
            ' Converts the argument to DeviceMFG without a type check, so passing any other
            ' IReadProperty implementation throws InvalidCastException here.
            Dim factory As DeviceMFG = factoryObject
            Dim hProps As New Text.StringBuilder
            ' The DAC checks fall through. A count of 1 hides Output3 and Output2, and a count of
            ' 0 hides all three.
            If factory.DACCount < 3 Then hProps.Append("Output3,")
            If factory.DACCount < 2 Then hProps.Append("Output2,")
            If factory.DACCount < 1 Then hProps.Append("Output1,")
            ' The result is a comma-separated list of category and property names with a trailing
            ' comma, or an empty string when every feature is present.
            If Not factory.DiffPressureEnable Then hProps.Append("DiffPressure,DescriptionPressure,")
            If Not factory.EthernetEnable Then hProps.Append("Ethernet,")
            ' This entry has spaces after its commas, so a consumer that splits on commas gets "
            ' HC2Humi" and " HC2Calc" unless it trims.
            If Not factory.HC2Enable Then hProps.Append("HC2Probe, HC2Humi, HC2Calc,DescriptionHC2,")
            If Not factory.Pt100Enable Then hProps.Append("PT100,DescriptionPT100,")
            ' HC2Temp is hidden only when both flags are False. VB's And on Booleans evaluates
            ' both sides.
            If Not factory.HC2Enable And Not factory.Pt100Enable Then hProps.Append("HC2Temp,")
            If Not factory.BluetoothEnable Then hProps.Append("Bluetooth,")
            If Not factory.RS485Enable Then hProps.Append("RS485,")

            Return hProps.ToString
        End Function

    End Class
End Namespace
