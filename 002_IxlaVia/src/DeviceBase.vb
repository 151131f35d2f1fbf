' Decodes the device's semicolon-separated measurement reply into typed objects for display in a
' property grid. SetData walks the tokens, and each token read as a type code decides how many of
' the following tokens belong to its group. Probe groups are normalised into a fixed 19-slot
' layout and handed to ProbeData. Relay and digital-input groups go to their small classes, and a
' device group fills the five device fields that the alarm properties decode bit by bit. Arrays
' grow as more groups appear and existing objects are reused, so objects taken earlier keep
' receiving updates. ReadCommand supplies the request whose reply is passed to SetData.
Imports System.ComponentModel

Partial Public Class DeviceBase

    <TypeConverter(GetType(ExpandableObjectConverter))>
    <Description("Measurement")>
    Public Class DeviceMeasurement
        Implements IReadProperty

#Region "Device overall data"
        ''' <summary>
        ''' Five device fields: type, version, serial number, description and an alarm bit mask.
        ''' They are filled by a DEVICE group or copied from probe 0 after a digital probe group.
        ''' </summary>
        Private DeviceData(4) As String

        <Category("Device")>
        Public ReadOnly Property Typ As Integer
            Get
                ' Val reads leading digits and gives 0 for non-numeric text such as "?".
                Typ = Val(DeviceData(0))
            End Get
        End Property

        <Category("Device")>
        Public ReadOnly Property Version As String
            Get
                Version = DeviceData(1)
            End Get
        End Property

        <Category("Device")>
        Public ReadOnly Property Serialnumber As String
            Get
                Serialnumber = DeviceData(2)
            End Get
        End Property

        <Category("Device")>
        Public ReadOnly Property Description As String
            Get
                Description = DeviceData(3)
            End Get
        End Property

        <Category("Device")>
        Public ReadOnly Property DeviceAlarm As Integer
            Get
                DeviceAlarm = Val(DeviceData(4))
            End Get
        End Property

#End Region

#Region "Device overall alarm"

        <Category("Alarm")>
        Public ReadOnly Property MeasureAlarm As Boolean
            Get
                ' Bit 0 (value 1) of the device alarm mask.
                If (CLng(Val(DeviceData(4))) And 1) > 0 Then Return True Else Return False
            End Get
        End Property

        <Category("Alarm")>
        Public ReadOnly Property BatteryAlarm As Boolean
            Get
                ' Bit 1 (value 2) of the device alarm mask.
                If (CLng(Val(DeviceData(4))) And 2) > 0 Then Return True Else Return False
            End Get
        End Property

        <Category("Alarm")>
        Public ReadOnly Property IsHeating As Boolean
            Get
                ' Bit 2 (value 4) of the device alarm mask.
                If (CLng(Val(DeviceData(4))) And 4) > 0 Then Return True Else Return False
            End Get
        End Property

        <Category("Alarm")>
        Public ReadOnly Property IsCleaning As Boolean
            Get
                ' Bit 3 (value 8) of the device alarm mask.
                If (CLng(Val(DeviceData(4))) And 8) > 0 Then Return True Else Return False
            End Get
        End Property

        <Category("Alarm")>
        Public ReadOnly Property QualityAlarm As Boolean
            Get
                ' Bit 5 (value 32); bit 4 is not decoded here.
                If (CLng(Val(DeviceData(4))) And 32) > 0 Then Return True Else Return False
            End Get
        End Property

#End Region

#Region "Probe data"
        Private m_Probes As ProbeData()


        ''' <summary>
        ''' ReDim Preserve in SetData replaces this array with a larger one, so an array taken
        ''' before a reply with more probes does not show the new entries.
        ''' </summary>
        <Category("Data")>
        Public ReadOnly Property Probe As ProbeData()
            Get
                Return m_Probes
            End Get
        End Property

        Private m_Relais As RelaisData()

        <Category("Data")>
        Public ReadOnly Property Relais As RelaisData()
            Get
                ' Nothing until a relay group is parsed, unless the constructor was given a relay
                ' count.
                Return m_Relais
            End Get
        End Property

        Private m_DigtalInputs As DigitalInputData()

        <Category("Data")>
        Public ReadOnly Property DigitalInputs As DigitalInputData()
            Get
                ' Nothing until a digital-input group has been parsed.
                Return m_DigtalInputs
            End Get
        End Property
