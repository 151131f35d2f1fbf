''' <summary>
''' ByRef lets an implementation replace the caller's string; the whole answer arrives at once.
''' </summary>
Public Interface IReadProperty
    ''' <summary>
    ''' set the data of the property
    ''' </summary>
    ''' <param name="DataString">data of the device</param>
    Sub SetData(ByRef DataString As String)
    ''' <summary>
    ''' command that reads the property from the device
    ''' </summary>
    ReadOnly Property ReadCommand As String
End Interface
