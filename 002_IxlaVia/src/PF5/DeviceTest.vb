' Wraps one device test command: the caller picks a test and a parameter, ReadCommand builds the
' request text, and SetData stores the semicolon-separated reply in Result. Test and TestNumber
' are two views of the same m_TestNumber field, one typed as eTest and one as Integer for
' ITestCommand. TestDelay returns a wait value that depends on the test currently selected.
Imports System.ComponentModel

Namespace PF5
<Description("Test")>
Public Class DeviceTest
    Implements ITestCommand
    Implements IReadProperty
    Friend m_TestNumber As eTest
    Private m_Parameter As String
    Private m_TestResult() As String

    <Browsable(False)>
    Public ReadOnly Property TestDelay() As Integer Implements ITestCommand.TestDelay
        Get
            ' The user differential-pressure acquire and delete tests get 1000, adjust gets 5000,
            ' and every other test gets 400.
            If Test = eTest.AcquireUserDiffPressure Then
                Return 1000
            ElseIf Test = eTest.DelectAcquiredUserDiffPressue Then
                Return 1000
            ElseIf Test = eTest.AdjustUserDiffPressure Then
                Return 5000
            Else
                Return 400
            End If
        End Get
    End Property

    <Browsable(False)>
    Public Property TestNumber() As Integer Implements ITestCommand.TestNumber
        Get
            Return CInt(m_TestNumber)
        End Get
        Set(ByVal value As Integer)
            ' Any integer is accepted and cast, so numbers not listed in eTest become unnamed enum
            ' values rather than an error.
            m_TestNumber = CType(value, eTest)
        End Set
    End Property

    Public Enum eTest
        Reset = 1
        TestUart = 3
        TestSwitch = 4
        EnableWriteProtection = 15
        StoreFactorySettings = 16
        RestoreFactorySettings = 17
        EraseEEPROM = 18
        SetRelays = 21
        SetValves = 22
        GetMeasurand = 31
        SetFlashDataFloat = 32
        SetFlashDataUInt = 33
        AddLookupTableEntry = 34
        DeleteLookupTable = 35
        GetAverageCountsOrDiffpressure = 36
        SetFixValue = 40
        SetPF5DiffPressureOffset = 41
        SetPF4DiffPressureOffset = 42
        ResetPF4PF5DiffPressureOffset = 43
        PT100OffsetAdjust = 45
        PT100DeleteOffsetAdjust = 46
        AcquireUserDiffPressure = 51
        AdjustUserDiffPressure = 52
        DelectAcquiredUserDiffPressue = 53
        DeleteUserDiffPressureAdjust = 54
        EraseDACEeprom = 61
        ReadDACEeprom = 62
        WriteDACGain = 63
        WriteDACOffset = 64
    End Enum

    Public Overridable Property Test() As eTest
        Get
            Return m_TestNumber
        End Get
        Set(ByVal value As eTest)
            m_TestNumber = value
        End Set
    End Property

    Public Property Parameter() As String Implements ITestCommand.Parameter
        Get
            Return m_Parameter
        End Get
        Set(ByVal value As String)
            m_Parameter = value
        End Set
    End Property

    Public Property Result() As String() Implements ITestCommand.Result
        Get
            Return m_TestResult
        End Get
        Set(ByVal value() As String)
            m_TestResult = value
        End Set
    End Property

    Public ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            ' Pads to at least two digits, so Reset gives "TST 01;param;". A Nothing Parameter
            ' leaves its field empty, giving "TST 01;;".
            Dim cmd As String = TestNumber.ToString("D2")
            Return String.Format("TST {0};{1};", cmd, Parameter)
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' A reply ending in ";" yields a trailing empty element. A Nothing DataString throws;
            ' the exception goes to Communication.ExceptionHandling and Result keeps its old
            ' value.
            Result = DataString.Split(";")
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
End Class
End Namespace
