''' <summary>
''' Holds one order's header values and line items; its string properties default to empty rather
''' than Nothing.
''' </summary>
Public Class AumetOrderDetailsInfo
    Public Property OrderId As Integer
    Public Property SellerName As String = ""
    Public Property WarehouseName As String = ""
    Public Property StatusText As String = ""
    Public Property CreatedAtText As String = ""
    Public Property TotalAmount As Decimal
    ''' <summary>
    ''' Starts as an empty list, so items can be added without creating it first.
    ''' </summary>
    Public Property Items As New List(Of AumetOrderItemInfo)()
    Public Property RawJson As String = ""
End Class
