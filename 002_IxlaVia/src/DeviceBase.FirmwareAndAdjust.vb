' Turns firmware images into a queue of device write commands, and builds a probe-adjustment
' command record. A .hex file or a firmware container is parsed into compact hex write entries,
' limited to the flash window between the code and checksum addresses and ended by a recomputed
' checksum entry. PrepareWriteData then wraps these entries into parallel command and data lists,
' which WriteCommand and GetData expose through IWriteProperty. A load must succeed before those
' lists hold anything. The HF5 variant only moves the code start address. DeviceAdjust stands
' apart: its four settable values are flattened into one semicolon-separated record sent with a
' fixed command.
Imports System.IO
Imports System.ComponentModel

Partial Public Class DeviceBase
    <Description("FirmwareUpdate GalriDor")>
    Public Class FirmwareUpdate
        Implements IWriteProperty

        ''' <summary>
        ''' Start of the flashed window (inclusive); data records below it are dropped. The load
        ''' methods read it through the overridable property, so a variant can shift it.
        ''' </summary>
        Public Overridable Property FlashAdress_Code As Integer = &H800
        ''' <summary>
        ''' End of the flashed window (exclusive), and also the address at which the computed
        ''' checksum entry is written.
        ''' </summary>
        Public Overridable Property FlashAdress_Checksum As Integer = &H7FE0

#Region "LoadFile"
        ''' <summary>
        ''' Chooses the parser by file extension, ignoring case. A .hex file is parsed with entries
        ''' capped at 48 bytes and the 'S' start marker, and a .rof container goes through
        ''' LoadFirmware. Any other extension returns False and leaves the previously prepared lists
        ''' untouched.
        ''' </summary>
        Public Function LoadFile(fileName As String) As Boolean
            Dim retValue As Boolean
            Try
                If Path.GetExtension(fileName).ToLower = ".rof" Then
                    Dim FirmwareData As FirmwareContainer = FirmwareContainer.LoadFromFile(fileName)
                    retValue = LoadFirmware(FirmwareData)
                ElseIf Path.GetExtension(fileName).ToLower = ".hex" Then
                    Dim sr As String = File.ReadAllText(fileName)
                    Dim StringList As New List(Of String)
                    retValue = ReadHexFile2(StringList, sr, 48, FlashAdress_Code, FlashAdress_Checksum)
                    ' The command lists are rebuilt only on success, so a failed parse keeps the
                    ' earlier ones.
                    If retValue Then PrepareWriteData(StringList, "S"c)
                End If
                Return retValue

            Catch ex As Exception
                ' Errors are reported and turned into False rather than passed to the caller.
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                Return False
            End Try
        End Function

        Public Function LoadFirmware(data As FirmwareContainer) As Boolean
            Dim StringList As New List(Of String)
            Try
                Dim flashAddrChecksum As Integer = FlashAdress_Checksum
                Dim flashAddrCode As Integer = FlashAdress_Code
                Dim retValue As Boolean
                ' A container address of zero or less means this class's default is used.
                If data.FlashAdress_Code > 0 Then
                    flashAddrCode = data.FlashAdress_Code
                End If
                If data.FlashAdress_Checksum > 0 Then
                    flashAddrChecksum = data.FlashAdress_Checksum
                End If
                ' The start character selects the merge limit: 'S' always uses 48 bytes, while 'L'
                ' uses the container's own limit.
                If data.StartChar = "S" Then
                    retValue = ReadHexFile2(StringList, data.FirmwareData, 48, flashAddrCode, flashAddrChecksum)
                ElseIf data.StartChar = "L" Then
                    ' Raises the limit to at least 48 and writes that value back into the caller's
                    ' container.
                    If data.MaxLineLenght < 48 Then data.MaxLineLenght = 48
                    retValue = ReadHexFile2(StringList, data.FirmwareData, data.MaxLineLenght, flashAddrCode, flashAddrChecksum)
                Else
                    ' An unknown start character is rejected without touching the command lists.
                    retValue = False
                End If

                If retValue = True Then PrepareWriteData(StringList, data.StartChar)
                Return retValue
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
                Return False
            End Try
        End Function



#End Region


