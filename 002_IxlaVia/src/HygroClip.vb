' Models blocks of a measuring device's memory as nested classes. Each class holds raw bytes, or
' reply fields, and exposes typed properties that decode and encode set offsets within them.
' Reading runs through ReadCommand, which builds a request such as "ERD 0;address;length;", and
' SetData, which turns the semicolon-separated decimal reply back into bytes. Writing runs through
' WriteCommand and GetData, whose arrays have equal length in each class, so every command name
' pairs with the parameter string at the same index. Classes implementing ILimitedReadLength split
' a read into parts: InitReadCommands fills ReadCommands, and each part's reply goes to SetData
' with its part index. DeviceLogFile decodes its entries with the status, mode, size, start time
' and interval held in its DeviceLogSettings, so those settings must be read first.
Imports System.ComponentModel

''' <summary>
''' The outer class has no members of its own. It only groups the nested block classes, so other
''' code refers to them through its name.
''' </summary>
Public Class HygroClip

    ''' <summary>
    ''' Holds up to 100 acquired points as three parallel arrays (raw, adjusted and temperature
    ''' values), of which the first Count entries are valid. Reads fetch one array at a time, chosen
    ''' by ReadMode, either in one request or in parts. Writes send either the count alone or the
    ''' count plus all three arrays, chosen by WriteMode.
    ''' </summary>
    <Description("AquiredPoints")>
    Public Class AquiredPoints
        Implements IWriteProperty
        Implements IReadProperty
        Implements ILimitedReadLength

        ''' <summary>
        ''' Selects which array ReadCommand requests and SetData fills. The three arrays sit at
        ''' device addresses 678, 878 and 1078. These are 200 bytes apart, which is room for 100
        ''' two-byte values each.
        ''' </summary>
        Public Enum eReadMode
            RawValues = 0
            AdjValues = 1
            TempValues = 2
        End Enum

        ''' <summary>
        ''' All sends the count and the full arrays. CountOnly sends just the count at address 1282,
        ''' as one string paired with one EWR command.
        ''' </summary>
        Public Enum eWriteMode
            All = 0
            CountOnly = 1
        End Enum

        ''' <summary>
        ''' Each array has exactly 100 slots, and GetData walks indices 0 to 99, so anything
        ''' assigned through the array properties must also have 100 elements. Raw and temperature
        ''' values are signed two-byte values; adjusted values are unsigned.
        ''' </summary>
        Private m_RawValues(99) As Short
        Private m_AdjValues(99) As UShort
        Private m_TempValues(99) As Short
        ''' <summary>
        ''' Number of valid points. It sets the read length (two bytes per point), how many values
        ''' SetData decodes and how many write windows GetData emits. It must stay between 0 and 100
        ''' to fit the arrays and the 25-entry result of GetData.
        ''' </summary>
        Private m_Count As Integer
        Private m_ReadMode As eReadMode
        Private m_WriteMode As eWriteMode
        ''' <summary>
        ''' Byte offset of each read part from the start address, filled by InitReadCommands in the
        ''' same order as ReadCommands. SetData looks up its partIndex here, so InitReadCommands has
        ''' to run before any partial reply is decoded.
        ''' </summary>
        Private _PartOffset As List(Of Integer)

#Region "Properties"
        ''' <summary>
        ''' The getters hand out the arrays themselves, not copies. Changes made through a returned
        ''' array therefore show up directly in the next GetData.
        ''' </summary>
        Public Property RawValues() As Short()
            Get
                Return m_RawValues
            End Get
            Set(ByVal value As Short())
                m_RawValues = value
            End Set
        End Property

        Public Property AdjValues() As UShort()
            Get
                Return m_AdjValues
            End Get
            Set(ByVal value As UShort())
                m_AdjValues = value
            End Set
        End Property

        Public Property TempValues() As Short()
            Get
                Return m_TempValues
            End Get
            Set(ByVal value As Short())
                m_TempValues = value
            End Set
        End Property

        Public Property Count() As Integer
            Get
                Return m_Count
            End Get
            Set(ByVal value As Integer)
                m_Count = value
            End Set
        End Property

        Public Property ReadMode() As eReadMode
            Get
                Return m_ReadMode
            End Get
            Set(ByVal value As eReadMode)
                m_ReadMode = value
            End Set
        End Property

        Public Property WriteMode() As eWriteMode
            Get
                Return m_WriteMode
            End Get
            Set(ByVal value As eWriteMode)
                m_WriteMode = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Removes one point by moving every later point down one slot in all three arrays
        ''' together, so a point's raw, adjusted and temperature values stay at the same index.
        ''' Example: with Count 5 and Index 1, slots 2, 3 and 4 move to 1, 2 and 3, and Count
        ''' becomes 4.
        ''' </summary>
        Public Sub DeletePoint(ByVal Index As Integer)
            Dim i As Integer

            For i = Index To m_Count - 2
                m_TempValues(i) = m_TempValues(i + 1)
                m_AdjValues(i) = m_AdjValues(i + 1)
                m_RawValues(i) = m_RawValues(i + 1)
            Next

            ' The old last slot is not cleared, so it still holds a copy of the moved point. Only
            ' Count marks it as outside the valid range.
            m_Count -= 1
        End Sub

#Region "ICommandSet"
        ''' <summary>
        ''' Builds the write parameter strings, each of the form "0;address;byte;byte;...;" with
        ''' every byte as a three-digit decimal. The first string carries the count. In All mode it
        ''' is followed by three strings per 25-byte window, one for each array section.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim i, c, Adr As Integer
            Dim Points As Single

            ' Count-only writes go out as a single string, matching the single EWR that
            ' WriteCommand returns in this mode.
            If WriteMode = eWriteMode.CountOnly Then
                Dim Retval(0) As String

                ' The count goes out as one decimal value at address 1282, not as two bytes, so it
                ' is formatted without padding.
                Retval(0) = "0;1282;" & Format(m_Count, "0") & ";"

                Return Retval
            Else
                Dim Retval(24) As String
                ' Serialises all 100 slots, not just the first Count, into three 200-byte sections
                ' in the same order as the device sections at 678, 878 and 1078. A buffer offset
                ' within a section plus that section's base address therefore gives the device
                ' address.
                Dim Buffer(599) As Byte
                Dim Arr() As Byte

                Retval(0) = "0;1282;" & Format(m_Count, "0") & ";"

                For i = 0 To 99
                    ' BitConverter produces bytes in the platform's byte order, the same order
                    ' SetData reads back with ToInt16 and ToUInt16. A read followed by a write
                    ' therefore returns the same bytes.
                    Arr = BitConverter.GetBytes(m_RawValues(i))
                    Buffer(i * 2) = Arr(0)
                    Buffer(i * 2 + 1) = Arr(1)

                    Arr = BitConverter.GetBytes(m_AdjValues(i))
                    Buffer(200 + i * 2) = Arr(0)
                    Buffer(201 + i * 2) = Arr(1)

                    Arr = BitConverter.GetBytes(m_TempValues(i))
                    Buffer(400 + i * 2) = Arr(0)
                    Buffer(401 + i * 2) = Arr(1)
                Next

                ' Adr tracks the raw section's address for the current window. The adjusted and
                ' temperature strings use the same window at Adr plus 200 and plus 400.
                Adr = 678
                c = 1
                Dim Offset As Integer = 0

                ' Each pass writes the same 25-byte window of all three sections and then advances
                ' by 25 bytes. A window covers 12.5 two-byte points, which is why Points grows by
                ' 12.5, and the loop ends once Points reaches Count. Example: Count 30 gives
                ' passes ending at 12.5, 25 and 37.5. So c ends at 10, and the result holds the
                ' count string plus nine window strings covering bytes 0 to 74 of each section.
                Do
                    Retval(c) = "0;" & Format(Adr, "0000") & ";"
                    Retval(c + 1) = "0;" & Format(Adr + 200, "0000") & ";"
                    Retval(c + 2) = "0;" & Format(Adr + 400, "0000") & ";"

                    ' A window holds 25 bytes even when fewer are needed, so the last window may
                    ' also carry slots past Count.
                    For i = 0 To 24
                        Retval(c) = Retval(c) & Format(Buffer(i + Offset), "000") & ";"
                        Retval(c + 1) = Retval(c + 1) & Format(Buffer(i + 200 + Offset), "000") & ";"
                        Retval(c + 2) = Retval(c + 2) & Format(Buffer(i + 400 + Offset), "000") & ";"
                    Next

                    Adr += 25
                    c += 3
                    Points += 12.5
                    Offset += 25
                Loop While Points < m_Count

                ' Cuts the array down to the strings actually filled. With Count 100 the loop runs
                ' eight times, c ends at 25 and all 25 entries are used, which is why Count must
                ' not exceed 100. With Count 0 the Do loop still runs once, giving four strings.
                ReDim Preserve Retval(c - 1)

                Return Retval
            End If
        End Function

        ''' <summary>
        ''' Returns one EWR per GetData string, counted with the same loop so the two arrays line up
        ''' by index. Changing the window size or loop condition in one of them needs the same
        ''' change in the other.
        ''' </summary>
        Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
            Get
                Dim i, c As Integer
                Dim Points As Single

                If WriteMode = eWriteMode.CountOnly Then
                    Dim Retval(0) As String

                    Retval(0) = "EWR"

                    Return Retval
                Else
                    Dim Retval(24) As String

                    ' Starts at 1 for the count string and adds 3 per 12.5 points, exactly as
                    ' GetData does. Example: Count 30 gives c = 10 and ten EWR commands for
                    ' GetData's ten strings.
                    c = 1
                    Do
                        c += 3
                        Points += 12.5
                    Loop While Points < m_Count

                    ReDim Preserve Retval(c - 1)

                    For i = 0 To c - 1
                        Retval(i) = "EWR"
                    Next

                    Return Retval
                End If
            End Get
        End Property

        ''' <summary>
        ''' Requests Count times two bytes from the base of the selected section. Example: Count 30
        ''' in AdjValues mode gives "ERD 0;878;060;". The length is padded to three digits, so Count
        ''' 0 yields "000".
        ''' </summary>
        Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
            Get
                Dim Retval As String

                If ReadMode = eReadMode.RawValues Then Retval = "ERD 0;678;" & Format(m_Count * 2, "000") & ";"
                If ReadMode = eReadMode.AdjValues Then Retval = "ERD 0;878;" & Format(m_Count * 2, "000") & ";"
                If ReadMode = eReadMode.TempValues Then Retval = "ERD 0;1078;" & Format(m_Count * 2, "000") & ";"

                Return Retval
            End Get
        End Property

        ''' <summary>
        ''' Holds the part requests built by InitReadCommands. It is hidden from property grids
        ''' because it is not a device value.
        ''' </summary>
        <Browsable(False)>
        Public Property ReadCommands As List(Of String) Implements ILimitedReadLength.ReadCommands

        ''' <summary>
        ''' Splits the single read of ReadCommand into parts no longer than the reply limit allows.
        ''' It parses the start address and byte count back out of ReadCommand, so ReadMode and
        ''' Count must be set before it is called. Parts(0) is "ERD 0", Parts(1) the address and
        ''' Parts(2) the length.
        ''' </summary>
        Public Sub InitReadCommands(ByVal maxReadLength As Integer) Implements ILimitedReadLength.InitReadCommands
            Dim Parts() As String = ReadCommand.Split(";"c)
            Dim StartAddress As Integer = Integer.Parse(Parts(1))
            Dim Address As Integer = StartAddress
            Dim Remaining As Integer = Integer.Parse(Parts(2))

            ' Turns the reply character limit into bytes per part. It reserves 10 characters and
            ' counts 4 per byte, rounded down to whole points of 2 bytes. Example: 130 gives 30
            ' bytes, so Count 30 (60 bytes from 678) becomes parts at 678 and 708 with offsets 0
            ' and 30. The limit must be at least 18 so that each part holds at least one point.
            maxReadLength = Math.Floor((maxReadLength - 10) / 8) * 2

            ' Both lists are replaced on each call, so parts from an earlier Count or ReadMode are
            ' never mixed in.
            ReadCommands = New List(Of String)
            _PartOffset = New List(Of Integer)

            ' Every part except the last has the full computed length; the last takes whatever
            ' remains. With Count 0, Remaining is 0 and no parts are created.
            Do While Remaining > 0
                Dim PartLength As Integer = Math.Min(maxReadLength, Remaining)

                ReadCommands.Add("ERD 0;" & Address.ToString("D3") & ";" & PartLength.ToString("D3") & ";")
                ' The recorded offset is relative to the section start, so SetData can place a
                ' part's points without knowing which section it came from.
                _PartOffset.Add(Address - StartAddress)

                Address += maxReadLength
                ' Tracing the example above: Remaining goes from 60 to 30 after the part at 678,
                ' then to 0 after the part at 708, and the loop stops.
                Remaining -= maxReadLength
            Loop
        End Sub

        Public Sub SetData(ByRef dataString As String, ByVal partIndex As Integer) Implements ILimitedReadLength.SetData
            Dim iStr() As String
            Dim Rawdata(199) As Byte

            Try
                ' RemoveEmptyEntries drops the empty piece after the final semicolon, so
                ' iStr.Length equals the number of byte values received.
                iStr = dataString.Split(";", StringSplitOptions.RemoveEmptyEntries)
                Dim i, Offset As Integer

                ' Copies at most Count times two bytes, and at most 200, the size of Rawdata. Each
                ' token is converted implicitly from text to a byte.
                For i = 0 To Math.Min(iStr.Length - 1, m_Count * 2 - 1)
                    Rawdata(i) = iStr(i)
                Next

                ' The offset is in bytes from the section start, so halving it gives the first
                ' point index: a part at offset 30 fills points from 15 onward.
                Offset = _PartOffset(partIndex)

                If ReadMode = eReadMode.RawValues Then
                    ' Writes the points received in this part, starting at the part's first
                    ' point. The same holds for the two branches below.
                    For i = 0 To Math.Min(iStr.Length \ 2, m_Count) - 1
                        ' The / operator yields a Double, which is converted to an index. Offsets
                        ' are multiples of the even part length, so the half is a whole number.
                        m_RawValues(i + Offset / 2) = BitConverter.ToInt16(Rawdata, i * 2)
                    Next
                ElseIf ReadMode = eReadMode.AdjValues Then
                    For i = 0 To Math.Min(iStr.Length \ 2, m_Count) - 1
                        m_AdjValues(i + Offset / 2) = BitConverter.ToUInt16(Rawdata, i * 2)
                    Next
                ElseIf ReadMode = eReadMode.TempValues Then
                    For i = 0 To Math.Min(iStr.Length \ 2, m_Count) - 1
                        m_TempValues(i + Offset / 2) = BitConverter.ToInt16(Rawdata, i * 2)
                    Next
                End If
            Catch ex As Exception
                ' Any conversion or index error is passed to Communication.ExceptionHandling and
                ' not rethrown. Points decoded before the error stay in the array.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Decodes a reply that holds the whole section requested by ReadCommand in one piece,
        ''' starting at point 0.
        ''' </summary>
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Dim i As Integer
            Dim Rawdata(199) As Byte
            ' This split keeps the empty piece after the final semicolon, which is why the copy
            ' loop stops one element before the end. It copies at most 200 bytes.
            Dim iStr() As String = DataString.Split(";")

            For i = 0 To Math.Min(iStr.Length - 2, 199)
                Rawdata(i) = iStr(i)
            Next

            If ReadMode = eReadMode.RawValues Then
                ' Decodes Count points however many bytes arrived. Rawdata starts zeroed, so
                ' points beyond a short reply are set to 0.
                For i = 0 To m_Count - 1
                    m_RawValues(i) = BitConverter.ToInt16(Rawdata, i * 2)
                Next
            ElseIf ReadMode = eReadMode.AdjValues Then
                For i = 0 To m_Count - 1
                    m_AdjValues(i) = BitConverter.ToUInt16(Rawdata, i * 2)
                Next
            ElseIf ReadMode = eReadMode.TempValues Then
                For i = 0 To m_Count - 1
                    m_TempValues(i) = BitConverter.ToInt16(Rawdata, i * 2)
                Next
            End If
        End Sub
#End Region

        ''' <summary>
        ''' The arrays come from the field declarations. Count starts at 0, and both modes start at
        ''' their first members, RawValues and All.
        ''' </summary>
        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the 52-byte block at device address 0. Flag, key, text, date and numeric properties
    ''' read and write offsets of Data named by eAdr. WriteMode decides which byte ranges GetData
    ''' sends.
    ''' </summary>
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    <Description("MFG")>
    Public Class DeviceMFG
        Implements IReadProperty
        Implements IWriteProperty

        ''' <summary>
        ''' Starts as WRITE_FILE_RELEVANT, the enum's first member, until a complete read through
        ''' SetData switches it to WRITE_ALL.
        ''' </summary>
        Private m_WriteMode As eWriteMode
        Private m_FileVersion As String

        ''' <summary>
        ''' Byte offsets within Data; the gaps give the field widths. MFG_SerialNr spans 9 to 18,
        ''' MFG_ProdDate 19 to 22 and MFG_Name 27 to 38. Each ADC factor takes two bytes,
        ''' MFG_Reserve2 spans 45 to 49, and MFG_Reserve3 is the last byte, 51.
        ''' </summary>
        Public Enum eAdr
            MFG_Bits1 = 0
            MFG_Bits2 = 1
            MFG_Bits3 = 2
            MFG_Bits4 = 3
            MFG_ID = 4
            MFG_Key1 = 5
            MFG_Key2 = 6
            MFG_Key3 = 7
            MFG_Key4 = 8
            MFG_SerialNr = 9
            MFG_ProdDate = 19
            MFG_ProdID = 23
            MFG_HWVersion = 24
            MFG_BaudrateDivider = 25
            MFG_DewPointSmoothing = 26
            MFG_Name = 27
            MFG_ADC1 = 39
            MFG_ADC2 = 41
            MFG_Quartz2MHz = 43
            MFG_SensorHub = 44
            MFG_Reserve2 = 45
            MFG_DeviceID = 50
            MFG_Reserve3 = 51
        End Enum

        ''' <summary>
        ''' Values stored in the four key bytes. The getters cast the byte without checking, so a
        ''' byte outside 0 to 4 shows up as a plain number.
        ''' </summary>
        Public Enum eKey
            NONE = 0
            MENU = 1
            UP = 2
            DOWN = 3
            ENTER = 4
        End Enum

        ''' <summary>
        ''' WRITE_FILE_RELEVANT sends three ranges, WRITE_ALL the whole block in two strings and
        ''' WRITE_SERIALNUMBER only the ten serial bytes. WriteCommand sizes its array to match each
        ''' case.
        ''' </summary>
        Public Enum eWriteMode
            WRITE_FILE_RELEVANT
            WRITE_ALL
            WRITE_SERIALNUMBER
        End Enum

        ''' <summary>
        ''' The block covers addresses 0 to 51, and DeviceProperties starts at 52, directly after
        ''' it.
        ''' </summary>
        Protected Const ADDRESS As Integer = 0
        Protected Const LENGTH As Integer = 52
        ''' <summary>
        ''' Allocated here with all 52 bytes, so properties work before any read. SetData overwrites
        ''' it in place.
        ''' </summary>
        Protected Data(LENGTH - 1) As Byte

#Region "Properties/Write-Properties"
        ''' <summary>
        ''' Excluded from XML serialization, so a restored object starts in WRITE_FILE_RELEVANT
        ''' whatever mode it was saved in.
        ''' </summary>
        <Category("Write-Settings")>
        <Xml.Serialization.XmlIgnore()>
        Public Property WriteMode As eWriteMode
            Get
                Return m_WriteMode
            End Get
            Set(value As eWriteMode)
                m_WriteMode = value
            End Set
        End Property
#End Region

#Region "Properties/Bits"
        ''' <summary>
        ''' Each flag property works on one bit of one MFG_Bits byte. The getter tests the mask; the
        ''' setter ORs the mask in or ANDs with its complement, so the other seven bits are kept.
        ''' This one is bit 0x01 of MFG_Bits1.
        ''' </summary>
        <Category("MFG-Bits")>
        Property FixedValues() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And 1) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or 1
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HFE
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property RS485() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And 2) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or 2
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HFD
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property HighVoltageVCC() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And 4) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or 4
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HFB
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property BatteryMeasure() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And 8) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or 8
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HF7
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property IgnoreLanguage() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And &H10) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H10
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HEF
                End If
            End Set
        End Property

        ''' <summary>
        ''' Bit 0x20 of MFG_Bits1 has no property here. Setting the neighbouring flags leaves it as
        ''' read from the device.
        ''' </summary>
        <Category("MFG-Bits")>
        Property LCD() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And &H40) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H40
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &HBF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Backlight() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits1) And &H80) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) Or &H80
                Else
                    Data(eAdr.MFG_Bits1) = Data(eAdr.MFG_Bits1) And &H7F
                End If
            End Set
        End Property

        ''' <summary>
        ''' The MFG_Bits2 flags use bits 0x01 to 0x20 and 0x80. Bit 0x40 is not mapped and passes
        ''' through unchanged.
        ''' </summary>
        <Category("MFG-Bits")>
        Property AnalogOut1() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And 1) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or 1
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HFE
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AnalogOut2() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And 2) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or 2
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HFD
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Relais1() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And 4) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or 4
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HFB
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Relais2() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And 8) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or 8
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HF7
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AnalogRefValue1() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And &H10) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H10
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HEF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AnalogRefValue2() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And &H20) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H20
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &HDF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AwUnit() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits2) And &H80) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) Or &H80
                Else
                    Data(eAdr.MFG_Bits2) = Data(eAdr.MFG_Bits2) And &H7F
                End If
            End Set
        End Property

        ''' <summary>
        ''' MFG_Bits3 has all eight bits mapped, from 0x01 for AdjustTemp up to 0x80 for Guarding.
        ''' </summary>
        <Category("MFG-Bits")>
        Property AdjustTemp() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And 1) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or 1
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HFE
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AdjustHumiSingle() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And 2) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or 2
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HFD
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property AdjustHumiMultiple() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And 4) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or 4
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HFB
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property PT1000() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And 8) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or 8
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HF7
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property TempHighRange() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And &H10) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or &H10
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HEF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property TempMeasure() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And &H20) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or &H20
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HDF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property HumiMeasure() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And &H40) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or &H40
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &HBF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Guarding() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits3) And &H80) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) Or &H80
                Else
                    Data(eAdr.MFG_Bits3) = Data(eAdr.MFG_Bits3) And &H7F
                End If
            End Set
        End Property

        ''' <summary>
        ''' MFG_Bits4 maps bits 0x01, 0x02, 0x10, 0x40 and 0x80. Bits 0x04, 0x08 and 0x20 are not
        ''' exposed and keep their read value.
        ''' </summary>
        <Category("MFG-Bits")>
        Property Keys() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits4) And 1) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) Or 1
                Else
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) And &HFE
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property DisplayUpsideDown() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits4) And 2) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) Or 2
                Else
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) And &HFD
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property LoggingInternal() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits4) And &H10) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) Or &H10
                Else
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) And &HEF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Simulator() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits4) And &H40) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) Or &H40
                Else
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) And &HBF
                End If
            End Set
        End Property

        <Category("MFG-Bits")>
        Property SensorQualityDisable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(eAdr.MFG_Bits4) And &H80) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) Or &H80
                Else
                    Data(eAdr.MFG_Bits4) = Data(eAdr.MFG_Bits4) And &H7F
                End If
            End Set
        End Property
#End Region

#Region "Properties/MFG"
        ''' <summary>
        ''' One byte at offset 4, shown as a character through Chr and stored back through Asc.
        ''' </summary>
        <Category("MFG")>
        Property IDChar() As Char
            Get
                Return Chr(Data(eAdr.MFG_ID))
            End Get
            Set(ByVal Value As Char)
                Data(eAdr.MFG_ID) = Asc(Value)
            End Set
        End Property

        ''' <summary>
        ''' Each key property holds one byte, passed through as an eKey value without range checks
        ''' in either direction.
        ''' </summary>
        <Category("MFG")>
        Property KeyP30() As eKey
            Get
                Return Data(eAdr.MFG_Key1)
            End Get
            Set(ByVal Value As eKey)
                Data(eAdr.MFG_Key1) = Value
            End Set
        End Property

        <Category("MFG")>
        Property KeyP31() As eKey
            Get
                Return Data(eAdr.MFG_Key2)
            End Get
            Set(ByVal Value As eKey)
                Data(eAdr.MFG_Key2) = Value
            End Set
        End Property

        <Category("MFG")>
        Property KeyP30P31() As eKey
            Get
                Return Data(eAdr.MFG_Key3)
            End Get
            Set(ByVal Value As eKey)
                Data(eAdr.MFG_Key3) = Value
            End Set
        End Property

        <Category("MFG")>
        Property KeyP32() As eKey
            Get
                Return Data(eAdr.MFG_Key4)
            End Get
            Set(ByVal Value As eKey)
                Data(eAdr.MFG_Key4) = Value
            End Set
        End Property


        ''' <summary>
        ''' Ten ASCII bytes at offsets 9 to 18, the same range that WRITE_SERIALNUMBER sends. The
        ''' getter trims spaces only, so leading zeros stay.
        ''' </summary>
        <Category("MFG")>
        Property SerialNumber() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, 9, 10).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                ' Pads on the left with zeros to ten characters: "4711" becomes "0000004711".
                ' Longer input is cut to its first ten characters by the GetBytes call, and
                ' ASCIIEncoding turns characters outside ASCII into "?".
                Value = Value.PadLeft(10, "0")
                Enc.GetBytes(Value, 0, 10, Data, 9)
            End Set
        End Property

        ''' <summary>
        ''' Four bytes at MFG_ProdDate hold whole seconds since the epoch built in both accessors.
        ''' The two accessors must use the same epoch for a value to come back unchanged.
        ''' </summary>
        <Category("MFG")>
        Property ProdDate() As Date
            Get
                Dim Sec As UInteger = BitConverter.ToUInt32(Data, eAdr.MFG_ProdDate)

                Return New Date(2007, 1, 1, 0, 0, 0).AddSeconds(Sec)
            End Get
            Set(ByVal Value As Date)
                ' DateDiff returns a Long. A date before the epoch gives a negative count, which a
                ' UInteger cannot hold, so the assignment raises an overflow.
                Dim Sec As UInteger = DateDiff(DateInterval.Second, New Date(2007, 1, 1, 0, 0, 0), Value)
                Dim SecArr() As Byte = BitConverter.GetBytes(Sec)

                Data(eAdr.MFG_ProdDate) = SecArr(0)
                Data(eAdr.MFG_ProdDate + 1) = SecArr(1)
                Data(eAdr.MFG_ProdDate + 2) = SecArr(2)
                Data(eAdr.MFG_ProdDate + 3) = SecArr(3)
            End Set
        End Property

        <Category("MFG")>
        ReadOnly Property ProdIDString() As String
            Get
                ' Joins ProdID and the production seconds padded to ten digits. For example,
                ' ProdID 3 and a date 86400 seconds after the epoch give "3-0000086400".
                Return CStr(ProdID) & "-" & DateDiff(DateInterval.Second, New Date(2007, 1, 1, 0, 0, 0), ProdDate).ToString("0000000000")
            End Get
        End Property

        <Category("MFG")>
        Property ProdID() As Byte
            Get
                Return Data(eAdr.MFG_ProdID)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.MFG_ProdID) = Value
            End Set
        End Property

        <Category("MFG")>
        Property DewPointSmoothing() As Byte
            Get
                Return Data(eAdr.MFG_DewPointSmoothing)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.MFG_DewPointSmoothing) = Value
            End Set
        End Property


        <Category("MFG")>
        Property HWVersion() As Byte
            Get
                Return Data(eAdr.MFG_HWVersion)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.MFG_HWVersion) = Value
            End Set
        End Property

        <Category("MFG")>
        Property BaudrateDivider() As Byte
            Get
                Return Data(eAdr.MFG_BaudrateDivider)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.MFG_BaudrateDivider) = Value
            End Set
        End Property

        <Category("MFG")>
        Property DeviceName() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, 27, 12).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(12)
                Enc.GetBytes(Value, 0, 12, Data, 27)
            End Set
        End Property

        <Category("MFG")>
        Property ADCFactor1() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.MFG_ADC1)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.MFG_ADC1) = tmp(0)
                Data(eAdr.MFG_ADC1 + 1) = tmp(1)
            End Set
        End Property

        <Category("MFG")>
        Property ADCFactor2() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.MFG_ADC2)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.MFG_ADC2) = tmp(0)
                Data(eAdr.MFG_ADC2 + 1) = tmp(1)
            End Set
        End Property

        <Category("MFG-Bits")>
        Property Quartz2MHz() As Boolean
            Get
                Dim Retval As Boolean

                ' Reads as true only when the byte equals this one marker value; any other byte,
                ' including 0 or 0xFF, reads as false. The setter writes the marker or 0.
                If Data(eAdr.MFG_Quartz2MHz) = &HA5 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.MFG_Quartz2MHz) = &HA5
                Else
                    Data(eAdr.MFG_Quartz2MHz) = 0
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored as one byte in steps of 1/20, so 2.5 is stored as 50.
        ''' </summary>
        <Category("MFG")>
        Property SensorHub() As Single
            Get
                Return Data(eAdr.MFG_SensorHub) / 20.0
            End Get
            Set(ByVal Value As Single)
                ' The sign is dropped, so -2.5 is stored the same as 2.5.
                Value = Math.Abs(Value)

                ' The cap at 255 keeps CByte from overflowing: 20 becomes 400, is capped to 255
                ' and reads back as 12.75.
                Data(eAdr.MFG_SensorHub) = CByte(Math.Min(Value * 20.0F, 255.0F))
            End Set
        End Property

        <Category("MFG")>
        Property DeviceID() As Byte
            Get
                Return Data(eAdr.MFG_DeviceID)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.MFG_DeviceID) = Value
            End Set
        End Property
#End Region

#Region "Properties/_Files"
        ''' <summary>
        ''' Kept only in this object. It is not part of Data, so reads and writes never touch it.
        ''' </summary>
        <Category("Version")>
        Public Property FileVersion As String
            Get
                Return m_FileVersion
            End Get
            Set(value As String)
                m_FileVersion = value
            End Set
        End Property

