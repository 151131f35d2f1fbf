Namespace HP32
''' <summary>
''' One recorded log file, read with "LRD" and its index. The reply holds the file index, then 3
''' fields per entry: time in seconds since 2000-01-01, humidity and temperature.
''' </summary>
Public Class DeviceLogFile
    Implements IReadProperty

    Public Property LogFileIndex As UInteger
    Public Property LogFileEntries As New List(Of LogFileEntry)

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return $"LRD {LogFileIndex};"
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim dataStrings() As String = DataString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        If dataStrings.Length < 1 Then Exit Sub
        Try
            LogFileIndex = UInteger.Parse(dataStrings(0))
            LogFileEntries.Clear()
            For i As Integer = 0 To (dataStrings.Length - 1) \ 3 - 1
                LogFileEntries.Add(New LogFileEntry With {
                    .Time = New Date(2000, 1, 1).AddSeconds(UInteger.Parse(dataStrings(1 + i * 3))),
                    .Value1 = VbExtensions.Val(dataStrings(2 + i * 3)),
                    .Value2 = VbExtensions.Val(dataStrings(3 + i * 3))})
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
End Class

Public Class LogFileEntry
    Public Property Time As Date
    Public Property Value1 As Single
    Public Property Value2 As Single
End Class
End Namespace
