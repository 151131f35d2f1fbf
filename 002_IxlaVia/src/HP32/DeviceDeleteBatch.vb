' Delete request for one batch: WriteCommand gives the single "DLB" command and GetData the
' matching payload, such as "5;" for BatchIndex 5.
Imports System.ComponentModel

Namespace HP32
Public Class DeviceDeleteBatch
    Implements IWriteProperty

    Public Property BatchIndex As UInteger

    <Browsable(False)>
    ReadOnly Property WriteCommand As String() Implements IWriteProperty.WriteCommand
        Get
            Return {"DLB"}
        End Get
    End Property

    Public Function GetData() As String() Implements IWriteProperty.GetData
        Return {$"{BatchIndex};"}
    End Function
End Class
End Namespace