#End Region

#Region "ICommandSet"
        ''' <summary>
        ''' Requests the whole block in one request: "ERD 0;000;052;".
        ''' </summary>
        Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
            Get
                Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
            End Get
        End Property

        ''' <summary>
        ''' Returns one EWR per GetData string: three for WRITE_FILE_RELEVANT, two for WRITE_ALL and
        ''' one for WRITE_SERIALNUMBER.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim Retval(2) As String
                Dim i As Integer

                ' The initial three entries serve WRITE_FILE_RELEVANT; the other two modes shrink
                ' the array.
                If m_WriteMode = eWriteMode.WRITE_ALL Then ReDim Retval(1)
                If m_WriteMode = eWriteMode.WRITE_SERIALNUMBER Then ReDim Retval(0)

                For i = 0 To Retval.Length - 1
                    Retval(i) = "EWR"
                Next

                Return Retval
            End Get
        End Property

        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                Dim i As Integer

                ' A complete reply has 52 values plus the empty piece after the final semicolon. A
                ' reply of any other length is ignored and leaves Data and WriteMode unchanged.
                If iStr.Length = LENGTH + 1 Then
                    ' After a full read every byte is known, so a following write may send the
                    ' whole block.
                    m_WriteMode = eWriteMode.WRITE_ALL

                    For i = 0 To iStr.Length - 2
                        ' Val reads the leading number of each token, so a non-numeric token
                        ' becomes 0. A value above 255 fails the byte conversion and lands in the
                        ' Catch.
                        Data(i) = Val(iStr(i))
                    Next
                End If
            Catch ex As Exception
                ' By the time of an error, WriteMode is already WRITE_ALL and the bytes converted
                ' so far keep their new values.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        Public Function GetData() As String() Implements IWriteProperty.GetData
            ' This first size is replaced by a ReDim in each of the three modes, so the returned
            ' length matches WriteCommand.
            Dim Retval(Math.Floor((LENGTH - 1) / 26)) As String
            Dim i As Integer
            Try
                If m_WriteMode = eWriteMode.WRITE_ALL Then
                    ReDim Retval(1)

                    ' WRITE_ALL sends bytes 0 to 25 at address 000 and bytes 26 to 51 at address
                    ' 026, two strings of 26 bytes.
                    Retval(0) = "0" & ";" & "000" & ";"
                    For i = 0 To 25
                        Retval(0) = Retval(0) & Format(Data(i), "000") & ";"
                    Next

                    Retval(1) = "0" & ";" & "026" & ";"
                    For i = 26 To 51
                        Retval(1) = Retval(1) & Format(Data(i), "000") & ";"
                    Next
                End If
                ' WRITE_FILE_RELEVANT sends bytes 0 to 8 (flag bytes, ID and keys), 27 to 38
                ' (name) and 43 to 51. Bytes 9 to 26 and 39 to 42 are left as they are on the
                ' device; these include serial number, production date, ProdID and ADC factors.
                If m_WriteMode = eWriteMode.WRITE_FILE_RELEVANT Then
                    ReDim Retval(2)

                    Retval(0) = "0" & ";" & "000" & ";"
                    For i = 0 To 8
                        Retval(0) = Retval(0) & Format(Data(i), "000") & ";"
                    Next
                    Retval(1) = "0" & ";" & "027" & ";"
                    For i = 27 To 38
                        Retval(1) = Retval(1) & Format(Data(i), "000") & ";"
                    Next
                    Retval(2) = "0" & ";" & "043" & ";"
                    For i = 43 To 51
                        Retval(2) = Retval(2) & Format(Data(i), "000") & ";"
                    Next
                End If

                ' Sends just the ten serial bytes, at address 009.
                If m_WriteMode = eWriteMode.WRITE_SERIALNUMBER Then
                    ReDim Retval(0)
                    Retval(0) = "0;009;"
                    For i = 9 To 18
                        Retval(0) = Retval(0) & Format(Data(i), "000") & ";"
                    Next
                End If

                Return Retval
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                ' On an error the array is returned as far as it was filled, so some entries may
                ' be incomplete or Nothing.
                Return Retval
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Sets the serial to ten "?" characters and the name to twelve spaces, so both text fields
        ''' start as printable ASCII instead of zero bytes.
        ''' </summary>
        Public Sub New()
            SerialNumber = "??????????"
            DeviceName = Space(12)
        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the 123-byte block at address 1698 in the inherited Data array. It holds groups of
    ''' date, ID, count and points for original humidity, original temperature, humidity adjustment
    ''' and temperature adjustment, followed by four date and ID pairs. Dates count 5-second steps
    ''' from an epoch, and a reply whose first count byte is 0xFF clears the whole block.
    ''' </summary>
    <Serializable()>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("FDA")>
    Public Class DeviceFDAInfo
        Inherits LimitedReadPropertyBase
        Implements IReadProperty
        Implements IWriteProperty

        ''' <summary>
        ''' The layout below ends at byte 122, exactly LENGTH minus one.
        ''' </summary>
        Protected Const ADDRESS As Integer = 1698
        Protected Const LENGTH As Integer = 123

#Region "Propeties/Humi"
        ''' <summary>
        ''' Bytes 0 to 3 hold the date as a UInteger count of 5-second steps since the epoch built
        ''' in both accessors. Example: a stored 720 reads as the epoch plus 3600 seconds.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalHumiDate() As Date
            Get
                ' Sec refers to the same array as Data, not a copy. The read starts at byte 0.
                Dim Sec() As Byte = Data
                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 0)

                ' An all-ones value is treated as 0, so it reads as the epoch itself.
                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                ' The seconds are divided by 5 and rounded by CUInt, so the precision is 5
                ' seconds: 37 seconds gives 7.4, is stored as 7 and reads back as 35. A date
                ' before the epoch gives a negative value and an overflow, which this setter does
                ' not catch.
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 0, 4)
            End Set
        End Property

        ''' <summary>
        ''' Four bytes at 4 to 7, in BitConverter's byte order.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalHumiID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 4)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 4, 4)
            End Set
        End Property
        ''' <summary>
        ''' Capped at 10 on reading, the number of point slots in OriginalHumiPoints. The setter
        ''' stores any byte as given.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalHumiCount() As Byte
            Get
                Return Math.Min(Data(8), 10)
            End Get
            Set(ByVal Value As Byte)
                Data(8) = Value
            End Set
        End Property
        ''' <summary>
        ''' Capped at 5 on reading, matching the five slots of OriginalTempKompPoints.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalTempKompCount() As Byte
            Get
                Return Math.Min(Data(9), 5)
            End Get
            Set(ByVal Value As Byte)
                Data(9) = Value
            End Set
        End Property
        ''' <summary>
        ''' Ten signed two-byte values at 10 to 29, in hundredths: a stored 4568 reads as 45.68. The
        ''' getter returns all ten slots whatever the count says.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalHumiPoints() As Single()
            Get
                Dim Retval(9) As Single

                For i As Integer = 0 To 9
                    Dim ivalue As Short = BitConverter.ToInt16(Data, 10 + i * 2)
                    Retval(i) = ivalue / 100
                Next

                Return Retval
            End Get
            Set(ByVal Value As Single())
                ' An array of any length other than ten is ignored without an error.
                If Value.Length = 10 Then
                    For i As Integer = 0 To 9
                        ' Converting to Short rounds to the nearest hundredth, so 45.678 is stored
                        ' as 4568. Values beyond about plus or minus 327.67 overflow.
                        Dim iValue As Short = Value(i) * 100
                        Dim Arr() As Byte = BitConverter.GetBytes(iValue)

                        Data(10 + i * 2) = Arr(0)
                        Data(11 + i * 2) = Arr(1)
                    Next
                End If
            End Set
        End Property
        ''' <summary>
        ''' Five values at 30 to 39 with the same hundredths encoding. The setter accepts only an
        ''' array of exactly five.
        ''' </summary>
        <Category("OriginalHumi")>
        Property OriginalTempKompPoints() As Single()
            Get
                Dim Retval(4) As Single

                For i As Integer = 0 To 4
                    Dim ivalue As Short = BitConverter.ToInt16(Data, 30 + i * 2)
                    Retval(i) = ivalue / 100
                Next

                Return Retval
            End Get
            Set(ByVal Value As Single())
                If Value.Length = 5 Then
                    For i As Integer = 0 To 4
                        Dim iValue As Short = Value(i) * 100
                        Dim Arr() As Byte = BitConverter.GetBytes(iValue)

                        Data(30 + i * 2) = Arr(0)
                        Data(31 + i * 2) = Arr(1)
                    Next
                End If
            End Set
        End Property


        ''' <summary>
        ''' The original temperature group uses bytes 40 to 52: date at 40, ID at 44, count at 48
        ''' and two points at 49 to 52.
        ''' </summary>
        <Category("OriginalTemp")>
        Property OriginalTempDate() As Date
            Get
                Dim Sec() As Byte = Data
                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 40)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 40, 4)
            End Set
        End Property

        <Category("OriginalTemp")>
        Property OriginalTempID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 44)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 44, 4)
            End Set
        End Property
        ''' <summary>
        ''' Capped at 2 on reading, the number of point slots in OriginalTempPoints.
        ''' </summary>
        <Category("OriginalTemp")>
        Property OriginalTempCount() As Byte
            Get
                Return Math.Min(Data(48), 2)
            End Get
            Set(ByVal Value As Byte)
                Data(48) = Value
            End Set
        End Property


        ''' <summary>
        ''' Two hundredths values at 49 to 52. The setter accepts only an array of exactly two.
        ''' </summary>
        <Category("OriginalTemp")>
        Property OriginalTempPoints() As Single()
            Get
                Dim Retval(1) As Single

                For i As Integer = 0 To 1
                    Dim ivalue As Short = BitConverter.ToInt16(Data, 49 + i * 2)
                    Retval(i) = ivalue / 100
                Next

                Return Retval
            End Get
            Set(ByVal Value As Single())
                If Value.Length = 2 Then
                    For i As Integer = 0 To 1
                        Dim iValue As Short = Value(i) * 100
                        Dim Arr() As Byte = BitConverter.GetBytes(iValue)

                        Data(49 + i * 2) = Arr(0)
                        Data(50 + i * 2) = Arr(1)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' The humidity adjustment group uses bytes 53 to 81: date at 53, ID at 57, count at 61
        ''' capped at 10, and ten points at 62 to 81.
        ''' </summary>
        <Category("HumiAdjust")>
        Property HumiAdjustDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 53)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 53, 4)
            End Set
        End Property

        <Category("HumiAdjust")>
        Property HumiAdjustID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 57)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 57, 4)
            End Set
        End Property
        <Category("HumiAdjust")>
        Property HumiAdjustCount() As Byte
            Get
                Return Math.Min(Data(61), 10)
            End Get
            Set(ByVal Value As Byte)
                Data(61) = Value
            End Set
        End Property

        <Category("HumiAdjust")>
        Property HumiAdjustPoints() As Single()
            Get
                Dim Retval(9) As Single

                For i As Integer = 0 To 9
                    Dim ivalue As Short = BitConverter.ToInt16(Data, 62 + i * 2)
                    Retval(i) = ivalue / 100
                Next

                Return Retval
            End Get
            Set(ByVal Value As Single())
                If Value.Length = 10 Then
                    For i As Integer = 0 To 9
                        Dim iValue As Short = Value(i) * 100
                        Dim Arr() As Byte = BitConverter.GetBytes(iValue)

                        Data(62 + i * 2) = Arr(0)
                        Data(63 + i * 2) = Arr(1)
                    Next
                End If
            End Set
        End Property
