Namespace HP32
''' <summary>
''' Status of one log file, read with "RDSL" and its index. The reply holds the index, the number
''' of records and the start time in seconds since 2000-01-01.
''' </summary>
Public Class DeviceLogFileStatusInfo
    Implements IReadProperty

    Public Property LogFileIndex As Integer
    Public Property LogFileVolume As Integer
    Public Property LogFileStartTime As Date

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return $"RDSL {LogFileIndex};"
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim dataStrings() As String = DataString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        If dataStrings.Length < 3 Then Exit Sub
        Dim parsedData As Integer
        Dim seconds As UInteger
        If Integer.TryParse(dataStrings(0), parsedData) Then LogFileIndex = parsedData
        If Integer.TryParse(dataStrings(1), parsedData) Then LogFileVolume = parsedData
        If UInteger.TryParse(dataStrings(2), seconds) Then LogFileStartTime = New Date(2000, 1, 1).AddSeconds(seconds)
    End Sub
End Class
End Namespace
