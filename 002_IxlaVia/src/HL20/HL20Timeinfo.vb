' Sends the "TID" command with Time as seconds since 2000-01-01 00:00:00, written as a ten-digit,
' zero-padded decimal with a trailing ";". The default constructor takes the current local time.
Imports System.ComponentModel

Namespace HL20
    <Serializable()>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class HL20TimeInfo : Implements IWriteProperty

        <Browsable(False)>
        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Dim CommandArray(0) As String

                CommandArray(0) = "TID"
                Return CommandArray
            End Get
        End Property

        Dim m_Time As DateTime
        Property Time As DateTime
            Get
                Return m_Time
            End Get
            Set(value As DateTime)
                m_Time = value
            End Set
        End Property

        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim DatenArray(0) As String
            Dim tmpTime As UInt32

            tmpTime = DateDiff(DateInterval.Second, New DateTime(2000, 1, 1, 0, 0, 0), m_Time)
            ' Ten digits cover the whole UInt32 range, so 2000-01-02 00:00:00 gives "0000086400;".
            DatenArray(0) = tmpTime.ToString("0000000000") & ";" 'Epochtime (Sekunden seit 2000) uint32

            Return DatenArray
        End Function

        Public Sub New()
            Me.m_Time = Now
        End Sub

        Public Sub New(userTime As DateTime)
            Me.m_Time = userTime
        End Sub
    End Class
End Namespace
