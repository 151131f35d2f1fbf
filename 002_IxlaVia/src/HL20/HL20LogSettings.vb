' Parses the semicolon-separated HL20 log settings (status, mode, interval, time, entry count) and
' derives the time of the first logged record. HL20LogFile uses that time to timestamp entries.
' With fewer than five fields, all settings stay unchanged.
Imports System.ComponentModel

Namespace HL20
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class HL20LogSettings : Inherits HygroClip.DeviceLogSettings

        Public Overrides Sub SetData(ByRef DataString As String)
            Try
                Dim sArray() As String = DataString.Split(";")
                Dim LogSize As Integer
                Dim tmpTime As DateTime

                If sArray.Length >= 5 Then
                    ' A first field of "255" resets all five fields to zero before parsing.
                    If sArray(0) = "255" Then
                        sArray(0) = "0"
                        sArray(1) = "0"
                        sArray(2) = "0"
                        sArray(3) = "0"
                        sArray(4) = "0"
                    End If

                    m_Status = CInt(Val(sArray(0)))
                    m_Mode = CInt(Val(sArray(1)))
                    ' Interval and time are counted in 5-second units, so "12" gives 60 s and
                    ' "720" gives 2000-01-01 01:00:00.
                    m_Intervall = TimeSpan.FromSeconds(CDbl(sArray(2)) * 5)
                    Me.m_StartTime = New DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(Conversion.Val(sArray(3)) * 5)
                    LogSize = CInt(Val(sArray(4)))

                    ' An overflowed log always counts as full with 21500 entries, whatever field 4
                    ' says.
                    If m_Status = eLogStatus.StartedAndOverflow Or m_Status = eLogStatus.StoppedAndOverflow Then
                        m_Size = 21500
                    Else
                        m_Size = LogSize
                    End If

                    ' For a stopped, not-full log, the parsed time is moved back by Size
                    ' intervals. For example, 100 entries at 60 s move it 6000 s earlier.
                    If m_Status = eLogStatus.Stopped And m_Size < 21500 Then
                        StartTime = m_StartTime.AddSeconds(m_Intervall.TotalSeconds * m_Size * -1)
                    ElseIf m_Mode = eLogMode.RingBuffer Then
                        If m_Status = eLogStatus.StartedAndOverflow Then
                            ' A running overflowed ring buffer counts back 21500 intervals from
                            ' the current time truncated to the minute.
                            tmpTime = Now.Date
                            tmpTime = tmpTime.AddHours(Now.Hour)
                            tmpTime = tmpTime.AddMinutes(Now.Minute)
                            StartTime = tmpTime.AddSeconds(-21500 * m_Intervall.TotalSeconds)
                        End If
                        If m_Status = eLogStatus.StoppedAndOverflow Then
                            StartTime = m_StartTime.AddSeconds(-21500 * m_Intervall.TotalSeconds)
                        End If
                    End If
                End If
            Catch ex As Exception
                ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

    End Class
End Namespace
