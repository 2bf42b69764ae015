''' <summary>
''' Holds one numbered breakdown line: a movement name with its amount kept as text.
''' </summary>
Public Class PosShiftBreakdownPayload
    Public Property LineNo As Integer
    Public Property MovementName As String = ""
    Public Property AmountText As String = ""
End Class
