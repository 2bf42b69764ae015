''' <summary>
''' Holds one document line's data: product identity and text, quantity, unit price and line total.
''' </summary>
Public Class BranchDocRepLinePayload
    Public Property LineNo As Integer
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Description As String = ""
    Public Property Qty As Decimal
    Public Property Price As Decimal
    Public Property LineTotal As Decimal
End Class
