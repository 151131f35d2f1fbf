' Extends the inherited Data byte buffer with views for specific device variants. The Pt100
' variant gives each of its three analog outputs a one-byte source selector. The V2 variants pack
' an exponential-filter flag into the differential-pressure filter word at bytes 4–5.
' ExponentialEnable and DPressureFilter therefore read and write the same two bytes, and each
' setter must keep the other's part intact. DevicePropertiesPt100V2 repeats the V2 logic on top of
' the Pt100 class, so it has both the selectors and the flag.
Imports System.ComponentModel

Namespace PF5
Public Class DevicePropertiesPt100
    Inherits DeviceProperties

    ''' <summary>
    ''' Values are the raw selector bytes: 2 and 4 are left unnamed, and AmbiP, Flow and VFlow
    ''' follow 5 as 6, 7 and 8. A stored byte outside these is still cast and returned as an unnamed
    ''' enum value.
    ''' </summary>
    Public Enum eDataSelectPt100 As Byte
        Unused
        DiffPressure
        Temp = 3
        AnalogInput = 5
        AmbiP
        Flow
        VFlow
    End Enum

    <Category("Output1")>
    Public Property Out1SelectPt100() As eDataSelectPt100
        Get
            ' The three output selectors sit 12 bytes apart, at offsets 304, 316 and 328.
            Return CType(Data(304), eDataSelectPt100)
        End Get
        Set(ByVal value As eDataSelectPt100)
            Data(304) = CByte(value)
        End Set
    End Property

    <Category("Output2")>
    Public Property Out2SelectPt100() As eDataSelectPt100
        Get
            Return CType(Data(316), eDataSelectPt100)
        End Get
        Set(ByVal value As eDataSelectPt100)
            Data(316) = CByte(value)
        End Set
    End Property

    <Category("Output3")>
    Public Property Out3SelectPt100() As eDataSelectPt100
        Get
            Return CType(Data(328), eDataSelectPt100)
        End Get
        Set(ByVal value As eDataSelectPt100)
            Data(328) = CByte(value)
        End Set
    End Property
End Class

Public Class DevicePropertiesV2
    Inherits DeviceProperties

    <Category("DiffPressure")>
    Public Property ExponentialEnable As Boolean
        Get
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            ' A stored word of 100 or more means the exponential filter is on; for example 105
            ' reads as enabled, with DPressureFilter 5.
            Return (filter >= 100)
        End Get
        Set(value As Boolean)
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            ' Adding or removing exactly 100 flips the flag and keeps the filter value; setting
            ' the state it already has leaves the word unchanged.
            If value = True And filter < 100 Then
                filter += 100
            ElseIf value = False And filter >= 100 Then
                filter -= 100
            End If
            Dim vd() As Byte = BitConverter.GetBytes(filter)
            Array.Copy(vd, 0, Data, 4, 2)
        End Set
    End Property

    <Category("DiffPressure")>
    Public Overrides Property DPressureFilter As UInt16
        Get
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            If filter >= 100 Then
                filter -= 100
            End If
            Return filter
        End Get
        Set(value As UInt16)
            ' ExponentialEnable is read from the old word before it is overwritten, so a new
            ' filter value keeps the current flag: writing 7 while enabled stores 107.
            If ExponentialEnable Then
                value = value + 100
            End If
            Dim vd() As Byte = BitConverter.GetBytes(value)
            Array.Copy(vd, 0, Data, 4, 2)
        End Set
    End Property
End Class

Public Class DevicePropertiesPt100V2
    Inherits DevicePropertiesPt100

    <Category("DiffPressure")>
    Public Property ExponentialEnable As Boolean
        Get
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            Return (filter >= 100)
        End Get
        Set(value As Boolean)
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            If value = True And filter < 100 Then
                filter += 100
            ElseIf value = False And filter >= 100 Then
                filter -= 100
            End If
            Dim vd() As Byte = BitConverter.GetBytes(filter)
            Array.Copy(vd, 0, Data, 4, 2)
        End Set
    End Property

    <Category("DiffPressure")>
    Public Overrides Property DPressureFilter As UInt16
        Get
            Dim filter As UInt16 = BitConverter.ToUInt16(Data, 4)
            If filter >= 100 Then
                filter -= 100
            End If
            Return filter
        End Get
        Set(value As UInt16)
            If ExponentialEnable Then
                value = value + 100
            End If
            Dim vd() As Byte = BitConverter.GetBytes(value)
            Array.Copy(vd, 0, Data, 4, 2)
        End Set
    End Property
End Class
End Namespace
