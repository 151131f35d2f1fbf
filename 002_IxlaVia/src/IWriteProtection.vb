''' <summary>
''' Adds a password string and a boolean protection flag to a writable property.
''' </summary>
Public Interface IWriteProtection
    Inherits IWriteProperty
    Property Password As String
    Property Protection As Boolean
End Interface
