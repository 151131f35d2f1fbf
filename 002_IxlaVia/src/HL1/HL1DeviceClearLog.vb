' Supplies the CLR write command with one empty data string, carrying no settings and reading
' nothing back.
Namespace HL1
Public Class HL1DeviceClearLog
    Implements IWriteProperty

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Return {""}
    End Function
    Public ReadOnly Property WriteCommand() As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"CLR"}
        End Get
    End Property

End Class
End Namespace
