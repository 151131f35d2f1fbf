' Holds a logger's automatic start and stop switches and times, and converts them to and from a
' four-field semicolon record with LGA used as both the read and the write command. Times travel
' as whole seconds counted from the fixed epoch literal in the code. SetData adds the seconds to
' that epoch and GetData takes DateDiff in seconds from it, so a read followed by a write returns
' the same numbers.
Imports System.ComponentModel
Imports System.Text

Namespace HL1
Public Class HL1DeviceLogAutoStartStopConfig
    Implements IReadProperty
    Implements IWriteProperty

    <CategoryAttribute("AutoStart")> _
    Public Property AutoStartEnable() As Boolean
        Get
            Return m_AutoStartEnable
        End Get
        Set(ByVal Value As Boolean)
            m_AutoStartEnable = Value
        End Set
    End Property
    Private m_AutoStartEnable As Boolean

    <CategoryAttribute("AutoStart")> _
    Public Property AutoStopEnable() As Boolean
        Get
            Return m_AutoStopEnable
        End Get
        Set(ByVal Value As Boolean)
            m_AutoStopEnable = Value
        End Set
    End Property
    Private m_AutoStopEnable As Boolean

    <CategoryAttribute("AutoStart")> _
    Public Property AutoStartTime() As Date
        Get
            Return m_AutoStartTime
        End Get
        Set(ByVal Value As Date)
            m_AutoStartTime = Value
        End Set
    End Property
    Private m_AutoStartTime As Date

    <CategoryAttribute("AutoStart")> _
    Public Property AutoStopTime() As Date
        Get
            Return m_AutoStopTime
        End Get
        Set(ByVal Value As Date)
            m_AutoStopTime = Value
        End Set
    End Property
    Private m_AutoStopTime As Date

    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            Return "LGA"
        End Get
    End Property
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' Splitting with None keeps empty fields in place, so positions never shift. An empty
            ' or non-numeric field makes the parse throw, and the error goes to
            ' Communication.ExceptionHandling; fields set before it stay updated.
            Dim data As String() = DataString.Split(";"c, StringSplitOptions.None)
            ' Writes the backing fields directly, which has the same effect as the setters because
            ' they do no checking. A flag is true only for 1.
            m_AutoStartEnable = Integer.Parse(data(0)) = 1
            m_AutoStopEnable = Integer.Parse(data(1)) = 1
            ' For example, a field of 90 gives the epoch plus one minute thirty seconds.
            m_AutoStartTime = #1/1/2000#.AddSeconds(Long.Parse(data(2)))
            m_AutoStopTime = #1/1/2000#.AddSeconds(Long.Parse(data(3)))
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"LGA"}
        End Get
    End Property
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim sb As New StringBuilder
        sb.Append(String.Format("{0};", IIf(AutoStartEnable, "1", "0")))
        sb.Append(String.Format("{0};", IIf(AutoStopEnable, "1", "0")))
        ' DateDiff counts whole seconds, so any sub-second part is dropped, and a time before the
        ' epoch produces a negative count.
        sb.Append(String.Format("{0};", DateDiff(DateInterval.Second, #1/1/2000#, AutoStartTime)))
        sb.Append(String.Format("{0};", DateDiff(DateInterval.Second, #1/1/2000#, AutoStopTime)))
        Return {sb.ToString()}
    End Function
End Class
End Namespace
