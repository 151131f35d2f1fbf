' Covers two time-related device commands that share one epoch. DeviceStatusInfo sends RDS and
' parses the reply into a clock time and a battery field, while DeviceTimeInfo sends TID with a
' time that defaults to now. Both count whole seconds from 1 January 2000 00:00, so a time written
' by one is read back the same by the other.
Namespace HP32
Public Class DeviceStatusInfo
    Implements IReadProperty

    Public Property Time As DateTime
    Public Property Battery As String

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return String.Format("RDS")
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        ' Example DataString : 0595528816; 4.134685E-02; 9.915348E-01; 635324895;    4.67;19;OFF;0

        Dim Tokens() As String = DataString.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        ' Fewer than two non-empty tokens leave both properties unchanged. If the first token does
        ' not parse as an unsigned number, Time keeps its old value while Battery is still
        ' updated.
        If Tokens.Length >= 2 Then
            Dim aTime As UInt32

            If UInt32.TryParse(Tokens(0), aTime) Then
                _Time = New DateTime(2000, 1, 1).AddSeconds(aTime)
            End If

            _Battery = Tokens(1)
        End If
    End Sub

End Class

Public Class DeviceTimeInfo
    Implements IWriteProperty

    Public Property Time As DateTime

#Region "IWrite"
    <System.ComponentModel.Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Dim result(0) As String
            result(0) = "TID"
            Return result
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Dim result(0) As String

        ' 00:01:40 on 1 January 2000 yields 100, sent as "0000000100;". A time before 2000 gives a
        ' negative difference that cannot convert to UInt32.
        Dim SecondsDiff As UInt32 = DateDiff(DateInterval.Second, New DateTime(2000, 1, 1), Time)
        result(0) = String.Format("{0:0000000000};", SecondsDiff)

        Return result
    End Function
#End Region

    Public Sub New()
        Time = Date.Now
    End Sub
End Class
End Namespace
