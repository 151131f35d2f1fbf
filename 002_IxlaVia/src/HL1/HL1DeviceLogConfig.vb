' Holds a logger's enable flag, mode, interval and start time, plus a read-only stored-size
' figure, all exchanged with the LGC command. SetData reads five semicolon fields. GetData writes
' back only the first three, so the start time and size are never sent and change only through a
' read.
Imports System.ComponentModel
Imports System.Globalization

Namespace HL1
Public Class HL1DeviceLogConfig
    Implements IReadProperty
    Implements IWriteProperty

    ''' <summary>
    ''' StartStop is 0 and Loop is 1; these are the integers carried in field 1 of the record.
    ''' </summary>
    Enum eLogMode
        StartStop
        [Loop]
    End Enum

    <CategoryAttribute("Settings")> _
    Public Property LoggingEnabled() As Boolean
        Get
            Return m_LoggingEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_LoggingEnabled = Value
        End Set
    End Property
    Private m_LoggingEnabled As Boolean

    <CategoryAttribute("Settings")> _
    Public Property LoggingMode() As eLogMode
        Get
            Return m_LoggingMode
        End Get
        Set(ByVal Value As eLogMode)
            m_LoggingMode = Value
        End Set
    End Property
    Private m_LoggingMode As eLogMode

    <CategoryAttribute("Settings")> _
    Public Property LoggingInterval() As Integer
        Get
            Return m_LoggingInterval
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 30..86400, so 10 becomes 30 and 100000 becomes 86400.
            Dim nVal As Integer = Math.Max(Value, 30)
            nVal = Math.Min(nVal, 86400)
            m_LoggingInterval = nVal
        End Set
    End Property
    Private m_LoggingInterval As Integer

    <CategoryAttribute("Settings")> _
    Public Property LoggingStartTime() As Date
        Get
            Return m_LoggingStartTime
        End Get
        Set(ByVal Value As Date)
            m_LoggingStartTime = Value
        End Set
    End Property
    Private m_LoggingStartTime As Date

    Private m_LoggingSize As Integer
    <CategoryAttribute("Status")> _
    Public ReadOnly Property LoggingSize() As Integer
        Get
            Return m_LoggingSize
        End Get
    End Property

    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            Return "LGC"
        End Get
    End Property
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            Dim dfmt As String = "yyyy-MM-dd-HH.mm.ss"
            Dim data As String() = DataString.Split(";"c, StringSplitOptions.None)
            ' The encoding is inverted: 0 in the record means enabled, and GetData mirrors this.
            LoggingEnabled = Integer.Parse(data(0)) = 0
            ' The implicit enum conversion accepts any integer, including values outside the two
            ' defined members.
            LoggingMode = Integer.Parse(data(1))
            LoggingInterval = Integer.Parse(data(2))
            ' The nested Try lets an unparsable start time fall back to the epoch literal without
            ' abandoning the remaining field.
            Try
                LoggingStartTime = Date.ParseExact(data(3), dfmt, CultureInfo.InvariantCulture)
            Catch ex As Exception
                LoggingStartTime = #1/1/2000#
            End Try
            ' Assigned to the field directly because LoggingSize has no setter.
            m_LoggingSize = Integer.Parse(data(4))

        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"LGC"}
        End Get
    End Property
    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim AA As String = "{0};{1};{2};"
        ' For example, enabled, Loop and interval 60 give "0;1;60;".
        AA = String.Format(AA, IIf(LoggingEnabled, "0", "1"), CInt(LoggingMode), LoggingInterval)
        Return {AA}
    End Function
End Class
End Namespace
