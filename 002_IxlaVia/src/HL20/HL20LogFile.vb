' Reads the HL20 log memory and turns it into timestamped temperature and humidity entries.
' ReadCommand sizes the "HRD" request from StatusInfo, so StatusInfo must already hold the parsed
' log settings. SetData then converts the hex reply to bytes and finds the oldest record when an
' overflowed ring buffer has wrapped. It decodes three bytes per record into m_LoggData, starting
' at StatusInfo.StartTime and stepping the time by StatusInfo.Intervall.
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Imports System.Globalization


Namespace HL20
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class HL20LogFile : Inherits HygroClip.DeviceLogFile

        Protected m_StatusInfo As HL20LogSettings
        Public Property StatusInfo As HL20LogSettings
            Get
                Return m_StatusInfo
            End Get
            Set(value As HL20LogSettings)
                m_StatusInfo = value
            End Set
        End Property

        <Browsable(False)>
        Public Overrides ReadOnly Property ReadCommand As String
            Get
                Dim RCMD As String
                Dim DLength As Integer 'Anzahl der Byte's
                Dim AdressString As String
                Dim LengthString As String

                ' An overflowed log reads the whole memory: &HFBF7 is 64503 bytes, or 21501
                ' records of 3 bytes. Otherwise the length is Size × 3, so Size 100 gives "HRD
                ' 0000012C".
                If m_StatusInfo.Status = HygroClip.DeviceLogSettings.eLogStatus.StartedAndOverflow Or m_StatusInfo.Status = HygroClip.DeviceLogSettings.eLogStatus.StoppedAndOverflow Then
                    DLength = &HFBF7
                Else
                    DLength = CInt(m_StatusInfo.Size * 3) '3 Byte pro Eintrag
                End If

                AdressString = "0000" '4 Byte Start Adresse im Speicher(Hex)
                LengthString = CInt(DLength).ToString("X4") '4 Byte Laenge der Logdaten (HEX)

                RCMD = "HRD " & AdressString & LengthString

                Return RCMD
            End Get
        End Property

        Public Overrides Sub SetData(ByRef DataString As String)
            Try
                Dim logValue1 As UInt16
                Dim logValue2 As UInt16
                Dim tmpTime As DateTime
                Dim ByteArray As New List(Of Byte)
                Dim tmpByteVal As Byte
                Dim Tcnt As Integer
                Dim Hcnt As Integer 'Zähler: Anzahl der Hum-Werte Adresse im ByteArray
                Dim WithLogValue As Integer
                Dim LogValue As Integer
                Dim TempValue1 As Single
                Dim HumiValue As Single

                ' Trims "}" and spaces from both ends before hex decoding.
                DataString = DataString.Trim("}"c, " "c)

                ' Each two characters become one byte. Decoding stops at the first pair that is
                ' not hex, and an odd last character is ignored.
                For cnt As Integer = 0 To (DataString.Length \ 2) - 1
                    If Byte.TryParse(DataString.Substring(cnt * 2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, tmpByteVal) Then
                        ByteArray.Add(tmpByteVal)
                    Else
                        Exit For
                    End If
                Next

                tmpTime = m_StatusInfo.StartTime

                WithLogValue = 0
                ' In an overflowed ring buffer, a record of three &HFF bytes marks the wrap point,
                ' and decoding starts at the record after it. For example, a marker at byte 300
                ' (record 100) gives a start of 101. With no marker, or with fewer than &HFBF7
                ' bytes, decoding starts at 0.
                If m_StatusInfo.Mode = HygroClip.DeviceLogSettings.eLogMode.RingBuffer Then
                    If m_StatusInfo.Status = HygroClip.DeviceLogSettings.eLogStatus.StartedAndOverflow Or m_StatusInfo.Status = HygroClip.DeviceLogSettings.eLogStatus.StoppedAndOverflow Then
                        If ByteArray.Count >= &HFBF7 Then
                            Tcnt = 0
                            While Tcnt <= &HFBF4
                                If ByteArray(Tcnt) = &HFF And ByteArray(Tcnt + 1) = &HFF And ByteArray(Tcnt + 2) = &HFF Then
                                    WithLogValue = Tcnt / 3 + 1
                                    Exit While
                                End If
                                Tcnt = Tcnt + 3
                            End While
                        End If
                    End If
                End If

                m_LoggData.Clear()

                For cnt As Integer = 0 To (ByteArray.Count / 3) - 1
                    ' Record indexes wrap at 21501, so start 101 with cnt 21400 reads record 0.
                    If cnt + WithLogValue < 21501 Then
                        Hcnt = (cnt + WithLogValue) * 3
                    Else
                        Hcnt = (cnt + WithLogValue - 21501) * 3
                    End If

                    ' The three bytes form a little-endian 24-bit value.
                    LogValue = ByteArray(Hcnt) + &H100 * ByteArray(Hcnt + 1) + &H10000 * ByteArray(Hcnt + 2)

                    ' The low 10 bits hold temperature in tenths, so 235 gives 23.5. The value
                    ' 1023 means no reading and becomes NaN.
                    logValue1 = (LogValue And &H3FF)


                    If logValue1 = 1023 Then
                        TempValue1 = Single.NaN
                    Else
                        TempValue1 = CSng(logValue1 / 10)
                    End If


                    ' The upper 14 bits hold humidity as value/20 - 100, so 3000 gives 50. The
                    ' value 16383 means no reading.
                    logValue2 = (LogValue \ 1024)

                    If logValue2 = 16383 Then
                        HumiValue = Single.NaN
                    Else
                        HumiValue = CSng(logValue2 / 20 - 100)
                    End If

                    m_LoggData.Add(New LoggEntry(tmpTime, TempValue1, HumiValue))

                    tmpTime = tmpTime.Add(m_StatusInfo.Intervall)
                Next
            Catch ex As Exception
                ExceptionHandling(ex.Message, ex.StackTrace)
            End Try
        End Sub

        Public Sub New()
            Me.m_StatusInfo = New HL20LogSettings()
        End Sub

    End Class
End Namespace