#End Region

#Region "Properties/Temp"

        ''' <summary>
        ''' The temperature adjustment group uses bytes 82 to 94: date at 82, ID at 86, count at 90
        ''' capped at 2, and two points at 91 to 94.
        ''' </summary>
        <Category("TempAdjust")>
        Property TempAdjustDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 82)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 82, 4)
            End Set
        End Property

        <Category("TempAdjust")>
        Property TempAdjustID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 86)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 86, 4)
            End Set
        End Property
        <Category("TempAdjust")>
        Property TempAdjustCount() As Byte
            Get
                Return Math.Min(Data(90), 2)
            End Get
            Set(ByVal Value As Byte)
                Data(90) = Value
            End Set
        End Property

        <Category("TempAdjust")>
        Property TempAdjustPoints() As Single()
            Get
                Dim Retval(1) As Single

                For i As Integer = 0 To 1
                    Dim ivalue As Short = BitConverter.ToInt16(Data, 91 + i * 2)
                    Retval(i) = ivalue / 100
                Next

                Return Retval
            End Get
            Set(ByVal Value As Single())
                If Value.Length = 2 Then
                    For i As Integer = 0 To 1
                        Dim iValue As Short = Value(i) * 100
                        Dim Arr() As Byte = BitConverter.GetBytes(iValue)

                        Data(91 + i * 2) = Arr(0)
                        Data(92 + i * 2) = Arr(1)
                    Next
                End If
            End Set
        End Property
