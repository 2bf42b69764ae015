''' <summary>
''' Summarises one bulk order in settable properties; ProductCount starts at zero and the strings
''' start empty until assigned.
''' </summary>
Public Class AumetBulkOrderSummaryInfo
    Public Property BulkOrderId As Integer
    Public Property StatusText As String = String.Empty
    Public Property CreatedAtText As String = String.Empty
    Public Property SellerName As String = String.Empty
    Public Property ProductCount As Integer
    Public Property RawJson As String = String.Empty
End Class
