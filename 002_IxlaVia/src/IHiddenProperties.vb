''' <summary>
''' Returns a string that implementations compute from the IReadProperty passed in as factory.
''' </summary>
Public Interface IHiddenProperties
    Function GetHiddenProperties(factory As IReadProperty) As String
End Interface
