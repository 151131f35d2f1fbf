''' <summary>
''' Adds a string password and a boolean lock state to a writable property.
''' </summary>
Public Interface ISwitchLockString
    Inherits IWriteProperty
    Property SwitchLockPassword As String
    Property SwitchLockState As Boolean

End Interface
