' Parses a live measurement record, read with the RDD command, into one ProbeData object plus a
' few device-level fields for a property grid. SetData splits the reply and pads a short reply out
' to the 22-field layout that ProbeData indexes. It then hands the array to ProbeData and copies
' the device type and the probe's version, serial number and description into DeviceData.
' ProbeData keeps the raw strings and converts them on each property read. A freshly built
' instance therefore shows placeholder readings until SetData runs.
Namespace HL1

''' <summary>
''' ExpandableObjectConverter lets a PropertyGrid expand this object and its nested ProbeData
''' entries into their own properties.
''' </summary>
<System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter)),
        System.ComponentModel.Description("Measurement")>
Public Class HL1DeviceMeasurement
    Implements IReadProperty

    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Public Class ProbeData
        Enum eProbeType
            NO_PROBE
            DIGITAL
        End Enum

        ''' <summary>
        ''' Raw fields indexed 0..20. The type is at 0, and the four readings sit in groups of
        ''' value, unit, alarm flag and trend at 1-4, 5-8, 9-12 and 13-16. Probe version, serial
        ''' number and description are at 18-20. DataString replaces the whole array, so any array
        ''' given there needs at least 21 entries or the getters throw.
        ''' </summary>
        Private m_Values(20) As String

        <System.ComponentModel.CategoryAttribute("Device")>
        Public ReadOnly Property Type() As eProbeType
            Get
                ' Val reads the leading number, so "?" gives 0. The Double is converted implicitly
                ' to the enum, so an unset probe reports NO_PROBE.
                Return Val(m_Values(0))
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Humi")>
        Public ReadOnly Property Humi() As Single
            Get
                ' A value containing "-.-" or starting with "E" yields NaN. Anything else goes
                ' through Val, which uses '.' as the decimal separator and returns 0 for text with
                ' no leading number.
                If m_Values(1).IndexOf("-.-") >= 0 Then
                    Return Single.NaN
                ElseIf m_Values(1).StartsWith("E") Then
                    Return Single.NaN
                End If
                Return Val(m_Values(1))
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Humi")>
        Public ReadOnly Property HumiUnit() As String
            Get
                Return m_Values(2).Trim
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Humi")>
        Public ReadOnly Property HumiString() As String
            Get
                ' NaN shows "-.--" plus the unit. Units containing '%' get two decimals and others
                ' get three, so 45.678 with "%" gives "45.68%". Format uses the current culture's
                ' decimal separator.
                If Single.IsNaN(Humi) Then
                    Return "-.--" & HumiUnit
                ElseIf HumiUnit.IndexOf("%") >= 0 Then
                    Return Format(Humi, "0.00") & HumiUnit
                Else
                    Return Format(Humi, "0.000") & HumiUnit
                End If
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Humi")>
        Public ReadOnly Property HumiAlarm() As Boolean
            Get
                ' Any nonzero value counts as an alarm, negatives included, whereas the Temp, Calc
                ' and Pressure alarm flags need a value above 0.
                If (CLng(Val(m_Values(3))) And -1) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Humi")>
        Public ReadOnly Property HumiTrend() As Char
            Get
                ' A field found inside "-+=" (normally a single '-', '+' or '=') is returned.
                ' Other text, such as the default "?", gives a space.
                If "-+=".Contains(m_Values(4)) Then
                    Return m_Values(4)
                End If
                Return " "c
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Temp")>
        Public ReadOnly Property Temp() As Single
            Get
                If m_Values(5).IndexOf("-.-") >= 0 Then
                    Return Single.NaN
                ElseIf m_Values(5).StartsWith("E") Then
                    Return Single.NaN
                End If
                Return Val(m_Values(5))
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Temp")>
        Public ReadOnly Property TempUnit() As String
            Get
                ' A '?' in the unit is replaced by '°', so the default "?" shows as "°".
                Return m_Values(6).Trim.Replace("?", "°")
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Temp")>
        Public ReadOnly Property TempString() As String
            Get
                If Single.IsNaN(Temp) Then
                    Return "-.--" & TempUnit
                Else
                    Return Format(Temp, "0.00") & TempUnit
                End If
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Temp")>
        Public ReadOnly Property TempAlarm() As Boolean
            Get
                ' Only values above 0 count as an alarm; negative values read as no alarm.
                If Val(m_Values(7)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Temp")>
        Public ReadOnly Property TempTrend() As Char
            Get
                If "-+=".Contains(m_Values(8)) Then
                    Return m_Values(8)
                End If
                Return " "c
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Calc")>
        Public ReadOnly Property Calc() As Single
            Get
                If m_Values(9).IndexOf("-.-") >= 0 Then
                    Return Single.NaN
                ElseIf m_Values(9).StartsWith("E") Then
                    Return Single.NaN
                End If
                Return Val(m_Values(9))
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Calc")>
        Public ReadOnly Property CalcUnit() As String
            Get
                Return m_Values(10).Trim.Replace("?", "°")
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Calc")>
        Public ReadOnly Property CalcString() As String
            Get
                If Single.IsNaN(Calc) Then
                    Return "-.--" & CalcUnit
                Else
                    Return Format(Calc, "0.00") & CalcUnit
                End If
            End Get
        End Property
        <System.ComponentModel.CategoryAttribute("Calc")>
        Public ReadOnly Property CalcAlarm() As Boolean
            Get
                If Val(m_Values(11)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        <System.ComponentModel.CategoryAttribute("Calc")>
        Public ReadOnly Property CalcTrend() As Char
            Get
                If "-+=".Contains(m_Values(12)) Then
                    Return m_Values(12)
                End If
                Return " "c
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Pressure")>
        Public ReadOnly Property Pressure() As Single
            Get
                If m_Values(13).IndexOf("-.-") >= 0 Then
                    Return Single.NaN
                ElseIf m_Values(13).StartsWith("E") Then
                    Return Single.NaN
                End If
                Return Val(m_Values(13))
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Pressure")>
        Public ReadOnly Property PressureUnit() As String
            Get
                Return m_Values(14).Trim

            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Pressure")>
        Public ReadOnly Property PressureString() As String
            Get
                If Single.IsNaN(Pressure) Then
                    Return "-.--" & PressureUnit
                Else
                    Return Format(Pressure, "0.00") & PressureUnit
                End If
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Pressure")>
        Public ReadOnly Property PressureAlarm() As Boolean
            Get
                If Val(m_Values(15)) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        <System.ComponentModel.CategoryAttribute("Pressure")>
        Public ReadOnly Property PressureTrend() As Char
            Get
                If "-+=".Contains(m_Values(16)) Then
                    Return m_Values(16)
                End If
                Return " "c
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Probe")>
        Public ReadOnly Property ProbeVersion() As String
            Get
                Return m_Values(18).Trim
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Probe")>
        Public ReadOnly Property ProbeSerialnumber() As String
            Get
                Return m_Values(19).Trim
            End Get
        End Property

        <System.ComponentModel.CategoryAttribute("Probe")>
        Public ReadOnly Property ProbeDescription() As String
            Get
                Return m_Values(20).Trim
            End Get
        End Property

        ''' <summary>
        ''' Hidden from the property grid. SetData uses it to hand over the split record, and the
        ''' array reference itself is stored.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public WriteOnly Property DataString() As String()
            Set(ByVal value As String())
                m_Values = value
            End Set
        End Property

        ''' <summary>
        ''' Every field starts as "?" and the four reading values as "-.-", so readings are NaN
        ''' before any data arrives. For example, TempString starts as "-.--°", because the "?" unit
        ''' becomes '°'.
        ''' </summary>
        Public Sub New()
            For c As Integer = 0 To 20
                m_Values(c) = "?"
            Next
            m_Values(1) = "-.-"
            m_Values(5) = "-.-"
            m_Values(9) = "-.-"
            m_Values(13) = "-.-"
        End Sub
    End Class

    <System.ComponentModel.CategoryAttribute("Data")>
    Public ReadOnly Property Probe() As ProbeData()
        Get
            Return m_Probes
        End Get
    End Property
    <System.ComponentModel.TypeConverter(GetType(System.ComponentModel.ExpandableObjectConverter))>
    Private m_Probes() As ProbeData

    <System.ComponentModel.CategoryAttribute("Device")>
    Public ReadOnly Property Typ() As Integer
        Get
            Return Val(DeviceData(0))
        End Get
    End Property

    <System.ComponentModel.CategoryAttribute("Device")>
    Public ReadOnly Property Version() As String
        Get
            Return DeviceData(1)
        End Get
    End Property

    <System.ComponentModel.CategoryAttribute("Device")>
    Public ReadOnly Property Serialnumber() As String
        Get
            Return DeviceData(2)
        End Get
    End Property

    <System.ComponentModel.CategoryAttribute("Device")>
    Public ReadOnly Property Description() As String
        Get
            Return DeviceData(3)
        End Get
    End Property

    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            Return "RDD"
        End Get
    End Property

    ''' <summary>
    ''' Set by SetData. HasPressure is false when the reply needed padding, and HasHumi is false
    ''' when the device type is 1.
    ''' </summary>
    Public Property HasPressure() As Boolean
    Public Property HasHumi() As Boolean

    ''' <summary>
    ''' Holds type, version, serial number and description for Typ, Version, Serialnumber and
    ''' Description. The constructor fills it with defaults and SetData overwrites it.
    ''' </summary>
    Private DeviceData(4) As String
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' Empty fields are dropped before counting, so a blank field makes a full reply look
            ' short.
            Dim x As String() = DataString.Split(";"c,
                      StringSplitOptions.RemoveEmptyEntries)
            ' A reply under 22 fields is rebuilt to 22. Fields 0-8 are kept; two groups of "-.-",
            ' empty unit, "0" alarm and " " trend fill indexes 9-16; and original fields 9-13 move
            ' to 17-21. Calc and Pressure then read NaN, and original fields 10-13 become version,
            ' serial number, description and device type. A reply under 14 fields throws in the
            ' copy loop.
            If (x.Length < 22) Then
                HasPressure = False
                Dim nx As New List(Of String)
                For c As Integer = 0 To 8
                    nx.Add(x(c))
                Next
                For c As Integer = 0 To 1
                    nx.Add("-.-")
                    nx.Add("")
                    nx.Add("0")
                    nx.Add(" ")
                Next
                For c As Integer = 9 To 13
                    nx.Add(x(c))
                Next
                x = nx.ToArray
            Else
                HasPressure = True
            End If
            ' Must come before the DeviceData copies, which read the probe's version, serial
            ' number and description back from this array.
            m_Probes(0).DataString = x
            ' Index 21 holds the device type in both the full and the padded layout.
            DeviceData(0) = x(21)
            DeviceData(1) = m_Probes(0).ProbeVersion
            DeviceData(2) = m_Probes(0).ProbeSerialnumber
            DeviceData(3) = m_Probes(0).ProbeDescription
            ' Typ parses DeviceData(0), so this line must follow the assignment above. For
            ' example, a type field of "1" makes HasHumi false.
            HasHumi = Typ <> 1
        Catch ex As Exception
            ' Any failure is rethrown as one ApplicationException, unlike the other property
            ' classes, which report the error and return. Fields assigned before the failure keep
            ' their new values.
            Throw New ApplicationException("ReadMeasurement SetData error")
        End Try
    End Sub

    ''' <summary>
    ''' Creates the single probe slot that Probe exposes and sets default device fields, so the
    ''' properties can be read before any SetData call. Typ starts as 0, and Version, Serialnumber
    ''' and Description start as "?".
    ''' </summary>
    Sub New()
        ReDim m_Probes(0)
        m_Probes(0) = New ProbeData()
        DeviceData(0) = "0"
        DeviceData(1) = "?"
        DeviceData(2) = "?"
        DeviceData(3) = "?"
        DeviceData(4) = "0"
    End Sub

End Class
End Namespace
