' Sends the "HRD" command with one empty data string, so the command goes out without parameters.
Namespace HL1
    Public Class HL1DeviceStartDownload
        Implements IWriteProperty

        Public Function GetData() As String() Implements IWriteProperty.GetData
            Dim OutString(0) As String
            OutString(0) = ""
            Return OutString
        End Function

        Public ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
            Get
                Return {"HRD"}
            End Get
        End Property
    End Class
End Namespace
