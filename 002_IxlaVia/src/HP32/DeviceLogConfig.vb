Namespace HP32
''' <summary>
''' Logging switch read and written with "LGC": enabled flag, interval in seconds and the index of
''' the log file that records, e.g. "1;60;2;".
''' </summary>
Public Class DeviceLogConfig
    Implements IReadProperty, IWriteProperty

    Public Property LoggingEnabled As Boolean
    Public Property LoggingInterval As Integer
    Public Property LoggingFileIndex As Integer

    ReadOnly Property ReadCommand As String Implements IReadProperty.ReadCommand
        Get
            Return "LGC"
        End Get
    End Property

    Public Sub SetData(ByRef DataString As String) Implements IReadProperty.SetData
        ' Empty entries are dropped, so the trailing ';' adds no field. A reply with fewer than 3
        ' fields leaves all three properties unchanged.
        Dim dataStrings() As String = DataString.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
        If dataStrings.Length < 3 Then Exit Sub
        Try
            ' Only the value 1 enables logging, and every other integer disables it. If a later
            ' field fails to parse, the earlier properties are already set.
            LoggingEnabled = Integer.Parse(dataStrings(0)) = 1
            LoggingInterval = Integer.Parse(dataStrings(1))
            LoggingFileIndex = Integer.Parse(dataStrings(2))
        Catch ex As Exception
            Communication.ExceptionHandling(ex.Message, ex.StackTrace)
        End Try
    End Sub

    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"LGC"}
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        ' This uses the same field order as SetData, so reading the command back restores the same
        ' values.
        Return {$"{If(LoggingEnabled, 1, 0)};{LoggingInterval};{LoggingFileIndex};"}
    End Function
End Class
End Namespace
