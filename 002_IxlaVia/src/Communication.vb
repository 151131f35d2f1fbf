''' <summary>
''' Turns a reported error message into a thrown ApplicationException, discarding the stack trace.
''' </summary>
Public Class Communication
    Public Shared Sub ExceptionHandling(ByVal Message As String, ByVal StackTrace As String)
        Throw New ApplicationException(Message)
    End Sub
End Class
