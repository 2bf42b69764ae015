''' <summary>
''' Holds one order line's product, quantity and price values; its string properties default to
''' empty rather than Nothing.
''' </summary>
Public Class AumetOrderItemInfo
    Public Property ItemId As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property ScientificName As String = ""
    Public Property Quantity As Decimal
    Public Property UnitPrice As Decimal
    ''' <summary>
    ''' Stored as its own value; this class does not compute it from Quantity and UnitPrice.
    ''' </summary>
    Public Property TotalPrice As Decimal
    Public Property WarehouseName As String = ""
    Public Property RawJson As String = ""
End Class
