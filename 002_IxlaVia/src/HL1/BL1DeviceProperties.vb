' Holds a device's settings and converts them to and from a semicolon-separated text record: four
' groups of Enable/Low/Hi/Hy alarm values, a description, a temperature unit, a menu-key flag,
' protection, and a display period. SetData splits the record and assigns every field through the
' public setters, so each clamp and padding rule below also applies to data coming from the
' device. GetData rebuilds the record from the same properties in the same 22-field order, so a
' value that is read and then written back keeps its position. Both methods fix '.' as the decimal
' separator, whatever the machine's culture.
Imports System.ComponentModel

Namespace HL1
''' <summary>
''' Implements both the read and write interfaces, so one instance can be filled by SetData, edited,
''' and turned back into a record by GetData. The CategoryAttribute tags group the properties in a
''' property grid.
''' </summary>
Public Class BL1DeviceProperties
    Implements IReadProperty, IWriteProperty

    'Alarm1
    <CategoryAttribute("Alarm")> _
    Public Property Alarm1Enable() As Boolean
        Get
            Return m_Alarm1Enable
        End Get
        Set(ByVal value As Boolean)
            m_Alarm1Enable = value
        End Set
    End Property
    Private m_Alarm1Enable As Boolean

    <CategoryAttribute("Alarm")> _
    Public Property Alarm1Low() As Single
        Get
            Return m_Alarm1Low
        End Get
        Set(ByVal Value As Single)
            ' Clamped into 0.1..99.9, so 150 becomes 99.9 and 0 becomes 0.1. Low and Hi are each
            ' clamped on their own and are never compared with each other.
            Value = Math.Max(0.1, Value)
            Value = Math.Min(99.9, Value)
            m_Alarm1Low = Value
        End Set
    End Property
    Private m_Alarm1Low As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm1Hi() As Single
        Get
            Return m_Alarm1Hi
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(0.1, Value)
            Value = Math.Min(99.9, Value)
            m_Alarm1Hi = Value
        End Set
    End Property
    Private m_Alarm1Hi As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm1Hy() As Single
        Get
            Return m_Alarm1Hy
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(0.1, Value)
            ' The hysteresis ceiling is 99.8, which is 0.1 under the 99.9 maximum of Low and Hi.
            Value = Math.Min(99.8, Value)
            m_Alarm1Hy = Value
        End Set
    End Property
    Private m_Alarm1Hy As Single

    'Alarm2
    <CategoryAttribute("Alarm")> _
    Public Property Alarm2Enable() As Boolean
        Get
            Return m_Alarm2Enable
        End Get
        Set(ByVal value As Boolean)
            m_Alarm2Enable = value
        End Set
    End Property
    Private m_Alarm2Enable As Boolean

    <CategoryAttribute("Alarm")> _
    Public Property Alarm2Low() As Single
        Get
            Return m_Alarm2Low
        End Get
        Set(ByVal Value As Single)
            ' These limits accept negatives in the range -30..158, so -40 is stored as -30.
            Value = Math.Max(-30, Value)
            Value = Math.Min(158, Value)
            m_Alarm2Low = Value
        End Set
    End Property
    Private m_Alarm2Low As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm2Hi() As Single
        Get
            Return m_Alarm2Hi
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(-30, Value)
            Value = Math.Min(158, Value)
            m_Alarm2Hi = Value
        End Set
    End Property
    Private m_Alarm2Hi As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm2Hy() As Single
        Get
            Return m_Alarm2Hy
        End Get
        Set(ByVal Value As Single)
            ' The floor stays at 0.1 even though the limits may be negative. The ceiling of 157.9
            ' is again 0.1 under the 158 limit maximum.
            Value = Math.Max(0.1, Value)
            Value = Math.Min(157.9, Value)
            m_Alarm2Hy = Value
        End Set
    End Property
    Private m_Alarm2Hy As Single

    'Alarm3
    <CategoryAttribute("Alarm")> _
    Public Property Alarm3Enable() As Boolean
        Get
            Return m_Alarm3Enable
        End Get
        Set(ByVal value As Boolean)
            m_Alarm3Enable = value
        End Set
    End Property
    Private m_Alarm3Enable As Boolean

    <CategoryAttribute("Alarm")> _
    Public Property Alarm3Low() As Single
        Get
            Return m_Alarm3Low
        End Get
        Set(ByVal Value As Single)
            ' The range is -94..158, so -100 becomes -94.
            Value = Math.Max(-94, Value)
            Value = Math.Min(158, Value)
            m_Alarm3Low = Value
        End Set
    End Property
    Private m_Alarm3Low As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm3Hi() As Single
        Get
            Return m_Alarm3Hi
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(-94, Value)
            Value = Math.Min(158, Value)
            m_Alarm3Hi = Value
        End Set
    End Property
    Private m_Alarm3Hi As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm3Hy() As Single
        Get
            Return m_Alarm3Hy
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(0.1, Value)
            Value = Math.Min(157.9, Value)
            m_Alarm3Hy = Value
        End Set
    End Property
    Private m_Alarm3Hy As Single

    'Alarm4
    <CategoryAttribute("Alarm")> _
    Public Property Alarm4Enable() As Boolean
        Get
            Return m_Alarm4Enable
        End Get
        Set(ByVal value As Boolean)
            m_Alarm4Enable = value
        End Set
    End Property
    Private m_Alarm4Enable As Boolean

    <CategoryAttribute("Alarm")> _
    Public Property Alarm4Low() As Single
        Get
            Return m_Alarm4Low
        End Get
        Set(ByVal Value As Single)
            ' The range is 300..1100, so a value of 0 is raised to 300 and this limit can never be
            ' zero.
            Value = Math.Max(300, Value)
            Value = Math.Min(1100, Value)
            m_Alarm4Low = Value
        End Set
    End Property
    Private m_Alarm4Low As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm4Hi() As Single
        Get
            Return m_Alarm4Hi
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(300, Value)
            Value = Math.Min(1100, Value)
            m_Alarm4Hi = Value
        End Set
    End Property
    Private m_Alarm4Hi As Single

    <CategoryAttribute("Alarm")> _
    Public Property Alarm4Hy() As Single
        Get
            Return m_Alarm4Hy
        End Get
        Set(ByVal Value As Single)
            Value = Math.Max(0.1, Value)
            ' The 1099.9 ceiling keeps the hysteresis 0.1 under the 1100 maximum of the limits.
            Value = Math.Min(1099.9, Value)
            m_Alarm4Hy = Value
        End Set
    End Property
    Private m_Alarm4Hy As Single

    <CategoryAttribute("Device")> _
    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal Value As String)
            ' Longer text is cut to 8 characters and shorter text is padded with trailing spaces,
            ' so the stored value is always exactly 8 characters. For example, "Lab" becomes "Lab"
            ' plus five spaces. GetData writes this padded value unchanged.
            If Value.Length > 8 Then
                Value = Value.Substring(0, 8)
            End If
            m_Description = Value.PadRight(8)
        End Set
    End Property
    Private m_Description As String

    <CategoryAttribute("Device")> _
    Public Property UnitTemp() As HL1DeviceProperties.eTempUnit
        Get
            Return m_UnitTemp
        End Get
        Set(ByVal value As HL1DeviceProperties.eTempUnit)
            m_UnitTemp = value
        End Set
    End Property
    Private m_UnitTemp As HL1DeviceProperties.eTempUnit

    <CategoryAttribute("Device")> _
    Public Property MenuKeyOnlyMode() As Boolean
        Get
            Return m_MenuKeyOnlyMode
        End Get
        Set(ByVal value As Boolean)
            m_MenuKeyOnlyMode = value
        End Set
    End Property
    Private m_MenuKeyOnlyMode As Boolean

    Public Property DeviceProtectionEnabled() As Boolean
        Get
            Return m_DeviceProtectionEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_DeviceProtectionEnabled = Value
        End Set
    End Property
    Private m_DeviceProtectionEnabled As Boolean

    Public Property DeviceProtectionPassword() As String
        Get
            Return m_DeviceProtectionPassword
        End Get
        Set(ByVal Value As String)
            ' Follows the same truncate-to-8 and pad-to-8 rule as Description, and the padded form
            ' is what GetData writes.
            If Value.Length > 8 Then
                Value = Value.Substring(0, 8)
            End If
            m_DeviceProtectionPassword = Value.PadRight(8)
        End Set
    End Property
    Private m_DeviceProtectionPassword As String

    <CategoryAttribute("Device")> _
    Public Property AutoSwitchDisplayPeriod() As UInteger
        Get
            Return m_AutoSwitchDisplayPeriod
        End Get
        Set(ByVal Value As UInteger)
            ' Values over 1000 are capped at 1000, and UInteger already excludes negatives, so the
            ' stored range is 0..1000.
            If Value > 1000 Then
                Value = 1000
            End If
            m_AutoSwitchDisplayPeriod = Value
        End Set
    End Property
    Private m_AutoSwitchDisplayPeriod As UInteger


    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            Return "RPR"
        End Get
    End Property
    ''' <summary>
    ''' Fields are positional: 0-7 are alarm groups 1 and 2, 8 is the description, 9 the unit, 10
    ''' the menu-key flag, 11 protection, 12 the password, 13-20 alarm groups 3 and 4, and 21 the
    ''' display period. A parse failure, or a record with fewer than 22 fields, goes to
    ''' Communication.ExceptionHandling instead of propagating. Properties assigned before the
    ''' failing field keep their new values.
    ''' </summary>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' RemoveEmptyEntries drops blank fields, so an empty field moves every later value
            ' down one index. For example, "1;;2" yields two entries, not three.
            Dim data As String() = DataString.Split(";"c,
                StringSplitOptions.RemoveEmptyEntries)
            ' A fresh NumberFormatInfo with '.' as the decimal separator makes "12.5" parse as
            ' 12.5 on any culture, which matches what GetData writes.
            Dim nInfo As New Globalization.NumberFormatInfo
            nInfo.NumberDecimalSeparator = "."
            ' A flag is true only for the integer 1; any other number, 2 included, reads as false.
            Alarm1Enable = Integer.Parse(data(0)) = 1
            Alarm1Low = Single.Parse(data(1), nInfo)
            Alarm1Hi = Single.Parse(data(2), nInfo)
            Alarm1Hy = Single.Parse(data(3), nInfo)
            Alarm2Enable = Integer.Parse(data(4)) = 1
            Alarm2Low = Single.Parse(data(5), nInfo)
            Alarm2Hi = Single.Parse(data(6), nInfo)
            Alarm2Hy = Single.Parse(data(7), nInfo)
            ' Trimmed here, then padded back to 8 characters by the Description setter.
            Description = data(8).Trim
            ' The parsed integer is converted implicitly to the eTempUnit enum, and GetData turns
            ' it back into an integer with CInt.
            UnitTemp = Integer.Parse(data(9))
            MenuKeyOnlyMode = Integer.Parse(data(10)) = 1
            ' The encoding is inverted: 0 in the record means protection is enabled, and GetData
            ' writes 0 for enabled to match.
            DeviceProtectionEnabled = Integer.Parse(data(11)) = 0
            DeviceProtectionPassword = data(12).Trim
            Alarm3Enable = Integer.Parse(data(13)) = 1
            Alarm3Low = Single.Parse(data(14), nInfo)
            Alarm3Hi = Single.Parse(data(15), nInfo)
            Alarm3Hy = Single.Parse(data(16), nInfo)
            Alarm4Enable = Integer.Parse(data(17)) = 1
            Alarm4Low = Single.Parse(data(18), nInfo)
            Alarm4Hi = Single.Parse(data(19), nInfo)
            Alarm4Hy = Single.Parse(data(20), nInfo)
            AutoSwitchDisplayPeriod = UInteger.Parse(data(21))
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the 22 fields in exactly the order SetData reads them. For example, alarm group 1
    ''' enabled with Low 20, Hi 80 and Hy 1.27 starts the record with "1;20.0;80.0;1.3;".
    ''' </summary>
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim ParameterData As New List(Of String)
        Dim NumberFormatInfo As New Globalization.NumberFormatInfo()
        NumberFormatInfo.NumberDecimalSeparator = "."
        ParameterData.Add(IIf(Alarm1Enable, "1", "0"))
        ' The "0.0" format keeps one decimal, so 12.34 is sent as "12.3", with the same fixed '.'
        ' separator that SetData expects.
        ParameterData.Add(Alarm1Low.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm1Hi.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm1Hy.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(IIf(Alarm2Enable, "1", "0"))
        ParameterData.Add(Alarm2Low.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm2Hi.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm2Hy.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Description)
        ParameterData.Add(CInt(UnitTemp).ToString())
        ParameterData.Add(IIf(MenuKeyOnlyMode, "1", "0"))
        ' Writes 0 when protection is enabled, the same inverted encoding that SetData reads.
        ParameterData.Add(IIf(DeviceProtectionEnabled, "0", "1"))
        ParameterData.Add(DeviceProtectionPassword)
        ParameterData.Add(IIf(Alarm3Enable, "1", "0"))
        ParameterData.Add(Alarm3Low.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm3Hi.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm3Hy.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(IIf(Alarm4Enable, "1", "0"))
        ParameterData.Add(Alarm4Low.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm4Hi.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(Alarm4Hy.ToString("0.0", NumberFormatInfo))
        ParameterData.Add(AutoSwitchDisplayPeriod.ToString())
        ' Join puts separators only between fields, so the appended ';' closes the last one as
        ' well.
        Dim data As String = String.Join(";", ParameterData.ToArray) & ";"
        ' Returned as a single-element array, with the whole record in one string.
        Return {data}
    End Function
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"PPR"}
        End Get
    End Property

End Class
End Namespace
