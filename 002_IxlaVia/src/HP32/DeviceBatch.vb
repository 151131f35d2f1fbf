' Requests one stored batch with "BRD n;" and parses the reply into a name and a list of
' measurement records. After the index and name fields, each record takes fourteen consecutive
' fields: number, time, four names, four values and four units.
Namespace HP32
Public Class DeviceBatch
    Implements IReadProperty

    Public Property BatchIndex As Integer
    Public Property BatchName As String
    Public Property BatchEntries As List(Of BatchEntry)

    Public Sub New()
        BatchEntries = New List(Of BatchEntry)
    End Sub

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return $"BRD {BatchIndex};"
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        Dim dataStrings() As String = DataString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        ' Fewer than two non-empty fields leaves the index, name and entries as they were.
        If dataStrings.Length < 2 Then Exit Sub

        Try
            Me.BatchIndex = Integer.Parse(dataStrings(0))
            Me.BatchName = dataStrings(1).Trim
            ' The list is cleared only after the index parses, so a bad index field keeps the
            ' previous entries.
            BatchEntries.Clear()

            ' Only whole records are read: 31 fields give (31 - 2) \ 14 = 2 entries, and the
            ' leftover field is ignored. Empty fields were dropped by the split, so the 14-field
            ' stride assumes none of them is blank.
            Dim entryCount As Integer = (dataStrings.Length - 2) \ 14
            For i As Integer = 0 To entryCount - 1
                Dim entry As New BatchEntry
                ' The entry is added before its fields are parsed, so a parse failure leaves this
                ' partly filled entry in the list.
                BatchEntries.Add(entry)

                entry.Number = Integer.Parse(dataStrings(2 + i * 14 + 0))
                ' The field is an unsigned count of seconds added to the fixed base Date; for
                ' example, 86400 gives the day after that base.
                entry.Time = New Date(2000, 1, 1).AddSeconds(UInteger.Parse(dataStrings(2 + i * 14 + 1)))
                entry.Value1Name = dataStrings(2 + i * 14 + 2)
                entry.Value2Name = dataStrings(2 + i * 14 + 3)
                entry.Value3Name = dataStrings(2 + i * 14 + 4)
                entry.Value4Name = dataStrings(2 + i * 14 + 5)
                entry.Value1 = VbExtensions.Val(dataStrings(2 + i * 14 + 6))
                entry.Value2 = VbExtensions.Val(dataStrings(2 + i * 14 + 7))
                entry.Value3 = VbExtensions.Val(dataStrings(2 + i * 14 + 8))
                entry.Value4 = VbExtensions.Val(dataStrings(2 + i * 14 + 9))
                entry.Value1Unit = dataStrings(2 + i * 14 + 10)
                entry.Value2Unit = dataStrings(2 + i * 14 + 11)
                entry.Value3Unit = dataStrings(2 + i * 14 + 12)
                entry.Value4Unit = dataStrings(2 + i * 14 + 13)
            Next
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub
End Class

''' <summary>
''' Plain record that DeviceBatch.SetData fills from fourteen consecutive reply fields.
''' </summary>
Public Class BatchEntry

    Public Property Number As Integer
    Public Property Time As Date
    Public Property Value1Name As String
    Public Property Value2Name As String
    Public Property Value3Name As String
    Public Property Value4Name As String
    Public Property Value1 As Single
    Public Property Value2 As Single
    Public Property Value3 As Single
    Public Property Value4 As Single
    Public Property Value1Unit As String
    Public Property Value2Unit As String
    Public Property Value3Unit As String
    Public Property Value4Unit As String
End Class
End Namespace