#End Region

        Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return "RDD"
            End Get
        End Property

        ''' <summary>
        ''' Resets probe 0 to placeholder values: the "-.--" markers read back as NaN and the alarm
        ''' fields as 0. At least one probe must exist.
        ''' </summary>
        Public Sub ResetData()
            Dim d() As String = {"0", "-.--", "", "0", " ", "-.--", "", "0", " ", "", "-.--", "", "0", " ", "", "", "", "", "0"}
            m_Probes(0).DataString = d
        End Sub

        ''' <summary>
        ''' Parses one reply. Group sizes by leading type: DIGITAL takes 19 tokens and
        ''' DIGITAL_DUALCALC 24. FLOW to OP_TIME, ANALOG, the pressure types, PT100 and DEVICE take
        ''' 6, while RELAIS and DIGITAL_IN take 4. Probe, relay and input counters are separate, so
        ''' objects are filled in order of appearance, and arrays are never shrunk.
        ''' </summary>
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Dim d() As String
            Dim start As Integer = 0
            Dim index As Integer = 0
            Dim indexRelais As Integer = 0
            Dim indexDI As Integer = 0
            Dim loop1 As Integer
            Try
                ' Split keeps empty fields, so token positions stay aligned with the reply's field
                ' order.
                d = DataString.Split(";")
                While start < d.Length
                    If Val(d(start)) = 1 Then
                        index = index + 1
                        ' A probe object is created only when the array is too short; otherwise
                        ' the existing object is reused.
                        If m_Probes.Length < index Then
                            ReDim Preserve m_Probes(index - 1)
                            m_Probes(index - 1) = New ProbeData
                        End If
                        Dim NewData() As String = New String(18) {}
                        ' A digital group's token order already matches ProbeData's 19 slots, so
                        ' it is copied unchanged.
                        Array.Copy(d, start, NewData, 0, 19)
                        m_Probes(index - 1).DataString = NewData
                        ' Device identity always comes from probe 0, whichever probe is being
                        ' parsed, while the alarm mask comes from this group's last token.
                        DeviceData(0) = m_Probes(0).ProbeModel
                        DeviceData(1) = m_Probes(0).ProbeVersion
                        DeviceData(2) = m_Probes(0).ProbeSerialnumber
                        DeviceData(3) = m_Probes(0).ProbeDescription
                        DeviceData(4) = d(start + 18)
                        start = start + 19
                    ElseIf Val(d(start)) = 10 Then
                        ' A dual-calculation group yields two probes, so the index advances by
                        ' two.
                        index = index + 2
                        If m_Probes.Length < index Then
                            ReDim Preserve m_Probes(index - 1)
                            m_Probes(index - 2) = New ProbeData
                            m_Probes(index - 1) = New ProbeData
                        End If
                        Dim NewData() As String = New String(18) {}
                        Array.Copy(d, start, NewData, 0, 19)
                        ' Tokens 19 to 23 (identity and alarm) overwrite slots 14 to 18, whose raw
                        ' tokens 14 to 18 are moved into the second probe's calc slots below.
                        Array.Copy(d, start + 19, NewData, 14, 5)
                        m_Probes(index - 2).DataString = NewData
                        DeviceData(0) = m_Probes(0).ProbeModel
                        DeviceData(1) = m_Probes(0).ProbeVersion
                        DeviceData(2) = m_Probes(0).ProbeSerialnumber
                        DeviceData(3) = m_Probes(0).ProbeDescription
                        ' The alarm mask is the 24th token of the group.
                        DeviceData(4) = d(start + 23)
                        'second probe
                        NewData = NewData.ToArray()
                        ' The type code is written zero-padded as "011", which Val still reads as
                        ' 11.
                        NewData(0) = CInt(ProbeData.eProbeType.DIGITAL_DUALCALC_2).ToString("000")
                        NewData(1) = "-.-"
                        NewData(2) = "?"
                        NewData(3) = "?"
                        NewData(4) = "?"
                        NewData(5) = "-.-"
                        NewData(6) = "?"
                        NewData(7) = "?"
                        NewData(8) = "?"
                        ' Group tokens 14 to 18 become this probe's calc type, value, unit, alarm
                        ' and trend.
                        NewData(9) = d(start + 14)
                        NewData(10) = d(start + 15)
                        NewData(11) = d(start + 16)
                        NewData(12) = d(start + 17)
                        NewData(13) = d(start + 18)

                        m_Probes(index - 1).DataString = NewData
                        start = start + 24
                    ElseIf Val(d(start)) >= ProbeData.eProbeType.FLOW AndAlso Val(d(start)) <= ProbeData.eProbeType.OP_TIME Then
                        index = index + 1
                        If m_Probes.Length < index Then
                            ReDim Preserve m_Probes(index - 1)
                            m_Probes(index - 1) = New ProbeData
                        End If
                        Dim NewData() As String = New String(18) {}
                        For loop1 = 0 To 18
                            NewData(loop1) = "?"
                        Next
                        ' The single value goes into the humidity slots (type, value, unit, alarm,
                        ' trend), so HumiString formats it.
                        NewData(0) = d(start)
                        NewData(1) = d(start + 1)
                        NewData(2) = d(start + 2)
                        NewData(3) = d(start + 3)
                        NewData(4) = d(start + 4)
                        NewData(5) = "-.-"
                        NewData(6) = "?"
                        NewData(7) = "?"
                        NewData(8) = "?"
                        NewData(10) = "-.-"
                        ' The sixth token is the description, and the alarm token is also copied
                        ' into the alarm-byte slot.
                        NewData(17) = d(start + 5)
                        NewData(18) = d(start + 3)
                        m_Probes(index - 1).DataString = NewData
                        start = start + 6
                    ElseIf d.Length >= start + 6 AndAlso (Val(d(start)) = ProbeData.eProbeType.ANALOG Or Val(d(start)) = ProbeData.eProbeType.PRESSURE Or Val(d(start)) = ProbeData.eProbeType.DIFF_PRESSURE Or Val(d(start)) = ProbeData.eProbeType.AMB_PRESSURE) Then
                        index = index + 1
                        If m_Probes.Length < index Then
                            ReDim Preserve m_Probes(index - 1)
                            m_Probes(index - 1) = New ProbeData
                        End If
                        Dim NewData() As String = New String(18) {}
                        For loop1 = 0 To 18
                            NewData(loop1) = "?"
                        Next
                        ' Temperature and calc slots stay "-.-" so they read back as NaN.
                        NewData(5) = "-.-"
                        NewData(10) = "-.-"
                        NewData(0) = d(start)
                        NewData(1) = d(start + 1)
                        NewData(2) = d(start + 2)
                        NewData(3) = d(start + 3)
                        NewData(4) = d(start + 4)
                        NewData(17) = d(start + 5)
                        NewData(18) = d(start + 3)
                        m_Probes(index - 1).DataString = NewData
                        start = start + 6
                    ElseIf d.Length >= start + 6 AndAlso Val(d(start)) = ProbeData.eProbeType.PT100 Then
                        index = index + 1
                        If m_Probes.Length < index Then
                            ReDim Preserve m_Probes(index - 1)
                            m_Probes(index - 1) = New ProbeData
                        End If
                        Dim NewData() As String = New String(18) {}
                        For loop1 = 0 To 18
                            NewData(loop1) = "?"
                        Next
                        NewData(1) = "-.-"
                        NewData(10) = "-.-"
                        NewData(0) = d(start)
                        NewData(5) = d(start + 1)
                        NewData(6) = d(start + 2)
                        NewData(7) = d(start + 3)
                        NewData(8) = d(start + 4)
                        NewData(17) = d(start + 5)
                        NewData(18) = d(start + 3)
                        m_Probes(index - 1).DataString = NewData
                        start = start + 6
                    ElseIf d.Length >= start + 4 AndAlso Val(d(start)) = ProbeData.eProbeType.RELAIS Then
                        indexRelais = indexRelais + 1
                        ' Unlike the probe array, this array may still be Nothing, so both cases
                        ' are handled.
                        If m_Relais Is Nothing OrElse m_Relais.Length < indexRelais Then
                            ReDim Preserve m_Relais(indexRelais - 1)
                            m_Relais(indexRelais - 1) = New RelaisData()
                        End If
                        Dim NewData() As String = New String(2) {}
                        For loop1 = 0 To 2
                            NewData(loop1) = "0"
                        Next
                        NewData(0) = d(start + 1)
                        NewData(1) = d(start + 2)
                        NewData(2) = d(start + 3)
                        m_Relais(indexRelais - 1).DataString = NewData
                        start = start + 4
                    ElseIf d.Length >= start + 4 AndAlso Val(d(start)) = ProbeData.eProbeType.DIGITAL_IN Then
                        indexDI = indexDI + 1
                        If m_DigtalInputs Is Nothing OrElse m_DigtalInputs.Length < indexDI Then
                            ReDim Preserve m_DigtalInputs(indexDI - 1)
                            m_DigtalInputs(indexDI - 1) = New DigitalInputData()
                        End If
                        Dim NewData() As String = New String(2) {}
                        For loop1 = 0 To 2
                            NewData(loop1) = "0"
                        Next
                        NewData(0) = d(start + 1)
                        NewData(1) = d(start + 2)
                        NewData(2) = d(start + 3)
                        m_DigtalInputs(indexDI - 1).DataString = NewData
                        start = start + 4
                    ElseIf d.Length >= start + 6 AndAlso Val(d(start)) = ProbeData.eProbeType.DEVICE Then
                        DeviceData(0) = d(start + 1)
                        DeviceData(1) = d(start + 2)
                        DeviceData(2) = d(start + 3)
                        DeviceData(3) = d(start + 4)
                        DeviceData(4) = d(start + 5)
                        start = start + 6
                    Else
                        ' Unknown or empty tokens, such as the one after a trailing ";", advance
                        ' by one, so parsing picks up again at the next recognised type code.
                        start = start + 1
                    End If
                End While
            Catch ex As Exception
                ' Any error is replaced by an ApplicationException without the original exception;
                ' groups parsed before the error keep their new values.
                Throw New ApplicationException("ReadMeasurement SetData error")
            End Try
        End Sub

        ''' <summary>
        ''' Pre-allocates the given numbers of probe and relay objects with placeholder data; a
        ''' count of 0 leaves that array Nothing. Device fields start as type 0, "?" texts and no
        ''' alarm bits.
        ''' </summary>
        Public Sub New(Probes As Integer, Relais As Integer)
            If Probes > 0 Then
                ReDim m_Probes(Probes - 1)
                For loopI As Integer = 1 To Probes
                    m_Probes(loopI - 1) = New ProbeData()
                Next
            End If
            If Relais > 0 Then
                ReDim m_Relais(Relais - 1)
                For loopI As Integer = 1 To Relais
                    m_Relais(loopI - 1) = New RelaisData()
                Next
            End If
            DeviceData(0) = "0"
            DeviceData(1) = "?"
            DeviceData(2) = "?"
            DeviceData(3) = "?"
            DeviceData(4) = "0"
        End Sub

        ''' <summary>
        ''' Default layout is one probe and no relays.
        ''' </summary>
        Public Sub New()
            Me.New(1, 0)
        End Sub

        <TypeConverter(GetType(ExpandableObjectConverter))>
        Public Class ProbeData
            ''' <summary>
            ''' Numeric codes as they appear in the first token of each group.
            ''' </summary>
            Enum eProbeType
                NO_PROBE = 0
                DIGITAL = 1
                ANALOG = 2
                PRESSURE = 3
                PT100 = 4
                RELAIS = 5
                DEVICE = 6
                DIFF_PRESSURE = 7
                DIGITAL_IN = 8
                AMB_PRESSURE = 9
                DIGITAL_DUALCALC = 10
                DIGITAL_DUALCALC_2 = 11
                FLOW = 20
                VOL_FLOW = 21
                MASS_FLOW = 22
                CONS_VOL = 23
                CONST_MASS = 24
                PROC_PRES = 25
                PROC_TEMP = 26
                OP_TIME = 27
                Temperature = 28
                Conductivity = 29
                LeafWetness = 30
                GrowingReach = 31
                WindSpeed = 32
                Radiation = 33
            End Enum


#Region "Probe"
            <Category("Device")>
            Public ReadOnly Property Type As eProbeType
                Get
                    ' Slot 0; Val also reads zero-padded codes such as "011".
                    Return Val(d(0))
                End Get
            End Property

#End Region

#Region "Humi"
            <Category("Humi")>
            Public ReadOnly Property Humi As Single
                Get
                    ' A value containing the "-.-" marker reads as NaN; otherwise Val parses it,
                    ' and non-numeric text gives 0.
                    If d(1).IndexOf("-.-") >= 0 Then
                        Humi = Single.NaN
                    Else
                        Humi = Val(d(1))
                    End If
                End Get
            End Property

            <Category("Humi")>
            Public ReadOnly Property HumiUnit As String
                Get
                    Return d(2).Trim
                End Get
            End Property

            '!! Read only !!
            <Category("Humi")>
            Public ReadOnly Property HumiString As String
                Get
                    ' Example: 45.678 with unit "%rH" gives "45.68%rH". Units without "%" get
                    ' three decimals, and NaN gives "-.--" plus the unit.
                    If Single.IsNaN(Humi) Then
                        Return "-.--" & HumiUnit
                    ElseIf HumiUnit.IndexOf("%") >= 0 Then
                        Return Format(Humi, "0.00") & HumiUnit
                    Else
                        Return Format(Humi, "0.000") & HumiUnit
                    End If
                End Get
            End Property

            <Category("Humi")>
            Public ReadOnly Property HumiAlarm As Boolean
                Get
                    ' And -1L keeps every bit, so any non-zero value, negative included, is an
                    ' alarm; the temperature and calc alarms below need a positive value.
                    If (CLng(Val(d(3))) And -1L) <> 0 Then Return True Else Return False
                End Get
            End Property

            <Category("Humi")>
            Public ReadOnly Property HumiTrend As Char
                Get
                    ' Passes through only "-", "+" or "="; "?" and other text give a blank.
                    If "-+=".Contains(d(4)) Then Return d(4) Else Return " "c
                End Get
            End Property

#End Region

#Region "Temp"

            <Category("Temp")>
            Public ReadOnly Property Temp As Single
                Get
                    ' Same "-.-" to NaN rule as Humi, applied to slot 5.
                    If d(5).IndexOf("-.-") >= 0 Then
                        Temp = Single.NaN
                    Else
                        Temp = Val(d(5))
                    End If
                End Get
            End Property

            <Category("Temp")>
            Public ReadOnly Property TempUnit As String
                Get
                    Return d(6).Trim
                End Get
            End Property

            '!! Read only !!
            <Category("Temp")>
            Public ReadOnly Property TempString As String
                Get
                    If Single.IsNaN(Temp) Then
                        Return "-.--" & TempUnit
                    Else
                        ' Always two decimals, whatever the unit, unlike HumiString.
                        Return Format(Temp, "0.00") & TempUnit
                    End If
                End Get
            End Property

            <Category("Temp")>
            Public ReadOnly Property TempAlarm As Boolean
                Get
                    If Val(d(7)) > 0 Then Return True Else Return False
                End Get
            End Property

            <Category("Temp")>
            Public ReadOnly Property TempTrend As Char
                Get
                    If "-+=".Contains(d(8)) Then Return d(8) Else Return " "c
                End Get
            End Property

#End Region

#Region "Calculated Data"

            <Category("Calc")>
            Public ReadOnly Property CalcType As String
                Get
                    ' Slots 9 to 13 hold the calculated value's type, value, unit, alarm and
                    ' trend.
                    Return d(9).Trim
                End Get
            End Property

            <Category("Calc")>
            Public ReadOnly Property Calc As Single
                Get
                    If d(10).IndexOf("-.-") >= 0 Then
                        Calc = Single.NaN
                    Else
                        Calc = Val(d(10))
                    End If
                End Get
            End Property

            <Category("Calc")>
            Public ReadOnly Property CalcUnit As String
                Get
                    Return d(11).Trim
                End Get
            End Property

            '!! Read only !!
            <Category("Temp")>
            Public ReadOnly Property CalcString As String
                Get
                    If Single.IsNaN(Calc) Then
                        Return "-.--" & CalcUnit
                    Else
                        Return Format(Calc, "0.00") & CalcUnit
                    End If
                End Get
            End Property

            <Category("Calc")>
            Public ReadOnly Property CalcAlarm As Boolean
                Get
                    If Val(d(12)) > 0 Then Return True Else Return False
                End Get
            End Property

            <Category("Calc")>
            Public ReadOnly Property CalcTrend As Char
                Get
                    If "-+=".Contains(d(13)) Then Return d(13) Else Return " "c
                End Get
            End Property

#End Region

#Region "Device Data"

            ''' <summary>
            ''' Slots 14 to 18 hold identity and the alarm byte; DeviceMeasurement copies slots 14
            ''' to 17 of probe 0 into its device fields.
            ''' </summary>
            <Category("Probe")>
            Public ReadOnly Property ProbeModel As Integer
                Get
                    Return Val(d(14))
                End Get
            End Property

            <Category("Probe")>
            Public ReadOnly Property ProbeVersion As String
                Get
                    Return d(15).Trim
                End Get
            End Property

            <Category("Probe")>
            Public ReadOnly Property ProbeSerialnumber As String
                Get
                    Return d(16).Trim
                End Get
            End Property

            <Category("Probe")>
            Public ReadOnly Property ProbeDescription As String
                Get
                    Return d(17).Trim
                End Get
            End Property

            <Category("Probe")>
            Public ReadOnly Property AlarmByte As Integer
                Get
                    ' Slot 18, the group's alarm token; for single-value probes it repeats the
                    ' value's alarm.
                    Return Val(d(18))
                End Get
            End Property

#End Region

            ''' <summary>
            ''' Slot layout: 0 type, 1 to 4 humidity value, unit, alarm and trend, 5 to 8
            ''' temperature, 9 to 13 calc, 14 to 18 model, version, serial, description and alarm
            ''' byte. Getters index slots directly, so any array assigned needs at least 19
            ''' elements.
            ''' </summary>
            Private d(18) As String

            <Browsable(False)>
            Public WriteOnly Property DataString As String()
                Set(value As String())
                    ' Stores the caller's array itself rather than a copy; SetData passes a fresh
                    ' array each time.
                    d = value
                End Set
            End Property

            ''' <summary>
            ''' Fills "?" everywhere and "-.-" in the three value slots, so values read as NaN until
            ''' data arrives.
            ''' </summary>
            Public Sub New()
                For loopI As Integer = 0 To 18
                    d(loopI) = "?"
                Next
                'Humi
                d(1) = "-.-"    '-> NaN
                'Temp
                d(5) = "-.-"    '-> NaN
                'Calc
                d(10) = "-.-"   '-> NaN
            End Sub
        End Class

        <TypeConverter(GetType(ExpandableObjectConverter))>
        Public Class RelaisData
            ''' <summary>
            ''' Three slots: value, alarm and description, without the type token.
            ''' </summary>
            Private d() As String
            Sub New()
                ' Elements stay Nothing until DataString is set.
                ReDim d(2)
            End Sub

            <Browsable(False)>
            Public WriteOnly Property DataString As String()
                Set(value As String())
                    d = value
                End Set
            End Property


            Public ReadOnly Property Value As Integer
                Get
                    ' CInt throws on non-numeric text, unlike the Val used by Alarm.
                    Return CInt(d(0))
                End Get
            End Property

            Public ReadOnly Property Alarm As Boolean
                Get
                    ' Only values above zero count as an alarm.
                    If Val(d(1)) > 0 Then Return True Else Return False
                End Get
            End Property

            Public ReadOnly Property Description As String
                Get
                    Return d(2)
                End Get
            End Property

        End Class

        <TypeConverter(GetType(ExpandableObjectConverter))>
        Public Class DigitalInputData
            ''' <summary>
            ''' Same three-slot layout as RelaisData: value, alarm, description.
            ''' </summary>
            Private d() As String
            Sub New()
                ReDim d(2)
            End Sub

            <Browsable(False)>
            Public WriteOnly Property DataString As String()
                Set(value As String())
                    d = value
                End Set
            End Property


            Public ReadOnly Property Value As Integer
                Get
                    ' CInt throws on non-numeric text, unlike the Val used by Alarm.
                    Return CInt(d(0))
                End Get
            End Property

            Public ReadOnly Property Alarm As Boolean
                Get
                    If Val(d(1)) > 0 Then Return True Else Return False
                End Get
            End Property

            Public ReadOnly Property Description As String
                Get
                    Return d(2)
                End Get
            End Property

        End Class
    End Class

End Class
