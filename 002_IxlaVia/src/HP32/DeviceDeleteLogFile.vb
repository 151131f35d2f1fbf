' Delete request for one log file: WriteCommand gives the single "DLL" command and GetData the
' matching payload, such as "2;" for LogFileIndex 2.
Imports System.ComponentModel

Namespace HP32
Public Class DeviceDeleteLogFile
    Implements IWriteProperty

    Public Property LogFileIndex As UInteger

    <Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"DLL"}
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Return {$"{LogFileIndex};"}
    End Function
End Class
End Namespace
