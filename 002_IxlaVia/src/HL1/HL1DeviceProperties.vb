' Holds the HL1 device settings and converts them to and from the device's semicolon-separated
' text. SetData splits the reply to the "RPR" read command into thirteen fields and passes each
' one through the property setters, which clamp numbers and pad text. GetData writes the same
' thirteen fields in the same order, with a trailing ";", for the "PPR" write command. The field
' positions in the two methods must stay aligned, because a value read at one index is sent back
' at that same index.
Imports System.Globalization

Namespace HL1
    Public Class HL1DeviceProperties : Implements IReadProperty, IWriteProperty

        Private m_Alarm1Enable As Boolean
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm1Enable As Boolean
            Get
                Return m_Alarm1Enable
            End Get
            Set(value As Boolean)
                m_Alarm1Enable = value
            End Set
        End Property

        Private m_Alarm1Low As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm1Low As Single
            Get
                Return m_Alarm1Low
            End Get
            Set(value As Single)
                ' Clamps into 0.1..99.9, so 150 becomes 99.9 and -5 becomes 0.1. A NaN passes
                ' through both Math calls unchanged, and SetData relies on this to mark an unset
                ' limit.
                value = Math.Max(0.1, value)
                value = Math.Min(99.9, value)
                m_Alarm1Low = value
            End Set
        End Property

        Private m_Alarm1Hi As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm1Hi As Single
            Get
                Return m_Alarm1Hi
            End Get
            Set(value As Single)
                value = Math.Max(0.1, value)
                value = Math.Min(99.9, value)
                m_Alarm1Hi = value
            End Set
        End Property

        Private m_Alarm1Hy As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm1Hy As Single
            Get
                Return m_Alarm1Hy
            End Get
            Set(value As Single)
                ' Hysteresis is capped at 99.8, which is 0.1 below the limit ceiling.
                value = Math.Max(0.1, value)
                value = Math.Min(99.8, value)
                m_Alarm1Hy = value
            End Set
        End Property

        Private m_Alarm2Enable As Boolean
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm2Enable As Boolean
            Get
                Return m_Alarm2Enable
            End Get
            Set(value As Boolean)
                m_Alarm2Enable = value
            End Set
        End Property

        Private m_Alarm2Low As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm2Low As Single
            Get
                Return m_Alarm2Low
            End Get
            Set(value As Single)
                ' Alarm 2 uses the wider range -30..158, so 200 is stored as 158.
                value = Math.Max(-30, value)
                value = Math.Min(158, value)
                m_Alarm2Low = value
            End Set
        End Property

        Private m_Alarm2Hi As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm2Hi As Single
            Get
                Return m_Alarm2Hi
            End Get
            Set(value As Single)
                value = Math.Max(-30, value)
                value = Math.Min(158, value)
                m_Alarm2Hi = value
            End Set
        End Property

        Private m_Alarm2Hy As Single
        <System.ComponentModel.Category("Alarm")>
        Public Property Alarm2Hy As Single
            Get
                Return m_Alarm2Hy
            End Get
            Set(value As Single)
                ' Alarm 2 hysteresis is capped at 157.9.
                value = Math.Max(0.1, value)
                value = Math.Min(157.9, value)
                m_Alarm2Hy = value
            End Set
        End Property

        Private m_Description As String
        <System.ComponentModel.Category("Device")>
        Public Property Description As String
            Get
                Return m_Description
            End Get
            Set(value As String)
                ' Always stores exactly 8 characters: longer text is cut and shorter text is
                ' right-padded with spaces, so "Lab" becomes "Lab     ". A Nothing value throws on
                ' .Length.
                If value.Length > 8 Then
                    value = value.Substring(0, 8)
                End If
                m_Description = value.PadRight(8)
            End Set
        End Property

        ''' <summary>
        ''' These numeric values are what SetData parses from field 9 and what GetData writes back
        ''' as an integer.
        ''' </summary>
        Public Enum eTempUnit
            Fahrenheit = 0
            Celcius = 1
        End Enum
        Private m_UnitTemp As eTempUnit
        <System.ComponentModel.Category("Device")>
        Public Property UnitTemp As eTempUnit
            Get
                Return m_UnitTemp
            End Get
            Set(value As eTempUnit)
                m_UnitTemp = value
            End Set
        End Property

        Private m_MenuKeyOnlyMode As Boolean
        <System.ComponentModel.Category("Device")>
        Public Property MenuKeyOnlyMode As Boolean
            Get
                Return m_MenuKeyOnlyMode
            End Get
            Set(value As Boolean)
                m_MenuKeyOnlyMode = value
            End Set
        End Property

        Private m_DeviceProtectionPassword As String
        ''' <summary>
        ''' True is exchanged with the device as "0" and False as "1", in both SetData and GetData.
        ''' </summary>
        Public Property DeviceProtectionEnabled As Boolean
            Get
                Return m_DeviceProtectionEnabled
            End Get
            Set(value As Boolean)
                m_DeviceProtectionEnabled = value
            End Set
        End Property
        Private m_DeviceProtectionEnabled As Boolean
        Public Property DeviceProtectionPassword As String
            Get
                Return m_DeviceProtectionPassword
            End Get
            Set(value As String)
                ' Uses the same 8-character truncate-and-pad rule as Description.
                If value.Length > 8 Then
                    value = value.Substring(0, 8)
                End If
                m_DeviceProtectionPassword = value.PadRight(8)
            End Set
        End Property

        Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return "RPR"
            End Get
        End Property

        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                ' A missing field or an unparseable number jumps to the catch. That property and
                ' all later ones then keep their previous values.
                Dim sArray() As String = DataString.Split(";")
                ' A fresh NumberFormatInfo with "." as the decimal separator keeps parsing
                ' independent of the current culture, so "12.5" reads as 12.5 everywhere.
                Dim enUSFormat As New NumberFormatInfo
                enUSFormat.NumberDecimalSeparator = "."
                ' Fields 0–3 may hold placeholders ("-" for the flag, "--.--" for values). Each
                ' property is preset to False or NaN and is only overwritten when a real value is
                ' present.
                Me.Alarm1Enable = False
                If sArray(0).Trim <> "-" Then
                    Me.Alarm1Enable = (Integer.Parse(sArray(0)) = 1)
                End If
                ' 0.0F / 0.0F yields NaN, which GetData later writes back as "--.--".
                Me.Alarm1Low = 0.0F / 0.0F
                If sArray(1) <> "--.--" Then
                    Me.Alarm1Low = Single.Parse(sArray(1), enUSFormat)
                End If
                Me.Alarm1Hi = 0.0F / 0.0F
                If sArray(2) <> "--.--" Then
                    Me.Alarm1Hi = Single.Parse(sArray(2), enUSFormat)
                Else
                    Me.Alarm1Hi = 0.0F / 0.0F
                End If
                Me.Alarm1Hy = 0.0F / 0.0F
                If sArray(3) <> "--.--" Then
                    Me.Alarm1Hy = Single.Parse(sArray(3), enUSFormat)
                Else
                    Me.Alarm1Hy = 0.0F / 0.0F
                End If
                ' Fields 4–7 have no placeholder branch, so a non-numeric value there goes
                ' straight to the catch.
                Me.Alarm2Enable = (Integer.Parse(sArray(4)) = 1)
                Me.Alarm2Low = Single.Parse(sArray(5), enUSFormat)
                Me.Alarm2Hi = Single.Parse(sArray(6), enUSFormat)
                Me.Alarm2Hy = Single.Parse(sArray(7), enUSFormat)
                Me.Description = sArray(8).Trim()
                ' The integer becomes an eTempUnit without a range check, so a value other than 0
                ' or 1 is stored as is.
                Me.UnitTemp = Integer.Parse(sArray(9))
                Me.MenuKeyOnlyMode = (Integer.Parse(sArray(10)) = 1)
                ' The flag is inverted: "0" means protection is on.
                Me.DeviceProtectionEnabled = (Integer.Parse(sArray(11)) = 0)
                Me.DeviceProtectionPassword = sArray(12).Trim()
            Catch ex As Exception
                ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim OutList As New List(Of String)
            Dim LogListString As String
            Dim enUSFormat As New NumberFormatInfo
            enUSFormat.NumberDecimalSeparator = "."
            ' An unset (NaN) value goes back out as the device's "--.--" placeholder.
            enUSFormat.NaNSymbol = "--.--"

            ' IIf returns Object, and the "1" or "0" string is converted to String on Add.
            OutList.Add(IIf(Me.Alarm1Enable, "1", "0"))
            ' Format "0.0" gives one decimal, so 45 becomes "45.0", and a NaN prints as "--.--"
            ' through NaNSymbol.
            OutList.Add(Me.Alarm1Low.ToString("0.0", enUSFormat))
            OutList.Add(Me.Alarm1Hi.ToString("0.0", enUSFormat))
            OutList.Add(Me.Alarm1Hy.ToString("0.0", enUSFormat))
            OutList.Add(IIf(Me.Alarm2Enable, "1", "0"))
            OutList.Add(Me.Alarm2Low.ToString("0.0", enUSFormat))
            OutList.Add(Me.Alarm2Hi.ToString("0.0", enUSFormat))
            OutList.Add(Me.Alarm2Hy.ToString("0.0", enUSFormat))
            OutList.Add(Me.Description)
            OutList.Add(CInt(Me.UnitTemp).ToString)
            OutList.Add(IIf(Me.MenuKeyOnlyMode, "1", "0"))
            OutList.Add(IIf(Me.DeviceProtectionEnabled, "0", "1"))
            OutList.Add(Me.DeviceProtectionPassword)

            ' The whole record becomes one string with a trailing separator, such as
            ' "1;45.0;55.0;1.0;0;-30.0;158.0;0.1;Lab     ;1;0;1;pass    ;". It is returned as the
            ' single element of the array.
            LogListString = String.Join(";", OutList.ToArray()) & ";"

            Return {LogListString}
        End Function

        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Return {"PPR"}
            End Get
        End Property
    End Class
End Namespace
