''' <summary>
''' Summarises one order in settable properties. TotalAmount starts at zero, and every text field
''' starts as an empty string until assigned.
''' </summary>
Public Class AumetOrderSummaryInfo
    Public Property OrderId As Integer
    Public Property SellerName As String = String.Empty
    Public Property WarehouseName As String = String.Empty
    Public Property StatusText As String = String.Empty
    Public Property CreatedAtText As String = String.Empty
    Public Property TotalAmount As Decimal
    Public Property RawJson As String = String.Empty
End Class
