' Provides read-only views over the inherited status Data fields and the Battery value: device
' clock, password and battery charge.
Imports System.ComponentModel

Namespace HL20
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Public Class HL20StatusInfo : Inherits HygroClip.DeviceStatusInfo

        <Category("Device")>
        Public ReadOnly Property DeviceTime As DateTime
            Get
                Dim NumericTime As Double

                ' Data(8) holds seconds since 2000-01-01. Val yields 0 for non-numeric text, which
                ' gives 2000-01-01 00:00:00.
                NumericTime = Conversion.Val(Me.Data(8))
                Return New DateTime(2000, 1, 1, 0, 0, 0).AddSeconds(NumericTime)
            End Get
        End Property

        <Category("Device")>
        Public ReadOnly Property Password As String
            Get
                Return Me.Data(9)
            End Get
        End Property

        <Category("Device")> _
        Public ReadOnly Property BatteryStatusString As String
            Get
                Dim Percent As Integer

                ' Maps Battery linearly from 3600 (0%) to 4500 (100%) and clamps to that range, so
                ' 4050 gives 50%. BatteryStatusPercent uses the same formula without the "%" sign.
                Percent = ((Me.Battery - 3600) / 900) * 100

                If Percent > 100 Then Percent = 100
                If Percent < 0 Then Percent = 0

                Return Format(Percent, "0") & "%"
            End Get
        End Property

        <Category("Device")> _
        Public ReadOnly Property BatteryStatusPercent As Integer
            Get
                Dim Percent As Integer

                Percent = ((Me.Battery - 3600) / 900) * 100

                If Percent > 100 Then Percent = 100
                If Percent < 0 Then Percent = 0

                Return Percent
            End Get
        End Property

    End Class
End Namespace
