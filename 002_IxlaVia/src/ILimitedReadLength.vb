Public Interface ILimitedReadLength
    ''' <summary>
    ''' List of read commands if the desired property is to big and will cause overflow in the device
    ''' </summary>
    Property ReadCommands As List(Of String)
    ''' <summary>
    ''' Must run before SetData(dataString, partIndex), because it creates the per-part offsets.
    ''' </summary>
    Sub InitReadCommands(maxReadLength As Integer)

    ''' <summary>
    ''' set the data of the property
    ''' </summary>
    ''' <param name="dataString">data of the device</param>
    Sub SetData(ByRef dataString As String, partIndex As Integer)

End Interface
