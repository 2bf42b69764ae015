''' <summary>
''' Groups the tracking details of one order as settable properties. Items has no initializer, so it
''' is Nothing until assigned. EstimatedTotal is a nullable Decimal, so a missing total stays
''' distinct from zero. BulkOrderId is a String here, unlike the Integer fields of that name
''' elsewhere, and CreatedAt defaults to DateTime.MinValue.
''' </summary>
Public Class AumetOrderTrackingInfo
    Public Property Items As List(Of PurchaseOrderItemSnapshot)
    Public Property EstimatedTotal As Decimal?
    Public Property UserName As String = String.Empty
    Public Property SupplierNames As String = String.Empty
    Public Property ItemsText As String = String.Empty

    Public Property CreatedAt As DateTime
    Public Property StatusText As String = String.Empty
    Public Property Message As String = String.Empty
    Public Property PharmacyId As Integer
    Public Property ProductCount As Integer
    Public Property DistributorCount As Integer
    Public Property RedirectUrl As String = String.Empty
    Public Property BulkOrderId As String = String.Empty
    Public Property RawJson As String = String.Empty
End Class
