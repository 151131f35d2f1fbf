''' <summary>
''' Adds a boolean lock state and an unsigned 16-bit switch code to a writable property.
''' </summary>
Public Interface ISwitchLockNum
    Inherits IWriteProperty
    Property SwitchLockState As Boolean
    Property SwitchCode As UShort
End Interface
