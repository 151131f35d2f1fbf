''' <summary>
''' GetData must return exactly one entry for each WriteCommand entry, in the same order.
''' </summary>
Public Interface IWriteProperty
    ''' <summary>
    ''' String that are used to write data to the device
    ''' </summary>
    ReadOnly Property WriteCommand() As String()
    ''' <summary>
    ''' string array of data to send to the device in the same order as written in WriteCommand
    ''' </summary>
    Function GetData() As String()
End Interface