#End Region


#Region "Propertie/Allgemein"
        ''' <summary>
        ''' The remaining bytes hold date and ID pairs for update (95, 99), properties (103, 107)
        ''' and recording (111, 115), then a lone date at 119. These properties carry no Category
        ''' attribute. Their dates use the same 5-second encoding and all-ones handling as above.
        ''' </summary>
        Public Property UpdateDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 95)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 95, 4)
            End Set
        End Property

        Public Property UpdateID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 99)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 99, 4)
            End Set
        End Property

        Public Property PropertyDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 103)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 103, 4)
            End Set
        End Property

        Public Property PropertyID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 107)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 107, 4)
            End Set
        End Property

        Public Property RecordingDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 111)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 111, 4)
            End Set
        End Property

        Public Property RecordingID() As Integer
            Get
                Return BitConverter.ToInt32(Data, 115)
            End Get
            Set(ByVal Value As Integer)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 115, 4)
            End Set
        End Property

        ''' <summary>
        ''' The last field of the block, bytes 119 to 122.
        ''' </summary>
        Public Property AquireDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 119)

                If SecVal = &HFFFFFFFFUI Then SecVal = 0

                Return New Date(2000, 1, 1, 0, 0, 0).AddSeconds(SecVal * 5)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), Value) / 5))

                Array.Copy(Sec, 0, Data, 119, 4)
            End Set
        End Property


#End Region

#Region "ICommandSet"
        ''' <summary>
        ''' Reads the whole block in one request: "ERD 0;1698;123;".
        ''' </summary>
        Public Overrides ReadOnly Property ReadCommand() As String
            Get
                Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                ' Splitting LENGTH 123 into 26-byte strings needs five, indices 0 to 4, matching
                ' GetData.
                Dim Retval(Math.Floor(LENGTH / 26)) As String
                Dim i As Integer

                For i = 0 To Retval.Length - 1
                    Retval(i) = "EWR"
                Next

                Return Retval
            End Get
        End Property

        Public Overrides Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                Dim i As Integer

                ' There is no length check. A shorter reply leaves the tail of Data as it was, and
                ' a reply longer than 123 values raises an index error that the Catch handles.
                For i = 0 To iStr.Length - 2
                    Data(i) = Val(iStr(i))
                Next

                ' A count byte of 0xFF marks an unprogrammed block, so every byte is set to 0.
                ' Dates then read as the epoch and counts as 0, instead of being capped to their
                ' maxima.
                If Data(8) = &HFF Then
                    For i = 0 To Data.Length - 1
                        Data(i) = 0
                    Next
                End If
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Cuts Data into 26-byte strings at addresses 1698, 1724, 1750, 1776 and 1802. The last
        ''' string holds the remaining 19 bytes because the inner loop stops at LENGTH.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim Retval(Math.Floor(LENGTH / 26)) As String
            Dim i, c As Integer
            Try
                For i = 0 To Retval.Length - 1
                    Retval(i) = "0" & ";" & Format(ADDRESS + i * 26, "0000") & ";"

                    For c = 0 To 25

                        If i * 26 + c >= LENGTH Then Exit For

                        Retval(i) = Retval(i) & Format(Data(i * 26 + c), "000") & ";"
                    Next
                Next
                Return Retval
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                Return Retval
            End Try
        End Function
