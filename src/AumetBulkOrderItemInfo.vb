''' <summary>
''' Holds one bulk-order item as plain settable properties with no logic; its text fields start as
''' empty strings rather than Nothing.
''' </summary>
Public Class AumetBulkOrderItemInfo
    Public Property ItemId As Integer
    Public Property BulkOrderId As Integer
    Public Property ProductName As String = String.Empty
    Public Property SellerName As String = String.Empty
    Public Property StatusText As String = String.Empty
    Public Property Quantity As Decimal
    Public Property RawJson As String = String.Empty
End Class
