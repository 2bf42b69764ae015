''' <summary>
''' Carries one POS shift: the source warehouse, shift, store and cash point identity, the users who
''' opened, closed and received it, and its times. Decimal fields hold sales by payment method,
''' returns, purchases, receipts, payments and direct cash movements, then expected, actual,
''' transferred and remaining amounts. Every string starts empty and Breakdown starts as an empty
''' list, so none of them is null on a new instance.
''' </summary>
Public Class PosShiftRepPayload
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property SourceServerAddress As String = ""
    Public Property ShiftID As Integer
    Public Property TerminalName As String = ""
    Public Property StoreID As Integer
    Public Property StoreName As String = ""
    Public Property CashPointID As Integer
    Public Property CashPointName As String = ""
    Public Property OpenedByUserID As String = ""
    Public Property OpenedByUserName As String = ""
    Public Property ClosedByUserID As String = ""
    Public Property ClosedByUserName As String = ""
    Public Property RecipientUserID As String = ""
    Public Property RecipientUserName As String = ""
    Public Property OpenedAt As DateTime
    ''' <summary>
    ''' Unlike OpenedAt, this is nullable, so a payload can carry no close time.
    ''' </summary>
    Public Property ClosedAt As DateTime?
    Public Property OpeningBalance As Decimal
    Public Property CashSales As Decimal
    Public Property HomeDeliveryCashSales As Decimal
    Public Property CardSales As Decimal
    Public Property InstaPaySales As Decimal
    Public Property WalletSales As Decimal
    Public Property CreditSales As Decimal
    Public Property ContractSales As Decimal
    Public Property SalesReturns As Decimal
    Public Property CashPurchases As Decimal
    Public Property PurchaseReturns As Decimal
    Public Property CustomerReceipts As Decimal
    Public Property SupplierPayments As Decimal
    Public Property ExpenseVouchers As Decimal
    Public Property DiscountNotices As Decimal
    Public Property DirectCashIn As Decimal
    Public Property DirectCashOut As Decimal
    Public Property DrawerFeedAmount As Decimal
    Public Property ExpectedCash As Decimal
    Public Property ActualCash As Decimal
    Public Property TransferAmount As Decimal
    Public Property DestinationAccountID As Integer
    Public Property DestinationAccountName As String = ""
    Public Property TotalShiftAmount As Decimal
    Public Property RemainingAmount As Decimal
    Public Property DifferenceAmount As Decimal
    Public Property Notes As String = ""
    ''' <summary>
    ''' The numeric status and its name are separate properties, and nothing here keeps them
    ''' consistent.
    ''' </summary>
    Public Property StatusValue As Integer
    Public Property StatusName As String = ""
    Public Property SourceChangedAt As DateTime?
    ''' <summary>
    ''' This is created for each instance, so each payload owns its own breakdown list rather than
    ''' sharing one.
    ''' </summary>
    Public Property Breakdown As New List(Of PosShiftBreakdownPayload)()
End Class