#End Region
        ''' <summary>
        ''' Replaces the base class's Data with an array of exactly LENGTH bytes, which all the
        ''' offsets above assume.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ReDim Data(LENGTH - 1)
        End Sub
    End Class

    ''' <summary>
    ''' Holds the logger's status, mode, interval, start time and entry count, read and written with
    ''' the LGC command. SetData also moves StartTime back so that it marks the first stored entry,
    ''' which DeviceLogFile relies on.
    ''' </summary>
    <Serializable()>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("Logg Settings")>
    Public Class DeviceLogSettings
        Implements IReadProperty
        Implements IWriteProperty


        ''' <summary>
        ''' Stored as the first reply field. The two overflow states mean the buffer holds its full
        ''' 2000 entries.
        ''' </summary>
        Public Enum eLogStatus
            Stopped
            Started
            StartedAndOverflow
            StoppedAndOverflow
        End Enum

        ''' <summary>
        ''' Stored as the second reply field. Only RingBuffer triggers the wrap-around handling in
        ''' SetData and in DeviceLogFile.
        ''' </summary>
        Public Enum eLogMode
            Off
            StartStop
            RingBuffer
        End Enum

        ''' <summary>
        ''' Values before any read: stopped, off, a one-minute interval and the epoch SetData uses.
        ''' </summary>
        Protected m_Status As eLogStatus = eLogStatus.Stopped
        Protected m_Mode As eLogMode = eLogMode.Off
        Protected m_Intervall As New TimeSpan(0, 1, 0)
        Protected m_StartTime As New Date(2000, 1, 1, 0, 0, 0)
        ''' <summary>
        ''' Number of stored entries. Only SetData sets it, and DeviceLogFile uses it to size its
        ''' read and its decode loop.
        ''' </summary>
        Protected m_Size As Integer

        ''' <summary>
        ''' Status, Intervall, StartTime and Size are kept out of XML serialization. Mode and
        ''' IntervallSeconds are the values that are saved.
        ''' </summary>
        <Category("Settings")>
        <Xml.Serialization.XmlIgnore()>
        Public Property Status() As eLogStatus
            Get
                Return m_Status
            End Get
            Set(ByVal value As eLogStatus)
                m_Status = value
            End Set
        End Property

        <Category("Settings")>
        Public Property Mode() As eLogMode
            Get
                Return m_Mode
            End Get
            Set(ByVal value As eLogMode)
                m_Mode = value
            End Set
        End Property

        <Category("Settings")>
        <Xml.Serialization.XmlIgnore()>
        Public Property Intervall() As TimeSpan
            Get
                Return m_Intervall
            End Get
            Set(ByVal value As TimeSpan)
                m_Intervall = value
            End Set
        End Property

        ''' <summary>
        ''' Carries the interval through XML serialization in whole seconds, since Intervall itself
        ''' is excluded. It is hidden from property grids.
        ''' </summary>
        <Browsable(False)>
        Public Property IntervallSeconds() As Integer
            Get
                ' TotalSeconds is a Double and is rounded when converted to Integer.
                Return Intervall.TotalSeconds
            End Get
            Set(value As Integer)
                Intervall = TimeSpan.FromSeconds(value)
            End Set
        End Property

        <Category("Settings")>
        <Xml.Serialization.XmlIgnore()>
        Public Property StartTime() As DateTime
            Get
                Return m_StartTime
            End Get
            Set(ByVal value As DateTime)
                m_StartTime = value
            End Set
        End Property

        <Category("Status")>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Size() As Integer
            Get
                Return m_Size
            End Get
        End Property

        ''' <summary>
        ''' LGC takes no parameters for reading. The same command name is used for writing, together
        ''' with GetData's string.
        ''' </summary>
        Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return "LGC"
            End Get
        End Property

        ''' <summary>
        ''' One LGC, paired with GetData's one parameter string.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim Retval(0) As String

                Retval(0) = "LGC"

                Return Retval
            End Get
        End Property

        ''' <summary>
        ''' Parses the reply fields status;mode;interval;start;size, where interval and start count
        ''' 5-second steps. It then shifts StartTime so that it marks the first stored entry.
        ''' </summary>
        Public Overridable Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")

                ' With fewer than five fields the previous settings remain.
                If iStr.Length < 5 Then Exit Sub

                ' A status of 255 marks an unprogrammed logger, so all five fields are set to 0:
                ' stopped, off, zero interval, the epoch and no entries.
                If iStr(0) = "255" Then
                    iStr(0) = "0"
                    iStr(1) = "0"
                    iStr(2) = "0"
                    iStr(3) = "0"
                    iStr(4) = "0"
                End If

                m_Status = Val(iStr(0))
                m_Mode = Val(iStr(1))
                ' The interval field counts 5-second steps: "12" gives 60 seconds.
                m_Intervall = TimeSpan.FromSeconds(iStr(2) * 5)
                ' The start field also counts 5-second steps from the epoch.
                m_StartTime = New Date(2000, 1, 1, 0, 0, 0).AddSeconds(Conversion.Val(iStr(3)) * 5)

                Dim iSize As Integer = Val(iStr(4))

                ' After an overflow the size field is not used, and the full 2000 entries are
                ' assumed.
                If m_Status = eLogStatus.StartedAndOverflow Or m_Status = eLogStatus.StoppedAndOverflow Then
                    m_Size = 2000
                Else
                    m_Size = iSize
                End If

                'Fix for Loggerbuffer from Ring Buffer
                If m_Status = eLogStatus.Stopped And m_Size < 2000 Then
                    ' For a stopped log below a full buffer, the stored time is taken as the end,
                    ' so the start is that time minus Size intervals. Example: 100 entries at 60
                    ' seconds put the start 6000 seconds earlier.
                    StartTime = m_StartTime.AddSeconds(m_Intervall.TotalSeconds * m_Size * -1)
                Else
                    ' Apart from the case above, only a ring buffer that has overflowed is moved.
                    ' A running log below 2000 entries keeps the stored time.
                    If m_Mode = eLogMode.RingBuffer Then
                        If m_Status = eLogStatus.StartedAndOverflow Then
                            ' While the log runs after an overflow, the oldest kept entry lies
                            ' about 2000 intervals before now, with now first cut to whole
                            ' minutes. At a 60-second interval that is 120000 seconds back.
                            StartTime = Now.Date.AddHours(Now.Hour).AddMinutes(Now.Minute).AddSeconds(-2000 * m_Intervall.TotalSeconds)
                        End If
                        If m_Status = eLogStatus.StoppedAndOverflow Then
                            ' After an overflow and a stop, the stored time is the end, and the
                            ' start lies 2000 intervals before it.
                            StartTime = m_StartTime.AddSeconds(-2000 * m_Intervall.TotalSeconds)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A parse error is passed on, and fields set before it keep their new values.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Builds "status;mode;interval;start;" with interval and start in 5-second steps; the size
        ''' is not sent. Integer division truncates, so 62 seconds goes out as 12 and reads back as
        ''' 60.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim Retval(0) As String

            ' Retval(0) starts as Nothing, which concatenation treats as an empty string.
            Retval(0) &= Format(CByte(m_Status), "0") & ";"
            Retval(0) &= Format(CByte(m_Mode), "0") & ";"
            Retval(0) &= Format(m_Intervall.TotalSeconds \ 5, "0") & ";"
            Retval(0) &= (DateDiff(DateInterval.Second, New Date(2000, 1, 1, 0, 0, 0), m_StartTime) \ 5).ToString("0") & ";"
            Return Retval
        End Function

        ''' <summary>
        ''' The field initializers supply all starting values.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Reads the logger's entries and decodes each 3-byte record into a time, humidity and
    ''' temperature. Count, mode, start time and interval come from the DeviceLogSettings held in
    ''' StatusInfo.
    ''' </summary>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("Logg File")>
    Public Class DeviceLogFile
        Implements IReadProperty


        ''' <summary>
        ''' One decoded log entry. Humidity or temperature is NaN when the record marks that value
        ''' as missing.
        ''' </summary>
        Public Class LoggEntry
            Private m_Time As Date
            Private m_Humidity As Single
            Private m_Temperature As Single

            Public Property Time() As Date
                Get
                    Return m_Time
                End Get
                Set(ByVal value As Date)
                    m_Time = value
                End Set
            End Property

            Public Property Humidity() As Single
                Get
                    Return m_Humidity
                End Get
                Set(ByVal value As Single)
                    m_Humidity = value
                End Set
            End Property

            Public Property Temperature() As Single
                Get
                    Return m_Temperature
                End Get
                Set(ByVal value As Single)
                    m_Temperature = value
                End Set
            End Property

            Public Sub New(ByVal Time As DateTime, ByVal Humi As Single, ByVal Temp As Single)
                m_Time = Time
                m_Humidity = Humi
                m_Temperature = Temp
            End Sub
        End Class

        ''' <summary>
        ''' The settings this log is decoded with. ReadCommand and SetData both read Status, Size,
        ''' Mode, StartTime and Intervall from it, so it must hold a current LGC read before the log
        ''' itself is read.
        ''' </summary>
        Protected b As DeviceLogSettings

        Public Property StatusInfo() As DeviceLogSettings
            Get
                Return b
            End Get
            Set(ByVal value As DeviceLogSettings)
                b = value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt by each SetData. LoggData returns this list itself, so a holder of it sees its
        ''' contents replaced by later reads.
        ''' </summary>
        Protected m_LoggData As New List(Of LoggEntry)

        Public ReadOnly Property LoggData() As List(Of LoggEntry)
            Get
                Return m_LoggData
            End Get
        End Property


        ''' <summary>
        ''' Requests three bytes per entry from address 2176. After an overflow it reads 6003 bytes
        ''' (2001 slots), so the ring buffer's marker slot is included. Otherwise it reads Size
        ''' times 3 bytes; 100 entries give "ERD 0;2176;0300;".
        ''' </summary>
        Public Overridable ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
            Get
                Dim i As Integer

                If b.Status = DeviceLogSettings.eLogStatus.StartedAndOverflow Or b.Status = DeviceLogSettings.eLogStatus.StoppedAndOverflow Then
                    i = 6003 '2000 * 3 + 3
                Else
                    i = b.Size * 3
                End If

                Return "ERD 0;2176;" & Format(i, "0000") & ";"

            End Get
        End Property


        ''' <summary>
        ''' Turns the reply bytes into LoggData entries in time order, starting at StartTime and
        ''' stepping by Intervall.
        ''' </summary>
        Public Overridable Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                ' One byte per piece, including the empty piece after the final semicolon, which
                ' stays 0.
                Dim Rawdata(iStr.Length - 1) As Byte
                Dim Time As DateTime
                Dim StartTime As DateTime
                Dim i As Integer
                Dim DataIndex As Integer
                Dim WriteIndex As Integer = 0
                Dim Data As Integer
                Dim RawHumidity As UShort
                Dim RawTemperature As UShort
                Dim Humidity As Single
                Dim Temperature As Single

                ' Each token is converted implicitly to a byte. A bad token ends the method
                ' through the Catch.
                For i = 0 To iStr.Length - 2
                    Rawdata(i) = iStr(i)
                Next

                ' DeviceLogSettings.SetData has already moved this start time to the first entry.
                StartTime = b.StartTime

                'Fix for Loggerbuffer from Ring Buffer
                If b.Mode = DeviceLogSettings.eLogMode.RingBuffer Then
                    ' A full ring buffer has 2001 slots of three bytes. One of them is marked with
                    ' three 0xFF bytes, and the entry after that marker is the oldest.
                    If b.Status = DeviceLogSettings.eLogStatus.StartedAndOverflow Or b.Status = DeviceLogSettings.eLogStatus.StoppedAndOverflow Then
                        ' The marker is searched only in a complete 6003-byte reply. Otherwise
                        ' WriteIndex stays 0 and decoding starts at slot 0.
                        If Rawdata.Length >= 6003 Then
                            For i = 0 To 6000 Step 3
                                If Rawdata(i) = &HFF And Rawdata(i + 1) = &HFF And Rawdata(i + 2) = &HFF Then
                                    ' The first marker found wins, and the slot after it holds the
                                    ' oldest entry. Example: a marker at byte 1500 is slot 500, so
                                    ' reading starts at slot 501.
                                    WriteIndex = i / 3 + 1
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If

                m_LoggData.Clear()

                Time = StartTime

                ' Decodes Size entries; after an overflow that is 2000, every slot except the
                ' marker.
                For i = 0 To b.Size - 1
                    ' Indexes past slot 2000 wrap to the start. Continuing the example with
                    ' WriteIndex 501, entry 1499 reads slot 2000 and entry 1500 reads slot 0.
                    If i + WriteIndex < 2001 Then
                        DataIndex = (i + WriteIndex) * 3
                    Else
                        DataIndex = (i + WriteIndex - 2001) * 3
                    End If

                    ' Three bytes form a 24-bit value, lowest byte first.
                    Data = Rawdata(DataIndex) + 256 * Rawdata(DataIndex + 1) + 65536 * Rawdata(DataIndex + 2)

                    ' The low 10 bits hold humidity in tenths, so 455 gives 45.5. The all-ones
                    ' value 0x3FF marks a missing reading.
                    RawHumidity = Data And &H3FF
                    If RawHumidity = &H3FF Then
                        Humidity = Single.NaN
                    Else
                        Humidity = RawHumidity / 10
                    End If

                    ' The upper 14 bits hold temperature in 1/20 steps offset by 100, so 2500
                    ' gives 25.0. The largest regular value, 16382, gives 719.1, and all ones
                    ' (0x3FFF) marks a missing reading.
                    RawTemperature = Data \ &H400
                    If RawTemperature = &H3FFF Then
                        Temperature = Single.NaN
                    Else
                        Temperature = RawTemperature / 20 - 100
                    End If

                    m_LoggData.Add(New LoggEntry(Time, Humidity, Temperature))

                    ' Timestamps are derived, not stored: each entry is one interval after the
                    ' previous one.
                    Time = Time.Add(b.Intervall)
                Next
            Catch ex As Exception
                ' Entries decoded before an error remain in LoggData.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Starts with default settings, whose Size is 0. Until StatusInfo is filled, the read
        ''' length is 0 and decoding yields no entries.
        ''' </summary>
        Public Sub New()
            b = New DeviceLogSettings
        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the 21-byte block at address 1833 in the inherited Data array: two reference and two
    ''' nominal float values, an acquisition date and a count. Reads and writes each take a single
    ''' request.
    ''' </summary>
    <Serializable()>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("TempAquire")>
    Public Class DeviceTempAquire
        Inherits LimitedReadPropertyBase
        Implements IReadProperty
        Implements IWriteProperty

        ''' <summary>
        ''' Four-byte floats at 0, 4, 8 and 12, in BitConverter's format.
        ''' </summary>
        Public Property RefValue1() As Single
            Get
                Return BitConverter.ToSingle(Data, 0)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 0, 4)
            End Set
        End Property
        Public Property RefValue2() As Single
            Get
                Return BitConverter.ToSingle(Data, 4)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 4, 4)
            End Set
        End Property
        Public Property NominalValue1() As Single
            Get
                Return BitConverter.ToSingle(Data, 8)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 8, 4)
            End Set
        End Property
        Public Property NominalValue2() As Single
            Get
                Return BitConverter.ToSingle(Data, 12)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 12, 4)
            End Set
        End Property
        ''' <summary>
        ''' Bytes 16 to 19 hold whole seconds since the same epoch DeviceMFG.ProdDate uses, without
        ''' the 5-second steps of DeviceFDAInfo. A date before the epoch overflows in the setter.
        ''' </summary>
        Public Property AquireDate() As Date
            Get
                Dim Sec() As Byte = Data

                Dim SecVal As UInteger = BitConverter.ToUInt32(Sec, 16)

                Return New Date(2007, 1, 1, 0, 0, 0).AddSeconds(SecVal)
            End Get
            Set(ByVal Value As Date)
                Dim Sec() As Byte = BitConverter.GetBytes(CUInt(DateDiff(DateInterval.Second, New Date(2007, 1, 1, 0, 0, 0), Value)))

                Data(16) = Sec(0)
                Data(17) = Sec(1)
                Data(18) = Sec(2)
                Data(19) = Sec(3)
            End Set
        End Property
        ''' <summary>
        ''' The last byte of the block, offset 20.
        ''' </summary>
        Public Property AquireCount() As Byte
            Get
                Return Data(20)
            End Get
            Set(ByVal Value As Byte)
                Data(20) = Value
            End Set
        End Property

#Region "ICommandset"
        ''' <summary>
        ''' One EWR for GetData's single string.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
            Get
                Dim Retval(0) As String

                Retval(0) = "EWR"

                Return Retval
            End Get
        End Property
        ''' <summary>
        ''' All 21 bytes fit in one string at address 1833.
        ''' </summary>
        Public Overridable Function GetData() As String() Implements IWriteProperty.GetData
            Dim Retval(0) As String

            Retval(0) = "0;1833;"

            For i As Integer = 0 To 20
                Retval(0) = Retval(0) & Format(Data(i), "000") & ";"
            Next i

            Return Retval
        End Function

        ''' <summary>
        ''' The 21-byte read matches the array size set in the constructor.
        ''' </summary>
        Public Overrides ReadOnly Property ReadCommand() As String
            Get
                Return "ERD 0;1833;021;"
            End Get
        End Property

        ''' <summary>
        ''' There is no length check: each token up to the last separator is converted into a byte.
        ''' More than 21 values raise an index error that the Catch handles.
        ''' </summary>
        Public Overrides Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")

                For i As Integer = 0 To iStr.Length - 2
                    Data(i) = iStr(i)
                Next i
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub
#End Region
        ''' <summary>
        ''' Replaces the inherited Data with exactly 21 bytes, offsets 0 to 20.
        ''' </summary>
        Public Sub New()
            ReDim Data(20)

        End Sub

    End Class

    ''' <summary>
    ''' Holds three coefficients, an offset and a weighting value in 20 bytes whose order differs
    ''' from the device layout; SetData and GetData map between the two. The weighting starts as
    ''' NaN, meaning not yet read, and that state decides whether writes include it.
    ''' </summary>
    <Serializable()>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("TempCoeff")>
    Public Class DeviceTempCoefficients
        Implements ILimitedReadLength
        Implements IWriteProperty
        Implements IReadProperty


        ''' <summary>
        ''' Local layout: bytes 0 to 11 hold CoefficientA to C, 12 to 15 Offset and 16 to 19
        ''' Importance. On the device, Offset is at 1278, Importance at 1287 and the coefficients at
        ''' 1295.
        ''' </summary>
        Private Data(19) As Byte

        Public Property CoefficientA() As Single
            Get
                Return BitConverter.ToSingle(Data, 0)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 0, 4)
            End Set
        End Property
        Public Property CoefficientB() As Single
            Get
                Return BitConverter.ToSingle(Data, 4)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 4, 4)
            End Set
        End Property
        Public Property CoefficientC() As Single
            Get
                Return BitConverter.ToSingle(Data, 8)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 8, 4)
            End Set
        End Property
        Public Property Offset() As Single
            Get
                Return BitConverter.ToSingle(Data, 12)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, 12, 4)
            End Set
        End Property
        ''' <summary>
        ''' Read-only here. Only SetData, SetOriginalAdjust and the constructor write its bytes.
        ''' </summary>
        Public ReadOnly Property Importance() As Single
            Get
                Return BitConverter.ToSingle(Data, 16)
            End Get
        End Property

        ''' <summary>
        ''' Puts default coefficients in place and clears Offset. Importance keeps its value.
        ''' </summary>
        Public Sub SetToDefault()
            CoefficientA = 0.0039083F
            CoefficientB = -5.775E-7F
            CoefficientC = -4.183E-12F
            Offset = 0
        End Sub

        ''' <summary>
        ''' Folds the current Offset into Importance and clears Offset, so their sum stays the same.
        ''' Example: Importance 0.2 and Offset 0.05 become 0.25 and 0.
        ''' </summary>
        Public Sub SetOriginalAdjust()
            Dim tmp As Single
            Dim TmpArr() As Byte

            ' Importance must have been read first. While it is still NaN the method throws
            ' ApplicationException and changes nothing.
            If Single.IsNaN(Importance) Then Throw New ApplicationException("Gewichtung muss zuerst gelesen werden")

            tmp = Importance + Offset

            TmpArr = BitConverter.GetBytes(tmp)

            Array.Copy(TmpArr, 0, Data, 16, 4)

            Offset = 0
        End Sub

        ''' <summary>
        ''' If Importance was never read, only Offset and the coefficients are written; once it has
        ''' been read, it is written as well. Each branch ends with TST, matching GetData's last
        ''' string.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
            Get
                If Single.IsNaN(Importance) Then
                    Dim Retval(2) As String
                    Retval(0) = "EWR"
                    Retval(1) = "EWR"
                    Retval(2) = "TST"
                    Return Retval
                Else
                    Dim Retval(3) As String
                    Retval(0) = "EWR"
                    Retval(1) = "EWR"
                    Retval(2) = "EWR"
                    Retval(3) = "TST"

                    Return Retval
                End If
            End Get
        End Property

        ''' <summary>
        ''' Produces the write strings at the device addresses: Offset at 1278, Importance at 1287
        ''' (only when known) and coefficients at 1295, each byte as a three-digit decimal.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim i As Integer

            If Single.IsNaN(Importance) Then
                Dim Retval(2) As String
                Retval(0) = "0;1278;"
                For i = 0 To 3
                    Retval(0) = Retval(0) & Format(Data(i + 12), "000") & ";"
                Next

                Retval(1) = "0;1295;"
                For i = 0 To 11
                    Retval(1) = Retval(1) & Format(Data(i), "000") & ";"
                Next
                ' The TST parameter. Its first value, 5, equals DeviceTest.eTest.InitProperties.
                Retval(2) = "5;0;0;"

                Return Retval
            Else
                Dim Retval(3) As String
                Retval(0) = "0;1278;"
                For i = 0 To 3
                    Retval(0) = Retval(0) & Format(Data(i + 12), "000") & ";"
                Next

                Retval(1) = "0;1287;"
                For i = 0 To 3
                    Retval(1) = Retval(1) & Format(Data(i + 16), "000") & ";"
                Next
                Retval(2) = "0;1295;"
                For i = 0 To 11
                    Retval(2) = Retval(2) & Format(Data(i), "000") & ";"
                Next
                Retval(3) = "5;0;0;"

                Return Retval
            End If
        End Function

        ''' <summary>
        ''' Requests the whole 29-byte block as one part and refuses limits below 130. By the
        ''' formula in AquiredPoints.InitReadCommands, a limit of 130 yields 30 bytes per part, just
        ''' above 29.
        ''' </summary>
        Public Sub InitReadCommands(ByVal maxReadLength As Integer) Implements ILimitedReadLength.InitReadCommands

            If maxReadLength < 130 Then Throw New NotSupportedException("Readlength < 130 not supported")

            ReadCommands = New List(Of String)
            ReadCommands.Add(ReadCommand)
        End Sub

        ''' <summary>
        ''' There is only one part, so the index is not used.
        ''' </summary>
        Public Sub SetData(ByRef dataString As String, ByVal partIndex As Integer) Implements ILimitedReadLength.SetData

            SetData(dataString)
        End Sub

        Public Property ReadCommands As List(Of String) Implements ILimitedReadLength.ReadCommands

        ''' <summary>
        ''' Reads 29 bytes from 1278, spanning Offset, Importance and the coefficients.
        ''' </summary>
        Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
            Get
                Return "ERD 0;1278;029;"
            End Get
        End Property

        ''' <summary>
        ''' Picks the three fields out of the 29-byte reply by position: a reply index equals the
        ''' device address minus 1278.
        ''' </summary>
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                Dim i As Integer

                ' A complete reply splits into at least 29 pieces. Anything shorter is ignored, so
                ' Importance can stay NaN.
                If iStr.Length < 29 Then Exit Sub

                ' Reply indices 17 to 28 are addresses 1295 to 1306, the coefficients.
                For i = 17 To 28
                    Data(i - 17) = iStr(i)
                Next

                ' Reply indices 0 to 3 are addresses 1278 to 1281, the Offset.
                For i = 0 To 3
                    Data(i + 12) = iStr(i)
                Next

                ' Reply indices 9 to 12 are addresses 1287 to 1290, Importance. Indices 4 to 8 and
                ' 13 to 16 are not kept.
                For i = 9 To 12
                    Data(i + 7) = iStr(i)
                Next
            Catch ex As Exception
                ' A bad token stops the copy midway, so fields converted before it keep their new
                ' bytes.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Writes NaN into the Importance bytes, so WriteCommand, GetData and SetOriginalAdjust can
        ''' tell it has not been read.
        ''' </summary>
        Public Sub New()
            ReDim Data(19)

            Dim tmp As Single = Single.NaN
            Dim tmpArr() As Byte = BitConverter.GetBytes(tmp)

            Array.Copy(tmpArr, 0, Data, 16, 4)
        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the 155-byte block at address 52 in the inherited Data array: display, relay,
    ''' output, alarm, unit, text and protocol settings, plus write protection and a password. It
    ''' writes in 26-byte strings followed by a TST string. GetHiddenProperties uses DeviceMFG's
    ''' flags to tell which settings apply.
    ''' </summary>
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    <Description("Properties")>
    Public Class DeviceProperties
        Inherits LimitedReadPropertyBase
        Implements IReadProperty
        Implements IWriteProperty
        Implements IWriteProtection
        Implements IHiddenProperties

        ''' <summary>
        ''' Offsets within Data; the device address is 52 plus the offset, so Fix1 at 44 lies at 96.
        ''' Bytes 2 to 21 hold single-byte values and 24 to 39 two-byte values. Bytes 44 to 87 hold
        ''' four-byte floats and 88 to 97 two-byte values. Texts of 12 bytes start at 98, and single
        ''' bytes follow from 134, with an 8-byte password at 141 and a 4-byte query string at 150.
        ''' </summary>
        Public Enum eAdr
            Bits1 = 0
            Bits2 = 1
            Relais1 = 2
            Relais1Alarm = 3
            Relais2 = 4
            Relais2Alarm = 5
            Out1Endstufe = 6
            Out1Select = 7
            Out2Endstufe = 8
            Out2Select = 9
            CalcSelect = 10
            UnitTemp = 11
            Reserve_UnitCalc = 12
            Reserve_DateFormat = 13
            Reserve_Intervall = 14
            Reserve_Baudrate = 15
            LedTimeout = 16
            LcdMode = 17
            LcdAccuracy = 18
            Lcd_Timeout = 19
            LcdKontrast = 20
            LCDBacklight = 21
            ByteReserve = 22
            Out1Low = 24
            Out1Hi = 26
            Out2Low = 28
            Out2Hi = 30
            ADC1Low = 32
            ADC1Hi = 34
            ADC2Low = 36
            ADC2Hi = 38
            WordReserve = 40

            Fix1 = 44
            Fix2 = 48
            Alarm1Lo = 52
            Alarm1Hi = 56
            Alarm1Hy = 60
            Alarm2Lo = 64
            Alarm2Hi = 68
            Alarm2Hy = 72
            Alarm3Lo = 76
            Alarm3Hi = 80
            Alarm3Hy = 84

            Relais1Hy = 88
            Relais2Hy = 90
            Relais1Th = 92
            Relais2Th = 94
            UnitHumi = 96

            Descrition = 98
            Relais1Desc = 110
            Relais2Desc = 122

            ProtocollMode = 134
            StartChar = 135
            Stopchar = 136
            UserData1 = 137
            UserData2 = 138
            UserData3 = 139

            LockStatus = 140
            LockPassword = 141
            UserDataSeparator = 149
            QueryString = 150
            Reserve = 154
        End Enum

        ''' <summary>
        ''' Values stored in the Out1Endstufe byte.
        ''' </summary>
        Public Enum eEndstufe
            Unused
            Endstufe0_1V
            Endstufe0_2V
            Endstufe0_5V
            Endstufe0_10V
            Endstufe0_20mA
            Endstufe4_20mA
        End Enum


        ''' <summary>
        ''' Which measured value feeds an analog output or a user protocol field.
        ''' </summary>
        Public Enum eDataSelect
            Unused
            Humi
            Temp
            Calc
        End Enum

        ''' <summary>
        ''' Stored in the CalcSelect byte. CalcUnitString gives a unit only for the dew point and
        ''' frost point entries.
        ''' </summary>
        Public Enum eCalculation
            CALC_NONE = 0
            CALC_DEWPOINT_DP
            CALC_FROSTPOINT_FP
            CALC_WETBULB_Tw
            CALC_ENTHALPY_H

            CALC_VAPOR_CONC_Dv 'gCalc_Dv, gFeucht [g/m3]
            CALC_SPEC_HUMI_Q 'gCalc_Q, gFeucht [g/kg]
            CALC_MIXING_RATIO_R 'gCalc_Rg, gFeucht [g/kg]
            CALC_CONC_AT_SAT_Dvs 'gCalc_Dvs, gFeucht [g/m3]
            CALC_PARTIAL_PR_E 'gCalc_E, gFeucht [m.bar]

            CALC_SATURATION_PR_Ew 'gCalc_Ew, gTemperatur [m.bar]
        End Enum

        Public Enum eRelais
            Unused
            Humi
            Temperature
            Calculation
        End Enum

        Public Enum eRelaisAlarm
            Off
            LowAlarm
            HiAlarm
        End Enum

        Public Enum eDisplayMode
            HumiTemp
            HumiCalc
        End Enum

        ''' <summary>
        ''' Declared As Byte to match its one-byte storage.
        ''' </summary>
        Public Enum eBacklight As Byte
            AllwaysOff
            AllwaysOn
            OnAfterKeyPress
        End Enum

        ''' <summary>
        ''' Values 0 to 3 and 255 are the only named ones; any other byte reads back as an unnamed
        ''' enum value.
        ''' </summary>
        Public Enum eProtocollMode
            Normal = 0
            User = 1
            Modbus = 2
            I2c = 3
            Unprogrammed = 255
        End Enum

        Public Enum eTempUnit
            Celcius
            Farenheit
        End Enum

        ''' <summary>
        ''' Starts right after DeviceMFG's 52 bytes at address 0, so the two blocks are adjacent.
        ''' </summary>
        Protected Const ADDRESS As Integer = 52
        Protected Const LENGTH As Integer = 155

