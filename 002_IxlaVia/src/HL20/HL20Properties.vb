' Adds HL20-specific enumerations to the shared device properties and exposes the display timeout
' as byte 19 of the inherited Data buffer.
Imports System.ComponentModel
Namespace HL20
    Public Class HL20Properties : Inherits HygroClip.DeviceProperties
        Enum eDisplayTimeout
            TimeoutOff = 0
            Timeout1Min = 1
            Timeout5min = 2
            Timeout10Min = 3
            Timeout20min = 4
        End Enum

        Enum eDisplayAccuracy As Byte
            OneDecimal = 1
            TwoDecimals = 2
        End Enum

        Enum eHl20Backlight As Byte
            AllwaysOff = 0
            OnAfterKeyPress = 1
        End Enum

        Enum eHl20Calculation
            CALC_NONE
            CALC_DEWPOINT_DP
            CALC_FROSTPOINT_FP
        End Enum

        <Category("Display")>
        Public Property DisplayTimeout As eDisplayTimeout
            Get
                Return Data(19) '0bxxxx xx11: zyx: 000 => Opkey Timeout OFF (Always On) 001 => 1 Min 010 => 5 Min 011 => 10 Min 100 => 20 Min
            End Get
            Set(value As eDisplayTimeout)
                ' The setter replaces the whole byte, so any other bits stored there are
                ' overwritten with the enum value 0–4.
                Data(19) = CByte(value)
            End Set
        End Property

    End Class
End Namespace