#Region "Convert hex file to write Data"
        ''' <summary>
        ''' Parses Intel HEX text. Each kept data record is reduced to its length byte, 16-bit
        ''' address and data, and consecutive full 16-byte records are merged up to maxLineLength
        ''' bytes. Extended segment records add a "P" entry. Returns True only when an end-of-file
        ''' record is reached; an unsupported extended linear address or a malformed line stops
        ''' parsing with False.
        ''' </summary>
        Private Function ReadHexFile2(ByRef StringList As List(Of String), hexData As String, maxLineLength As Integer, flashAddrCode As Integer, flashAddrChecksum As Integer) As Boolean
            Dim reader As StringReader = Nothing
            Dim Line As String
            Dim CheckSum As Integer = 0
            Dim LineLength As Integer = 0
            Dim NewAdress As Integer = 0
            Dim StartAddr As Integer
            Try
                ReadHexFile2 = False
                reader = New StringReader(hexData)

                While (reader.Peek >= 0)
                    Line = reader.ReadLine()
                    ' Record type 02: the segment value times 16 becomes the base added to the
                    ' following addresses, e.g. segment 0100 gives base 0x1000.
                    If Line.Substring(7, 2) = "02" Then     'New Adress
                        StringList.Add("P" + Line.Substring(9, 4))
                        NewAdress = ("&H" & Line.Substring(9, 4)) * 16
                    ElseIf Line.Substring(7, 2) = "01" Then    'end of file
                        ReadHexFile2 = True
                        Exit While
                    ElseIf Line.Substring(7, 2) = "04" AndAlso Line.Substring(9, 4) <> "0000" Then    'data above 64K not supported
                        Exit While
                    ElseIf Line.Substring(7, 2) <> "00" Then    'not data, skipped
                    ElseIf Line(0) <> ":"c Or Line.Length < 11 Then  'not supported Hex-format
                        Exit While
                    Else
                        ' Strips the record checksum, the record type and the colon:
                        ' ":10080000AA...CCXX" becomes "100800AA...CC", which is 38 characters for
                        ' a full 16-byte record.
                        Line = Line.Remove(Line.Length - 2)
                        Line = Line.Remove(7, 2)
                        Line = Line.Remove(0, 1)

                        ' Only records whose start address plus the segment base lies in
                        ' [flashAddrCode, flashAddrChecksum) are kept, and the sum and byte count
                        ' cover kept records only.
                        If (GetAddress(Line) + NewAdress) >= flashAddrCode And (GetAddress(Line) + NewAdress) < flashAddrChecksum Then
                            CheckSum += CalcChecksum(Line)
                            ' Data byte count is the number of hex pairs minus the length byte and
                            ' the two address bytes, e.g. 38/2-3 = 16.
                            LineLength += Line.Length() / 2 - 3
                            ' A new entry starts when the list is empty, when this record is
                            ' shorter than 16 bytes, or when the previous entry is not a full
                            ' record (a short record or a 5-character "P" entry). Only runs of
                            ' full records are merged.
                            If StringList.Count = 0 OrElse (Line.Length() < 38 Or StringList(StringList.Count - 1).Length() < 38) Then
                                StringList.Add(Line)
                                StartAddr = GetAddress(Line)
                            ElseIf (StringList.Count > 0 AndAlso GetAddress(Line) = StartAddr + 16) And CInt("&h" & StringList(StringList.Count - 1).Substring(0, 2)) < maxLineLength Then
                                Dim lastLineLength As Integer = "&h" & StringList(StringList.Count - 1).Substring(0, 2)
                                Line = Line.Remove(0, 6)
                                StringList(StringList.Count - 1) = StringList(StringList.Count - 1).Remove(0, 2)
                                ' Example: entry "100800" plus 32 digits, followed by a record at
                                ' 0x0810, becomes "200800" plus 64 digits.
                                StringList(StringList.Count - 1) = FormatHex(lastLineLength + 16, "X2") & StringList(StringList.Count - 1) & Line
                                StartAddr += 16
                            Else
                                StringList.Add(Line)
                                StartAddr = GetAddress(Line)
                            End If
                        End If
                    End If
                End While
                reader.Close()

                ' Window bytes not covered by data are counted as 0xFF. Example: the window
                ' 0x800..0x7FE0 is 30688 bytes; with 30000 data bytes, 688*255 is added to the
                ' data byte sum, and the result is taken modulo 65536.
                CheckSum = (CheckSum + ((flashAddrChecksum - flashAddrCode) - LineLength) * 255) Mod 65536
                ' Entry layout: length 04 (the two sum bytes plus FFFF), then the checksum
                ' address, the sum as four hex digits, and FFFF. It is appended even when no end
                ' record was found, though the result is then False.
                StringList.Add("04" & FormatHex(flashAddrChecksum And 65535, "X") & FormatHex(CheckSum Mod 65536, "X").PadLeft(4, "0"c) & "FFFF")   'Die neu berechnete Checksumme speichern

            Catch ex As Exception
                If reader IsNot Nothing Then
                    reader.Close()
                End If
                ReadHexFile2 = False
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)

            End Try
        End Function

        ''' <summary>
        ''' Rebuilds both lists so that command i pairs with data i. The order is a header with the
        ''' start character, an "E" step, one "FLA" per entry ("P" entries as they are, data entries
        ''' prefixed with "W"), and a final "R".
        ''' </summary>
        Private Sub PrepareWriteData(writeData As List(Of String), startChar As Char)
            _Commands = New List(Of String)
            _Data = New List(Of String)
            _Commands.Add("FLA")
            _Data.Add(startChar & ";")
            _Commands.Add("FLA")
            _Data.Add("E")

            For i = 0 To writeData.Count - 1
                _Commands.Add("FLA")
                If writeData(i).StartsWith("P") Then
                    _Data.Add(writeData(i))
                Else
                    _Data.Add("W" + writeData(i))
                End If
            Next
            _Commands.Add("FLA")
            _Data.Add("R")
        End Sub

        ''' <summary>
        ''' Reads the 16-bit address from characters 2 to 5 of a stripped record, just after its
        ''' length byte.
        ''' </summary>
        Private Function GetAddress(Line As String) As UInt16
            Return CType("&H" & Line.Substring(2, 4), UInt16)
        End Function

        ''' <summary>
        ''' Sums only the data bytes of a stripped record, skipping the length and address. For a
        ''' 38-character record the loop runs from 0 to 15 over positions 6 to 36.
        ''' </summary>
        Private Function CalcChecksum(Line As String) As Integer
            Dim CheckSum As Integer = 0
            Dim loop1 As Integer
            Dim temp As String
            For loop1 = 0 To (Line.Length) / 2 - 4
                temp = Line.Substring(6 + loop1 * 2, 2)
                CheckSum += Convert.ToInt32(temp, 16)
            Next
            Return CheckSum
        End Function
#End Region
        Private _Commands As New List(Of String)
        Private _Data As New List(Of String)

        ''' <summary>
        ''' Returns a snapshot array of the data parts from the last successful load; it is empty
        ''' before any load.
        ''' </summary>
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
                ' Same length and order as GetData, with one "FLA" for each data item.
                Return _Commands.ToArray
            End Get
        End Property
    End Class

    <Description("FirmwareUpdate HF5/HP22")>
    Public Class FirmwareUpdateHF5
        Inherits FirmwareUpdate

        ''' <summary>
        ''' Only the code start differs from the base class, so this variant keeps records from
        ''' 0x400 upward.
        ''' </summary>
        Public Overrides Property FlashAdress_Code As Integer = &H400
        Public Overrides Property FlashAdress_Checksum As Integer = &H7FE0

    End Class

    <Description("Adjust")>
    Public Class DeviceAdjust

        Implements IWriteProperty

        ''' <summary>
        ''' Sent as its numeric value, counting from 0 in declaration order.
        ''' </summary>
        Enum eAdjParameter
            HumiRHS
            Humi
            Temp
            GewichtungFeuchteCounts
            GewichtungFeuchte
            GewichtungTemp
            GewichtungChipTemp
        End Enum

        ''' <summary>
        ''' Sent as its numeric value, 0 to 3.
        ''' </summary>
        Enum eAdjAction
            [Aquire]
            [Adjust]
            [SetFactoryDefaults]
            [ClearAquired]
        End Enum

        Dim m_ProbeNumer As Integer
        Dim m_Parameter As eAdjParameter
        Dim m_Action As eAdjAction
        Dim m_RefValue As Single
        Property ProbeNumber As Integer
            Get
                Return m_ProbeNumer
            End Get
            Set(value As Integer)
                m_ProbeNumer = value
            End Set
        End Property


        Property Parameter As eAdjParameter
            Get
                Return m_Parameter
            End Get
            Set(value As eAdjParameter)
                m_Parameter = value
            End Set
        End Property

        Property Action As eAdjAction
            Get
                Return m_Action
            End Get
            Set(value As eAdjAction)
                m_Action = value
            End Set
        End Property

        Property RefValue As Single
            Get
                Return m_RefValue
            End Get
            Set(value As Single)
                m_RefValue = value
            End Set
        End Property

        ''' <summary>
        ''' Builds one record "probe;parameter;action;reference;". For counts, the reference is
        ''' written as an integer of at least four digits. Otherwise it has RefValueResolution
        ''' decimals, e.g. resolution 2 and 12.3456 give "12.35". On error, the error is reported
        ''' and Nothing is returned.
        ''' </summary>
        Public Function GetData() As String() Implements IWriteProperty.GetData

            Dim returnData() As String
            Try
                ReDim returnData(0)
                returnData(0) = Format(m_ProbeNumer, "0") + ";"
                returnData(0) += Format(CInt(m_Parameter), "0") + ";"
                returnData(0) += Format(CInt(m_Action), "0") + ";"
                If m_Parameter = eAdjParameter.GewichtungFeuchteCounts Then
                    returnData(0) += Format(m_RefValue, "0000") + ";"
                Else
                    Dim sDigits As String 'save resolution
                    ' A resolution above 6 makes Substring throw, which ends in the catch.
                    sDigits = "00." + "000000".Substring(0, RefValueResolution)
                    returnData(0) += Format(m_RefValue, sDigits) + ";"
                    ' Turns a locale decimal comma into a dot; this happens only in the decimal
                    ' branch.
                    returnData(0) = returnData(0).Replace(",", ".")
                End If
                Return returnData
            Catch ex As Exception
                Communication.ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Function

        ''' <summary>
        ''' Number of decimals used for the reference value, 0 to 6.
        ''' </summary>
        Public Property RefValueResolution As Integer = 2

        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim returnData(0) As String
                ' Fixed command paired with the single record from GetData.
                returnData(0) = "HCA"
                WriteCommand = returnData
            End Get
        End Property

    End Class

End Class
