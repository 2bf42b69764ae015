''' <summary>
''' Generic Sales Rep payload.
''' One sales rep invoice gets ONE document with its full line list.
''' </summary>
Public Class SalesRepPayload
    Public Property SourceWarehouseID As Integer
    ''' <summary>
    ''' Text properties here start as empty strings rather than Nothing, so a payload built without
    ''' them still carries "" for each.
    ''' </summary>
    Public Property SourceWarehouseName As String = ""
    Public Property SourceServerAddress As String = ""
    Public Property InvoiceID As Integer
    Public Property InvoiceNo As String = ""
    ''' <summary>
    ''' Non-nullable, so an unset date reads as DateTime.MinValue; only SourceChangedAt can be truly
    ''' absent.
    ''' </summary>
    Public Property InvoiceDate As DateTime
    Public Property CustomerDbID As Integer
    Public Property CustomerCode As String = ""
    Public Property CustomerName As String = ""
    Public Property PaymentMethodCode As Integer
    Public Property PaymentMethodName As String = ""
    Public Property ShiftID As Integer
    Public Property StoreID As Integer
    Public Property StoreName As String = ""
    Public Property ItemsCount As Integer
    ''' <summary>
    ''' The totals are plain stored values: nothing here recomputes them or checks them against each
    ''' other or Details, so whoever fills the payload keeps them consistent.
    ''' </summary>
    Public Property ItemsTotal As Decimal
    Public Property InvoiceDiscountPer As Decimal
    Public Property InvoiceDiscountAmount As Decimal
    Public Property ExtraCharges As Decimal
    Public Property GrandTotal As Decimal
    Public Property TotalPaid As Decimal
    Public Property Balance As Decimal
    Public Property FinanceAccountID As Integer
    Public Property FinanceAccountName As String = ""
    Public Property EmployeeID As Integer
    Public Property EmployeeSerial As String = ""
    Public Property InvoiceStatus As Integer
    Public Property SalesReturnStatus As Integer
    Public Property SalesReturnStatusName As String = ""
    ''' <summary>
    ''' Nullable, so Nothing tells "no change time given" apart from a real timestamp.
    ''' </summary>
    Public Property SourceChangedAt As DateTime?
    ''' <summary>
    ''' Starts as an empty list, so callers can Add lines at once, and an invoice with no lines
    ''' still has a non-null Details.
    ''' </summary>
    Public Property Details As List(Of SalesRepDetailPayload) = New List(Of SalesRepDetailPayload)()
End Class

''' <summary>
''' Element type of SalesRepPayload.Details.
''' </summary>
Public Class SalesRepDetailPayload
    Public Property LineNo As Integer
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Barcode As String = ""
    Public Property Qty As Decimal
    Public Property ReturnedQty As Decimal
    ''' <summary>
    ''' Qty, ReturnedQty and NetQty are set separately; no arithmetic between them is enforced here.
    ''' </summary>
    Public Property NetQty As Decimal
    Public Property CostPrice As Decimal
    Public Property SellingPrice As Decimal
    Public Property Amount As Decimal
    Public Property DiscountPer As Decimal
    Public Property DiscountAmount As Decimal
    Public Property VatPer As Decimal
    Public Property VatAmount As Decimal
    Public Property LineTotal As Decimal
    Public Property UnitLevel As Integer
End Class

''' <summary>
''' SalesRepPayload.Details is typed to SalesRepDetailPayload, so these lines cannot go into that
''' list.
''' </summary>
Public Class PurchaseRepDetailPayload
    Public Property LineNo As Integer
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Barcode As String = ""
    Public Property Qty As Decimal
    Public Property Price As Decimal
    Public Property SellingPrice As Decimal
    Public Property LineTotal As Decimal
End Class
