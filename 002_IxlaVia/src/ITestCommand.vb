''' <summary>
''' Describes a numbered test with a settable string parameter, a read-only delay and an array of
''' result strings.
''' </summary>
Public Interface ITestCommand
    Property TestNumber As Integer
    ReadOnly Property TestDelay As Integer
    Property Parameter As String
    Property Result As String()
End Interface