#Region "Properties/Bits"
        ''' <summary>
        ''' Data(0) holds flags 0x02 menu, 0x04 trend, 0x10 and 0x20 fixed values, 0x40 humidity
        ''' limit and 0x80 monolog; 0x01 and 0x08 are not mapped. Setters OR the mask in or AND with
        ''' its complement.
        ''' </summary>
        <Category("Display")>
        Property MenuEnable() As Boolean
            Get
                Dim Retval As Boolean

                ' The And result is a number, and any nonzero result converts to True. This is the
                ' same test as the comparisons with 0 used elsewhere.
                If Data(0) And 2 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or 2
                Else
                    Data(0) = Data(0) And &HFD
                End If
            End Set
        End Property

        <Category("Display")>
        Property TrendEnable() As Boolean
            Get
                Dim Retval As Boolean

                If Data(0) And 4 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or 4
                Else
                    Data(0) = Data(0) And &HFB
                End If
            End Set
        End Property

        <Category("Device")>
        Property EnableHumiLimit() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(0) And &H40) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or &H40
                Else
                    Data(0) = Data(0) And &HBF
                End If
            End Set
        End Property
        <Category("UserProtocol")>
        Property MonologEnable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(0) And &H80) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or &H80
                Else
                    Data(0) = Data(0) And &H7F
                End If
            End Set
        End Property
#End Region

#Region "Properties/Group.."
        ''' <summary>
        ''' Enum properties cast the raw byte without checking, so an unexpected byte shows as a
        ''' number. Setters store the enum's value as the byte.
        ''' </summary>
        <Category("Relais")>
        Property Relais1() As eRelais
            Get
                Return CType(Data(eAdr.Relais1), eRelais)
            End Get
            Set(ByVal Value As eRelais)
                Data(eAdr.Relais1) = Value
            End Set
        End Property
        <Category("Relais")>
        Property Relais1Alarm() As eRelaisAlarm
            Get
                Return CType(Data(eAdr.Relais1Alarm), eRelaisAlarm)
            End Get
            Set(ByVal Value As eRelaisAlarm)
                Data(eAdr.Relais1Alarm) = Value
            End Set
        End Property
        <Category("Relais")>
        Property Relais2() As eRelais
            Get
                Return CType(Data(eAdr.Relais2), eRelais)
            End Get
            Set(ByVal Value As eRelais)
                Data(eAdr.Relais2) = Value
            End Set
        End Property
        <Category("Relais")>
        Property Relais2Alarm() As eRelaisAlarm
            Get
                Return CType(Data(eAdr.Relais2Alarm), eRelaisAlarm)
            End Get
            Set(ByVal Value As eRelaisAlarm)
                Data(eAdr.Relais2Alarm) = Value
            End Set
        End Property

        <Category("Device")>
        Property Calculation() As eCalculation
            Get
                Return CType(Data(eAdr.CalcSelect), eCalculation)
            End Get
            Set(ByVal Value As eCalculation)
                Data(eAdr.CalcSelect) = Value
            End Set
        End Property

        <Category("Unit")>
        Property UnitTemp() As eTempUnit
            Get
                Return CType(Data(eAdr.UnitTemp), eTempUnit)
            End Get
            Set(ByVal Value As eTempUnit)
                Data(eAdr.UnitTemp) = Value
            End Set
        End Property

        ''' <summary>
        ''' Bytes other than 0 and 1 give "?".
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        ReadOnly Property TempUnitString() As String
            Get
                If UnitTemp = eTempUnit.Celcius Then
                    Return "°C"
                ElseIf UnitTemp = eTempUnit.Farenheit Then
                    Return "°F"
                Else
                    Return "?"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only dew point and frost point are temperatures, so only they borrow the temperature
        ''' unit; every other calculation returns an empty string.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        ReadOnly Property CalcUnitString() As String
            Get
                If Calculation = eCalculation.CALC_DEWPOINT_DP Or Calculation = eCalculation.CALC_FROSTPOINT_FP Then
                    Return TempUnitString
                Else
                    Return ""
                End If
            End Get
        End Property

        <Category("Display")>
        Property BacklightTimeout() As Byte
            Get
                Return Data(eAdr.LedTimeout)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.LedTimeout) = Value
            End Set
        End Property
        <Category("Display")>
        Property DisplayMode() As eDisplayMode
            Get
                Return CType(Data(eAdr.LcdMode), eDisplayMode)
            End Get
            Set(ByVal Value As eDisplayMode)
                Data(eAdr.LcdMode) = Value
            End Set
        End Property
        <Category("Display")>
        Property DisplayAccuracy() As Byte
            Get
                Return Data(eAdr.LcdAccuracy)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.LcdAccuracy) = Value
            End Set
        End Property

        <Category("Display")>
        Property DisplayKontrast() As Byte
            Get
                Return Data(eAdr.LcdKontrast)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.LcdKontrast) = Value
            End Set
        End Property
        <Category("Display")>
        Property BacklightMode() As eBacklight
            Get
                Return CType(Data(eAdr.LCDBacklight), eBacklight)
            End Get
            Set(ByVal Value As eBacklight)
                Data(eAdr.LCDBacklight) = CType(Value, eBacklight)
            End Set
        End Property

        ''' <summary>
        ''' Maps only the Out1Endstufe byte. The Out2Endstufe byte at offset 8 has no property and
        ''' keeps its read value.
        ''' </summary>
        <Category("Output")>
        Property Endstufe() As eEndstufe
            Get
                Return CType(Data(eAdr.Out1Endstufe), eEndstufe)
            End Get
            Set(ByVal Value As eEndstufe)
                Data(eAdr.Out1Endstufe) = Value
            End Set
        End Property

        <Category("Output")>
        Property Out1Select() As eDataSelect
            Get
                Return CType(Data(eAdr.Out1Select), eDataSelect)
            End Get
            Set(ByVal Value As eDataSelect)
                Data(eAdr.Out1Select) = Value
            End Set
        End Property

        ''' <summary>
        ''' Signed two-byte values in BitConverter's byte order, stored whole without scaling.
        ''' </summary>
        <Category("Output")>
        Property Out1Low() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.Out1Low)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.Out1Low) = tmp(0)
                Data(eAdr.Out1Low + 1) = tmp(1)
            End Set
        End Property

        <Category("Output")>
        Property Out1Hi() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.Out1Hi)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.Out1Hi) = tmp(0)
                Data(eAdr.Out1Hi + 1) = tmp(1)
            End Set
        End Property


        <Category("Output")>
        Property Out2Select() As eDataSelect
            Get
                Return CType(Data(eAdr.Out2Select), eDataSelect)
            End Get
            Set(ByVal Value As eDataSelect)
                Data(eAdr.Out2Select) = Value
            End Set
        End Property

        <Category("Output")>
        Property Out2Low() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.Out2Low)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.Out2Low) = tmp(0)
                Data(eAdr.Out2Low + 1) = tmp(1)
            End Set
        End Property

        <Category("Output")>
        Property Out2Hi() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.Out2Hi)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.Out2Hi) = tmp(0)
                Data(eAdr.Out2Hi + 1) = tmp(1)
            End Set
        End Property

        ''' <summary>
        ''' The ADC limits are also plain signed two-byte values.
        ''' </summary>
        <Category("Relais")>
        Property ADC1Low() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.ADC1Low)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.ADC1Low) = tmp(0)
                Data(eAdr.ADC1Low + 1) = tmp(1)
            End Set
        End Property

        <Category("Relais")>
        Property ADC1Hi() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.ADC1Hi)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.ADC1Hi) = tmp(0)
                Data(eAdr.ADC1Hi + 1) = tmp(1)
            End Set
        End Property

        <Category("Relais")>
        Property ADC2Low() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.ADC2Low)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.ADC2Low) = tmp(0)
                Data(eAdr.ADC2Low + 1) = tmp(1)
            End Set
        End Property
        <Category("Relais")>
        Property ADC2Hi() As Short
            Get
                Return BitConverter.ToInt16(Data, eAdr.ADC2Hi)
            End Get
            Set(ByVal Value As Short)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Data(eAdr.ADC2Hi) = tmp(0)
                Data(eAdr.ADC2Hi + 1) = tmp(1)
            End Set
        End Property

        ''' <summary>
        ''' The enable flag is bit 0x10 of Data(0); the value is the float at Fix1.
        ''' </summary>
        <Category("FixValueHumi")>
        Property FixValue1Enable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(0) And &H10) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or &H10
                Else
                    Data(0) = Data(0) And &HEF
                End If
            End Set
        End Property
        <Category("FixValueHumi")>
        Property FixValue1() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Fix1)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Fix1, 4)
            End Set
        End Property
        ''' <summary>
        ''' The enable flag is bit 0x20 of Data(0); the value is the float at Fix2.
        ''' </summary>
        <Category("FixValueTemp")>
        Property FixValue2Enable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(0) And &H20) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(0) = Data(0) Or &H20
                Else
                    Data(0) = Data(0) And &HDF
                End If
            End Set
        End Property
        <Category("FixValueTemp")>
        Property FixValue2() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Fix2)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Fix2, 4)
            End Set
        End Property

        ''' <summary>
        ''' The three alarm enables are bits 0x01, 0x02 and 0x04 of Data(1). Each alarm has low,
        ''' high and hysteresis floats, 12 bytes per alarm.
        ''' </summary>
        <Category("Alarm Humi")>
        Property Alarm1Enable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(1) And 1) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(1) = Data(1) Or 1
                Else
                    Data(1) = Data(1) And &HFE
                End If
            End Set
        End Property

        <Category("Alarm Humi")>
        Property Alarm1Low() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm1Lo)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm1Lo, 4)
            End Set
        End Property
        <Category("Alarm Humi")>
        Property Alarm1Hi() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm1Hi)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm1Hi, 4)
            End Set
        End Property
        <Category("Alarm Humi")>
        Property Alarm1Hy() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm1Hy)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm1Hy, 4)
            End Set
        End Property

        <Category("Alarm Temp")>
        Property Alarm2Enable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(1) And 2) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(1) = Data(1) Or 2
                Else
                    Data(1) = Data(1) And &HFD
                End If
            End Set
        End Property

        <Category("Alarm Temp")>
        Property Alarm2Low() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm2Lo)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm2Lo, 4)
            End Set
        End Property
        <Category("Alarm Temp")>
        Property Alarm2Hi() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm2Hi)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm2Hi, 4)
            End Set
        End Property
        <Category("Alarm Temp")>
        Property Alarm2Hy() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm2Hy)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm2Hy, 4)
            End Set
        End Property

        <Category("Alarm Calc")>
        Property Alarm3Enable() As Boolean
            Get
                Dim Retval As Boolean

                If (Data(1) And 4) > 0 Then Retval = True
                Return Retval
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(1) = Data(1) Or 4
                Else
                    Data(1) = Data(1) And &HFB
                End If
            End Set
        End Property

        <Category("Alarm Calc")>
        Property Alarm3Low() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm3Lo)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm3Lo, 4)
            End Set
        End Property
        <Category("Alarm Calc")>
        Property Alarm3Hi() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm3Hi)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm3Hi, 4)
            End Set
        End Property
        <Category("Alarm Calc")>
        Property Alarm3Hy() As Single
            Get
                Return BitConverter.ToSingle(Data, eAdr.Alarm3Hy)
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(Arr, 0, Data, eAdr.Alarm3Hy, 4)
            End Set
        End Property


        ''' <summary>
        ''' Relay hysteresis and setpoints are signed two-byte values in tenths, so 1.5 is stored as
        ''' 15. The conversion rounds to the nearest tenth and overflows outside about plus or minus
        ''' 3276.7.
        ''' </summary>
        <Category("Relais")>
        Property Relais1Hysterese() As Single
            Get
                Dim tmp As Int16

                tmp = BitConverter.ToInt16(Data, eAdr.Relais1Hy)

                Return tmp / 10
            End Get
            Set(ByVal Value As Single)
                Dim Arr() As Byte
                Dim tmp As Int16

                tmp = Value * 10
                Arr = BitConverter.GetBytes(tmp)

                Data(eAdr.Relais1Hy) = Arr(0)
                Data(eAdr.Relais1Hy + 1) = Arr(1)
            End Set
        End Property
        <Category("Relais")>
        Property Relais2Hysterese() As Single
            Get
                Dim tmp As Int16

                tmp = BitConverter.ToInt16(Data, eAdr.Relais2Hy)

                Return tmp / 10
            End Get
            Set(value As Single)
                Dim Arr() As Byte
                Dim tmp As Int16

                tmp = value * 10
                Arr = BitConverter.GetBytes(tmp)

                Data(eAdr.Relais2Hy) = Arr(0)
                Data(eAdr.Relais2Hy + 1) = Arr(1)
            End Set
        End Property

        <Category("Relais")>
        Property Relais1Setpoint() As Single
            Get
                Dim tmp As Int16

                tmp = BitConverter.ToInt16(Data, eAdr.Relais1Th)

                Return tmp / 10
            End Get
            Set(Value As Single)
                Dim Arr() As Byte
                Dim tmp As Int16

                tmp = Value * 10
                Arr = BitConverter.GetBytes(tmp)

                Data(eAdr.Relais1Th) = Arr(0)
                Data(eAdr.Relais1Th + 1) = Arr(1)
            End Set
        End Property

        <Category("Relais")>
        Property Relais2Setpoint() As Single
            Get
                Dim tmp As Int16

                tmp = BitConverter.ToInt16(Data, eAdr.Relais2Th)

                Return tmp / 10
            End Get
            Set(value As Single)
                Dim Arr() As Byte
                Dim tmp As Int16

                tmp = value * 10
                Arr = BitConverter.GetBytes(tmp)

                Data(eAdr.Relais2Th) = Arr(0)
                Data(eAdr.Relais2Th + 1) = Arr(1)
            End Set
        End Property

        ''' <summary>
        ''' Two ASCII bytes padded with spaces. The getter trims them, so an all-space unit reads as
        ''' "".
        ''' </summary>
        <Category("Unit")>
        Property HumiUnit() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, eAdr.UnitHumi, 2).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(2)
                Enc.GetBytes(Value, 0, 2, Data, eAdr.UnitHumi)
            End Set
        End Property

        ''' <summary>
        ''' Twelve ASCII bytes, space-padded and trimmed like the other texts. Longer input is cut
        ''' to twelve characters.
        ''' </summary>
        <Category("Device")>
        Property Description() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, eAdr.Descrition, 12).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(12)
                Enc.GetBytes(Value, 0, 12, Data, eAdr.Descrition)
            End Set
        End Property

        <Category("Relais")>
        Property Relais1Desc() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, eAdr.Relais1Desc, 12).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(12)
                Enc.GetBytes(Value, 0, 12, Data, eAdr.Relais1Desc)
            End Set
        End Property
        <Category("Relais")>
        Property Relais2Desc() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, eAdr.Relais2Desc, 12).Trim
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(12)
                Enc.GetBytes(Value, 0, 12, Data, eAdr.Relais2Desc)
            End Set
        End Property

        ''' <summary>
        ''' Stored as one byte; eProtocollMode lists the named values.
        ''' </summary>
        <Category("UserProtocol")>
        Property ProtocolMode() As eProtocollMode
            Get
                Return CType(Data(eAdr.ProtocollMode), eProtocollMode)
            End Get
            Set(ByVal Value As eProtocollMode)
                Data(eAdr.ProtocollMode) = Value
            End Set
        End Property
        <Category("UserProtocol")>
        Property StartChar() As Byte
            Get
                Return Data(eAdr.StartChar)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.StartChar) = Value
            End Set
        End Property
        <Category("UserProtocol")>
        Property StopChar() As Byte
            Get
                Return Data(eAdr.Stopchar)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.Stopchar) = Value
            End Set
        End Property

        <Category("UserProtocol")>
        Property UserData1() As eDataSelect
            Get
                Return CType(Data(eAdr.UserData1), eDataSelect)
            End Get
            Set(ByVal Value As eDataSelect)
                Data(eAdr.UserData1) = Value
            End Set
        End Property
        <Category("UserProtocol")>
        Property UserData2() As eDataSelect
            Get
                Return CType(Data(eAdr.UserData2), eDataSelect)
            End Get
            Set(ByVal Value As eDataSelect)
                Data(eAdr.UserData2) = Value
            End Set
        End Property
        <Category("UserProtocol")>
        Property UserData3() As eDataSelect
            Get
                Return CType(Data(eAdr.UserData3), eDataSelect)
            End Get
            Set(ByVal Value As eDataSelect)
                Data(eAdr.UserData3) = Value
            End Set
        End Property

        ''' <summary>
        ''' Only a byte of exactly 1 means protected; 0, 0xFF and any other value read as
        ''' unprotected. It is excluded from XML serialization together with Password.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Protection() As Boolean Implements IWriteProtection.Protection
            Get
                If Data(eAdr.LockStatus) = 1 Then Return True

                Return False
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(eAdr.LockStatus) = 1
                Else
                    Data(eAdr.LockStatus) = 0
                End If
            End Set
        End Property
        ''' <summary>
        ''' Eight ASCII bytes, padded with spaces on writing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Password() As String Implements IWriteProtection.Password
            Get
                Dim Enc As New System.Text.ASCIIEncoding
                Dim Retval As String

                ' Zero bytes are trimmed first, so a field of zero bytes reads as "".
                Retval = Enc.GetString(Data, eAdr.LockPassword, 8).Trim(Chr(0))

                ' A nonempty string compares greater than "", so spaces are also trimmed only in
                ' that case.
                If Retval > "" Then Retval = Retval.Trim

                Return Retval
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(8)
                Enc.GetBytes(Value, 0, 8, Data, eAdr.LockPassword)
            End Set
        End Property

        <Category("UserProtocol")>
        Property UserDataSeparator() As Byte
            Get
                Return Data(eAdr.UserDataSeparator)
            End Get
            Set(ByVal Value As Byte)
                Data(eAdr.UserDataSeparator) = Value
            End Set
        End Property

        ''' <summary>
        ''' Four ASCII bytes, padded and trimmed with zero characters rather than spaces, so a space
        ''' inside the query string is kept.
        ''' </summary>
        <Category("UserProtocol")>
        Property QueryString() As String
            Get
                Dim Enc As New System.Text.ASCIIEncoding

                Return Enc.GetString(Data, eAdr.QueryString, 4).Trim(Chr(0))
            End Get
            Set(ByVal Value As String)
                Dim Enc As New System.Text.ASCIIEncoding

                Value = Value.PadRight(4, Chr(0))
                Enc.GetBytes(Value, 0, 4, Data, eAdr.QueryString)
            End Set
        End Property
#End Region


#Region "ICommandSet"
        ''' <summary>
        ''' Reads the whole block: "ERD 0;052;155;".
        ''' </summary>
        Public Overrides ReadOnly Property ReadCommand() As String
            Get
                Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim i As Integer
                ' 155 bytes need six 26-byte strings (indices 0 to 5) plus one slot for TST, seven
                ' in all, matching GetData.
                Dim Retval(Math.Floor(LENGTH / 26) + 1) As String

                For i = 0 To Retval.Length - 2
                    Retval(i) = "EWR"
                Next
                ' After the loop, i equals the last index, 6.
                Retval(i) = "TST"

                Return Retval
            End Get
        End Property

        Public Overrides Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                Dim i As Integer

                ' Only a complete reply of 155 values plus the trailing empty piece is taken. Any
                ' other length leaves Data unchanged.
                If iStr.Length = LENGTH + 1 Then
                    For i = 0 To iStr.Length - 2
                        Data(i) = Val(iStr(i))
                    Next
                End If
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        Public Function GetData() As String() Implements IWriteProperty.GetData
            ' Same size as WriteCommand: six data strings and the TST parameter.
            Dim Retval(Math.Floor(LENGTH / 26) + 1) As String
            Dim i, c As Integer
            Try
                For i = 0 To Retval.Length - 2
                    ' Addresses run 0052, 0078, 0104, 0130, 0156 and 0182. The last string holds
                    ' 25 bytes because the inner loop stops at LENGTH.
                    Retval(i) = "0" & ";" & Format(ADDRESS + i * 26, "0000") & ";"

                    For c = 0 To 25
                        If i * 26 + c >= LENGTH Then Exit For

                        Retval(i) = Retval(i) & Format(Data(i * 26 + c), "000") & ";"
                    Next
                Next

                ' After the loop, i is 6, the last slot. This parameter pairs with the TST command
                ' there, and its leading 5 equals DeviceTest.eTest.InitProperties.
                Retval(i) = "5" & ";" & "0" & ";" & "0" & ";"
                Return Retval
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                ' On an error, the partly filled array is returned.
                Return Retval 'exception
            End Try
        End Function

        ''' <summary>
        ''' Builds a list of names to hide, each followed by a comma, from the flags of the
        ''' DeviceMFG passed in. Entries are property names such as FixValue1 and Out1Select, or
        ''' category names such as Relais, Display and Output, and the same name can appear twice.
        ''' </summary>
        Public Function GetHiddenProperties(ByVal factoryObject As IReadProperty) As String Implements IHiddenProperties.GetHiddenProperties
            Dim mfg As DeviceMFG

            ' The argument is converted implicitly, so it must be a DeviceMFG; any other
            ' IReadProperty raises a cast error.
            mfg = factoryObject

            Dim HiddenProperties As New System.Text.StringBuilder

            ' Example: with Simulator set and HumiMeasure clear, FixValue1Enable is added twice,
            ' once from each test.
            If mfg.Simulator = True Then
                HiddenProperties.Append("FixValue1Enable,FixValue2Enable,")
            End If
            If mfg.HumiMeasure = False Then
                HiddenProperties.Append("FixValue1Enable,FixValue1,")
            End If
            If mfg.FixedValues = False Then
                HiddenProperties.Append("FixValue,")
            End If
            ' Relay settings are hidden only when both relay flags are clear.
            If mfg.Relais1 = False And mfg.Relais2 = False Then
                HiddenProperties.Append("Relais,")
            End If
            ' Without an LCD the whole Display category is hidden. Without a backlight, only
            ' BacklightTimeout is hidden.
            If mfg.LCD = False Then
                HiddenProperties.Append("Display,")
            End If
            If mfg.Backlight = False Then
                HiddenProperties.Append("BacklightTimeout,")
            End If
            ' Endstufe is hidden when the quartz marker is set or HighVoltageVCC is clear.
            If (mfg.Quartz2MHz = True Or mfg.HighVoltageVCC = False) Then
                HiddenProperties.Append("Endstufe,")
            End If

            ' With no analog outputs, the whole Output category is hidden. With only one missing,
            ' just that output's three properties are hidden.
            If mfg.AnalogOut1 = False And mfg.AnalogOut2 = False Then
                HiddenProperties.Append("Output,")
            ElseIf mfg.AnalogOut1 = False Then
                HiddenProperties.Append("Out1Select,Out1Low,Out1Hi,")
            ElseIf mfg.AnalogOut2 = False Then
                HiddenProperties.Append("Out2Select,Out2Low,Out2Hi,")
            End If

            Return HiddenProperties.ToString
        End Function
#End Region
        ''' <summary>
        ''' Allocates LENGTH bytes and fills Description and HumiUnit with spaces, so those texts
        ''' start as printable ASCII.
        ''' </summary>
        Public Sub New()
            ReDim Data(LENGTH - 1)
            Me.Description = Space(12)
            Me.HumiUnit = Space(2)
        End Sub

    End Class

    ''' <summary>
    ''' Holds the fields of the RDSX status reply as strings, not bytes; properties convert single
    ''' fields with Val or return them as text. The request has no address, so InitReadCommands
    ''' produces the one RDSX request.
    ''' </summary>
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    <Description("Status Info")>
    Public Class DeviceStatusInfo
        Implements IReadProperty
        Implements ILimitedReadLength

        ' B(0) = Akku in %
        ' B(1) = Qualität der Sensoren
        ' B(2) = Auswahl ob Werte aktuell sind
        ' B(3) = Anzeige Eingeschaltet
        ' B(4) = Logging Ist Eingeschaltet
        ' B(5) = Akku wird gemessen
        ' B(6) = Language
        ' B(7) = Geräte gesperrt
        ' B(8) = Daten verschlüsselt/Passwort
        Protected Data() As String

        ''' <summary>
        ''' A constant request with no address or length.
        ''' </summary>
        Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return "RDSX"
            End Get
        End Property

        <Browsable(False)>
        Public Property ReadCommands() As List(Of String) Implements ILimitedReadLength.ReadCommands

        ''' <summary>
        ''' The reply length limit is not used; the single request is added.
        ''' </summary>
        Public Sub InitReadCommands(ByVal maxReadLength As Integer) Implements ILimitedReadLength.InitReadCommands

            ReadCommands = New List(Of String)
            ReadCommands.Add("RDSX")
        End Sub

        Public Sub SetData(ByRef dataString As String, ByVal partIndex As Integer) Implements ILimitedReadLength.SetData

            SetData(dataString)
        End Sub

