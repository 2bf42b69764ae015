''' <summary>
''' Picks what is sent: Both, ActiveOnly or DeactiveOnly, numbered 0 to 2.
''' </summary>
Public Enum TalbatSendMode
    Both = 0
    ActiveOnly = 1
    DeactiveOnly = 2
End Enum
