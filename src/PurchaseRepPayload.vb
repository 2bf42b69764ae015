''' <summary>
''' Carries one purchase record as plain properties with no logic: source warehouse, supplier, store
''' and employee references, the money totals, a deletion flag and a list of detail payloads. String
''' properties start as empty strings and Details starts as an empty list, so a new instance has
''' none of those members set to Nothing.
''' </summary>
Public Class PurchaseRepPayload
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property SourceServerAddress As String = ""
    Public Property StockID As Integer
    Public Property InvoiceNo As String = ""
    Public Property PurchaseDate As Date
    Public Property SupplierDbID As Integer
    Public Property SupplierCode As String = ""
    Public Property SupplierName As String = ""
    Public Property PurchaseType As String = ""
    Public Property ShiftID As Integer
    Public Property StoreID As Integer
    Public Property StoreName As String = ""
    Public Property ItemsCount As Integer
    Public Property SubTotal As Decimal
    Public Property DiscountPer As Decimal
    Public Property DiscountAmount As Decimal
    Public Property PreviousDue As Decimal
    Public Property FreightCharges As Decimal
    Public Property OtherCharges As Decimal
    Public Property VatPer As Decimal
    Public Property VatAmount As Decimal
    Public Property GrandTotal As Decimal
    Public Property TotalPayment As Decimal
    Public Property PaymentDue As Decimal
    Public Property EmployeeID As Integer
    Public Property EmployeeSerial As String = ""
    Public Property Remarks As String = ""
    Public Property IsDeleted As Boolean
    ''' <summary>
    ''' Unlike PurchaseDate, this is nullable, so an unknown source change time stays Nothing
    ''' instead of a default date.
    ''' </summary>
    Public Property SourceChangedAt As Date?
    Public Property Details As New List(Of PurchaseRepDetailPayload)
End Class