#Region "Properties/Read"
        ''' <summary>
        ''' Val returns 0 for a non-numeric field, so numeric properties never throw on odd text.
        ''' </summary>
        <Category("Device")>
        ReadOnly Property Battery() As Integer
            Get
                Return Val(Data(0))
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property Quality() As Integer
            Get
                Return Val(Data(1))
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property Aquired() As Integer
            Get
                Return Val(Data(2))
            End Get
        End Property
        ''' <summary>
        ''' Display, Logging and WriteProtect are true only when their field's value is exactly 1.
        ''' </summary>
        <Category("Device")>
        ReadOnly Property Display() As Boolean
            Get
                If Val(Data(3)) = 1 Then Return True Else Return False
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property Logging() As Boolean
            Get
                If Val(Data(4)) = 1 Then Return True Else Return False
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property PowerupTime() As Byte
            Get
                Return Val(Data(5))
            End Get
        End Property
        ''' <summary>
        ''' Language and Password return the field text unchanged, "?" until a read.
        ''' </summary>
        <Category("Device")>
        ReadOnly Property Language() As String
            Get
                Return Data(6)
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property WriteProtect() As Boolean
            Get
                If Val(Data(7)) = 1 Then Return True Else Return False
            End Get
        End Property
        <Category("Device")>
        ReadOnly Property Password() As String
            Get
                Return Data(8)
            End Get
        End Property
#End Region

#Region "ICommandset"
        ''' <summary>
        ''' Takes the reply fields, in order, into Data.
        ''' </summary>
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Data = DataString.Split(";")

            ' A short reply is padded to nine entries so the properties can index fields 0 to 8.
            ' The added entries are Nothing.
            If Data.Length < 9 Then ReDim Preserve Data(8)

            'X der Akkuanzeige entfernen
            If Data(0)(0) = "X" Then Data(0) = Data(0).Remove(0, 1)
        End Sub
