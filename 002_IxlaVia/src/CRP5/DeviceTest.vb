Imports System.ComponentModel

Namespace CRP5
''' <summary>
''' Klasse, welche das Auslösen von Testbefehlen sowie auslesen des Feedbacks behandelt
''' </summary>
<Description("Test")> Public Class DeviceTest
    Implements ITestCommand, IReadProperty


#Region "Interface"

    ''' <summary>
    ''' Interne Testnummer
    ''' </summary>
    Friend m_TestNumber As eTest
    ''' <summary>
    ''' Parameter, welcher mit dem Testbefehl übergeben werden muss. Wenn nicht benötigt, bleibt der Parameter leer
    ''' </summary>
    Private m_Parameter As String
    ''' <summary>
    ''' Ergebnisvariable, welche das das Resultat des Testbefehls repräsentiert
    ''' </summary>

    Private m_TestResult() As String


    ''' <summary>
    ''' Delay, bis die Maschine wieder für neue Befehle bereit ist
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TestDelay() As Integer Implements ITestCommand.TestDelay
        Get

            ' Time each test keeps the instrument busy before it accepts new commands. Any test
            ' not listed, including a number with no enum member, gets 400.
            Select Case Test
                Case eTest.EraseEeprom : Return 4000
                Case eTest.GainAdjust : Return 30000
                Case eTest.OffsetAdjust : Return 30000
                Case eTest.TestOpticalSwitch : Return 10000
                Case eTest.TestSwitches : Return 5000

                Case Else : Return 400
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Testnummer
    ''' </summary>
    <Browsable(False)>
    Public Property TestNumber() As Integer Implements ITestCommand.TestNumber
        Get
            TestNumber = m_TestNumber
        End Get
        Set(ByVal value As Integer)
            ' The cast does not check the range, so any integer is stored and later sent as it is.
            m_TestNumber = CType(value, eTest)
        End Set
    End Property

    ''' <summary>
    ''' Testnummer
    ''' </summary>
    Public Overridable Property Test() As eTest
        Get
            Test = m_TestNumber
        End Get
        Set(ByVal value As eTest)
            m_TestNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Parameter welcher mit dem Testbefehl übergeben werden muss. Wenn nicht benötigt, bleibt der Parameter leer
    ''' </summary>
    Public Property Parameter() As String Implements ITestCommand.Parameter
        Get
            Parameter = m_Parameter
        End Get
        Set(ByVal value As String)
            m_Parameter = value
        End Set
    End Property


    ''' <summary>
    ''' Gibt das Resultat des Testbefehls zurück
    ''' </summary>
    Public Property Result() As String() Implements ITestCommand.Result
        Get
            Result = m_TestResult
        End Get
        Set(ByVal value As String())
            m_TestResult = value
        End Set
    End Property


    ''' <summary>
    ''' Each value is sent as the test number in ReadCommand, so changing a value changes the
    ''' command the instrument receives.
    ''' </summary>
    Public Enum eTest
        'Tx
        Reset = 1
        GetOpticalSwitchState = 2
        GetUart3State = 3
        TestOpticalSwitch = 4
        StartStopMaintenance = 5
        StartStopCalibration = 6
        'Tx Hidden
        'T
        BootPGM = 10
        'T + Px
        EnableWriteProtection = 15
        StoreFactorySettings = 16
        RestoreFactorySettings = 17
        EraseEeprom = 18
        SetRelays = 21
        SetValves = 22
        GetValves = 23
        SetLEDs = 24
        'TTx
        GetMeasurand = 31
        SetFlashDataFloat = 32
        SetFlashDataUInt = 33
        SetFixValue = 34
        'TNx ;(data)
        SetDACOutput1 = 41
        SetDACOutput2 = 42
        SetDACOutput3 = 43
        SetDACOutput4 = 44
        GainAdjust = 45
        OffsetAdjust = 46
        ResetAdjust = 47
        'TNx ;(read)
        BlockSwitch = 50
        TestSwitchThreshold = 51
        'TNx ;(write)
        SetSwitchThreshold = 52
        TestSwitches = 53
    End Enum

    ''' <summary>
    ''' Kommando, das Messwerte zurückgibt
    ''' </summary>
    ''' <value>Kommando</value>
    ''' <returns>String</returns>
    Public ReadOnly Property ReadCommand() As String Implements IReadProperty.ReadCommand
        Get
            ' D2 pads to at least two digits: Reset gives "01" and GainAdjust gives "45".
            Dim horg As String = Me.TestNumber.ToString("D2")
            ' Example: EraseEeprom with no parameter gives "TST 18;;". A Nothing parameter is
            ' formatted as empty text.
            Return String.Format("TST {0};{1};", horg, Me.Parameter)
        End Get
    End Property

    ''' <summary>
    ''' Antwort der Maschine entgegennehmen
    ''' </summary>
    ''' <param name="DataString">Antwort der Maschine</param>
    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Try
            ' A trailing semicolon leaves an empty last field, so "1;2;" gives three entries. If
            ' the reply is Nothing, the error goes to the handler and Result keeps its previous
            ' value.
            Result = DataString.Split(";"c)
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
#End Region


End Class
End Namespace
