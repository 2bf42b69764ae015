''' <summary>
''' Holds one product's ID, code and name with a BaseQty; text fields start empty.
''' </summary>
Public Class BranchStockRequestDraftLine
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property BaseQty As Decimal
End Class