#End Region
        ''' <summary>
        ''' Nine starting values so the properties work before any read: "0" for the numbers and "?"
        ''' for Language and Password.
        ''' </summary>
        Public Sub New()
            ReDim Data(8)

            Data(0) = "0"
            Data(1) = "0"
            Data(2) = "0"
            Data(3) = "0"
            Data(4) = "0"
            Data(5) = "0"
            Data(6) = "?"
            Data(7) = "0"
            Data(8) = "?"
        End Sub

    End Class

    ''' <summary>
    ''' Carries one test command: the test number, a parameter string, the result fields, and a
    ''' delay value chosen per test.
    ''' </summary>
    <Description("Test")>
    Public Class DeviceTest
        Implements ITestCommand

        ''' <summary>
        ''' 400 by default, 0 for SetPin and Reset, and 4000 for MeasureQuality.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property TestDelay() As Integer Implements ITestCommand.TestDelay
            Get
                Dim Retval As Integer

                Retval = 400

                If m_TestNumber = eTest.SetPin Then Retval = 0
                If m_TestNumber = eTest.Reset Then Retval = 0
                If m_TestNumber = eTest.MeasureQuality Then Retval = 4000

                Return Retval
            End Get
        End Property

        ''' <summary>
        ''' Values count up from 0 with two jumps: ReadADC is set to 3 and SetPin to 16, so 2 and 15
        ''' have no member. This makes InitProperties 5, EraseEepromInternal 13 and SetHeating 23.
        ''' </summary>
        Public Enum eTest
            SetTestMode
            Reset
            ReadADC = 3
            ASICTestregister
            InitProperties
            OutputMainClock
            UpdateKontrast
            SetDAC
            ReadHumiCounts
            ReadAllRawValues
            ReadTempCounts
            EnableWriteProtection
            EraseEepromInternal
            ReadKeys
            SetPin = 16
            SetEndstufe
            SleepMode
            SetRingClock
            MeasureQuality
            GetVersion
            SetGuardingLCAsic
            SetHeating
        End Enum

        ''' <summary>
        ''' TestNumber and Test share m_TestNumber. TestNumber exposes it as a plain Integer for
        ''' ITestCommand, and Test as the enum.
        ''' </summary>
        <BrowsableAttribute(False)>
        Public Property TestNumber() As Integer Implements ITestCommand.TestNumber
            Get
                Return m_TestNumber
            End Get
            Set(ByVal Value As Integer)
                m_TestNumber = Value
            End Set
        End Property

        Public Overridable Property Test() As eTest
            Get
                Return m_TestNumber
            End Get
            Set(ByVal Value As eTest)
                m_TestNumber = Value
            End Set
        End Property

        ''' <summary>
        ''' Friend access lets other code in the same assembly set the test directly.
        ''' </summary>
        Friend m_TestNumber As eTest

        Private m_Parameter As String
        Private m_TestResult() As String

        ''' <summary>
        ''' Parameter and Result are plain storage; nothing here formats or parses them.
        ''' </summary>
        Property Parameter() As String Implements ITestCommand.Parameter
            Get
                Return m_Parameter
            End Get
            Set(ByVal Value As String)
                m_Parameter = Value
            End Set
        End Property
        Property Result() As String() Implements ITestCommand.Result
            Get
                Return m_TestResult
            End Get
            Set(ByVal Value As String())
                m_TestResult = Value
            End Set
        End Property

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Mirrors the 31-byte block at address 1856: simulated humidity and temperature, limits, three
    ''' coefficients, timing bytes, flags and default quality bounds.
    ''' </summary>
    <Serializable()>
    <TypeConverterAttribute(GetType(ExpandableObjectConverter))>
    <DescriptionAttribute("SensorQuality")>
    Public Class DeviceSensorQuality
        Implements IReadProperty
        Implements IWriteProperty

        ''' <summary>
        ''' 31 bytes at 1856: two 2-byte values, five floats from 4 to 23, then single bytes from 24
        ''' to 30.
        ''' </summary>
        Private Const ADDRESS As Integer = 1856
        Private Const LENGTH As Integer = 31
        Private Data() As Byte


        ''' <summary>
        ''' Signed two-byte hundredths at 0 and 2, so 45.67 is stored as 4567. Values beyond about
        ''' plus or minus 327.67 overflow the Short.
        ''' </summary>
        Public Property HumiSimulation() As Single
            Get
                Dim tmp As Short
                tmp = BitConverter.ToInt16(Data, 0)
                Return tmp / 100.0
            End Get
            Set(ByVal Value As Single)
                Dim tmp As Short = Value * 100
                Dim TmpArr() As Byte = BitConverter.GetBytes(tmp)

                Array.Copy(TmpArr, 0, Data, 0, 2)
            End Set
        End Property

        Public Property TempSimulation() As Single
            Get
                Dim tmp As Short
                tmp = BitConverter.ToInt16(Data, 2)
                Return tmp / 100.0
            End Get
            Set(ByVal Value As Single)
                Dim tmp As Short = Value * 100
                Dim TmpArr() As Byte = BitConverter.GetBytes(tmp)

                Array.Copy(TmpArr, 0, Data, 2, 2)
            End Set
        End Property

        Public Property KompensationLimit() As Single
            Get
                Return BitConverter.ToSingle(Data, 4)
            End Get
            Set(ByVal Value As Single)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(tmp, 0, Data, 4, 4)
            End Set
        End Property

        Public Property AlarmLimit() As Single
            Get
                Return BitConverter.ToSingle(Data, 8)
            End Get
            Set(ByVal Value As Single)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(tmp, 0, Data, 8, 4)
            End Set
        End Property

        Public Property CoefficientA() As Single
            Get
                Return BitConverter.ToSingle(Data, 12)
            End Get
            Set(ByVal Value As Single)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(tmp, 0, Data, 12, 4)
            End Set
        End Property
        Public Property CoefficientB() As Single
            Get
                Return BitConverter.ToSingle(Data, 16)
            End Get
            Set(ByVal Value As Single)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(tmp, 0, Data, 16, 4)
            End Set
        End Property
        Public Property CoefficientC() As Single
            Get
                Return BitConverter.ToSingle(Data, 20)
            End Get
            Set(ByVal Value As Single)
                Dim tmp() As Byte = BitConverter.GetBytes(Value)

                Array.Copy(tmp, 0, Data, 20, 4)
            End Set
        End Property

        Public Property Frequency() As Byte
            Get
                Return Data(24)
            End Get
            Set(ByVal Value As Byte)
                Data(24) = Value
            End Set
        End Property

        Public Property MinHumidity() As Byte
            Get
                Return Data(25)
            End Get
            Set(ByVal Value As Byte)
                Data(25) = Value
            End Set
        End Property

        Public Property Interval() As Byte
            Get
                Return Data(26)
            End Get
            Set(ByVal Value As Byte)
                Data(26) = Value
            End Set
        End Property
        ''' <summary>
        ''' Byte 27 holds Enable in bit 0x01 and EnableCompensation in bit 0x02. The other bits are
        ''' kept when either flag is set.
        ''' </summary>
        Public Property Enable As Boolean
            Get
                If (Data(27) And 1) = 1 Then Return True Else Return False
            End Get
            Set(value As Boolean)
                If value = True Then
                    Data(27) = Data(27) Or 1
                Else
                    Data(27) = Data(27) And &HFE
                End If
            End Set
        End Property
        Public Property EnableCompensation As Boolean
            Get
                If (Data(27) And 2) = 2 Then Return True Else Return False
            End Get
            Set(value As Boolean)
                If value = True Then
                    Data(27) = Data(27) Or 2
                Else
                    Data(27) = Data(27) And &HFD
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the bit flags, byte 28 is a whole-byte switch: only exactly 1 reads as true, and
        ''' the setter writes 1 or 0.
        ''' </summary>
        Public Property EnableSimulation() As Boolean
            Get
                If Data(28) = 1 Then Return True Else Return False
            End Get
            Set(ByVal Value As Boolean)
                If Value = True Then
                    Data(28) = 1
                Else
                    Data(28) = 0
                End If
            End Set
        End Property

        ''' <summary>
        ''' One byte in tenths, so 2.5 is stored as 25. Values above about 25.5 or below 0 overflow
        ''' the byte conversion.
        ''' </summary>
        Public Property DefaultQualityLow() As Single
            Get
                Return Data(29) / 10.0
            End Get
            Set(ByVal Value As Single)
                Data(29) = Value * 10
            End Set
        End Property

        Public Property DefaultQualityHigh() As Single
            Get
                Return Data(30) / 10.0
            End Get
            Set(ByVal Value As Single)
                Data(30) = Value * 10
            End Set
        End Property

#Region "ICommandset"
        ''' <summary>
        ''' Gives "ERD 0;1856;031;"; the "000" format only sets a minimum width.
        ''' </summary>
        Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
            Get
                Return "ERD 0;" & Format(ADDRESS, "000") & ";" & Format(LENGTH, "000") & ";"
            End Get
        End Property

        ''' <summary>
        ''' 31 bytes need two 26-byte strings, matching GetData.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim Retval(Math.Floor(LENGTH / 26)) As String
                Dim i As Integer

                For i = 0 To Retval.Length - 1
                    Retval(i) = "EWR"
                Next

                Return Retval
            End Get
        End Property

        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim iStr() As String = DataString.Split(";")
                Dim i As Integer

                ' Only a reply of 31 values plus the trailing empty piece is accepted.
                If iStr.Length = LENGTH + 1 Then

                    For i = 0 To iStr.Length - 2
                        Data(i) = Val(iStr(i))
                    Next
                End If
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' Two strings: 26 bytes at 1856 and the last 5 at 1882.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim Retval(Math.Floor(LENGTH / 26)) As String
            Dim i, c As Integer
            Try
                For i = 0 To Retval.Length - 1
                    Retval(i) = "0" & ";" & Format(ADDRESS + i * 26, "0000") & ";"

                    For c = 0 To 25
                        If i * 26 + c >= LENGTH Then Exit For

                        Retval(i) = Retval(i) & Format(Data(i * 26 + c), "000") & ";"
                    Next
                Next
                Return Retval
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                Return Retval
            End Try
        End Function
#End Region
        ''' <summary>
        ''' MyBase.New calls Object's constructor. Data gets its 31 bytes here, so properties work
        ''' before any read.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ReDim Data(LENGTH - 1)

        End Sub
    End Class


End Class
