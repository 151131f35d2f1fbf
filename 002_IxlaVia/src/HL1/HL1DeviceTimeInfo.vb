' Sends the "TID" command carrying a time as a decimal count of seconds since 2000-01-01 00:00:00.
' The Time setter stores the value rebuilt from that whole-second count, so GetData sends exactly
' what Time returns.
Namespace HL1
    Public Class HL1DeviceTimeInfo
        Implements IWriteProperty

        Dim m_Time As DateTime
        Public Property Time As DateTime
            Get
                Return m_Time
            End Get
            Set(value As DateTime)
                Dim DeltaTime As UInt32

                ' Only whole seconds survive, so any fraction of a second in value is not kept.
                DeltaTime = DateDiff(DateInterval.Second, New DateTime(2000, 1, 1, 0, 0, 0), value)
                DeltaTime = CUInt(Math.Max(DeltaTime, 0))
                DeltaTime = Math.Min(DeltaTime, UInt32.MaxValue)

                m_Time = New DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(DeltaTime)

            End Set
        End Property
        Public Sub New()
            ' Without an argument, the current local time is used.
            Me.New(Now)
        End Sub

        Public Sub New(time As DateTime)
            Me.Time = time
        End Sub

        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim OutList As New List(Of String)
            Dim unixSeconds As UInt32

            ' The count is measured from 2000, not 1970, so 2000-01-02 00:00:00 gives "86400".
            unixSeconds = DateDiff(DateInterval.Second, New System.DateTime(2000, 1, 1, 0, 0, 0), Me.Time)
            OutList.Add(unixSeconds.ToString)

            Return OutList.ToArray
        End Function

        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Return {"TID"}
            End Get
        End Property
    End Class
End Namespace
