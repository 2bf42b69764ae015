''' <summary>
''' INI [Shift] LoginPosPointSelectionMode: 0 locks the POS point choice at login while a related
''' shift is open, 1 always allows changing it, 2 asks.
''' </summary>
Public Enum LoginPosPointSelectionMode
    LockWhenShiftOpen = 0
    AlwaysEditable = 1
    AskWhenShiftOpen = 2
End Enum
