' Parses the reply to the "RDS" status command: battery level, device clock, logging flag and
' protection flag, taken from semicolon-separated fields 0 to 3.
Imports System.Globalization

Namespace HL1
    Public Class HL1DeviceStatus : Implements IReadProperty
        Property BatteryStatus As Integer
        Property DeviceDateTime As DateTime
        Property LoggingEnabled As Boolean
        Property DeviceProtectionEnabled As Boolean

        Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
            Get
                Return "RDS"
            End Get
        End Property
        Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
            Try
                Dim TimeFormatString As String = "yyyy-MM-dd-HH.mm.ss"
                Dim sArray() As String = DataString.Split(";")
                ' Strips the percent sign, so "13%" becomes 13.
                Me.BatteryStatus = Integer.Parse(sArray(0).Replace("%", "")) 'z.B. 13%
                Try
                    ' A date that cannot be parsed, such as the all-zero one, falls back to
                    ' 2000-01-01 without stopping the remaining fields.
                    Me.DeviceDateTime = DateTime.ParseExact(sArray(1), TimeFormatString, CultureInfo.InvariantCulture) 'z.B. 0000-00-00-00.00.00
                Catch ex As Exception
                    Me.DeviceDateTime = New DateTime(2000, 1, 1, 0, 0, 0)
                End Try
                ' Both flags are inverted: "0" means true.
                Me.LoggingEnabled = (Integer.Parse(sArray(2)) = 0)
                Me.DeviceProtectionEnabled = (Integer.Parse(sArray(3)) = 0)
            Catch ex As Exception
                ExceptionHandling(ex.Message, ex.StackTrace)
            End Try

        End Sub

    End Class

End Namespace
