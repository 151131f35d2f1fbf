' Requests a batch's status with "RDSB n;" and reads back its index and volume from the first two
' fields.
Namespace HP32
Public Class DeviceBatchStatusInfo
    Implements IReadProperty

    Public Property BatchIndex As Integer
    Public Property BatchVolume As Integer

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return $"RDSB {BatchIndex};"
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim dataStrings() As String = DataString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        If dataStrings.Length < 2 Then Exit Sub
        Dim parsedData As Integer
        ' A leading "b " is stripped before parsing. A field that fails to parse leaves its
        ' property unchanged, so "b 3;x;" sets only BatchIndex, to 3.
        If Integer.TryParse(dataStrings(0).Replace("b ", ""), parsedData) Then BatchIndex = parsedData
        If Integer.TryParse(dataStrings(1), parsedData) Then BatchVolume = parsedData
    End Sub
End Class
End Namespace
