''' <summary>
''' Plain data carriers for stock moved between branch nodes: a transfer message holding header,
''' sender, receiver and status-event fields plus its lines of product, expiry, base-unit quantity
''' and cost, and a lighter draft line holding only product and quantity.
''' </summary>
Public Class BranchStockTransferLineMessage
    Public Property LineNo As Integer
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property ExpiryDate As Date?
    Public Property BaseQty As Decimal
    Public Property BaseUnitCost As Decimal
    Public Property LineCost As Decimal
    ''' <summary>
    ''' Nullable, so a line can carry its sent BaseQty with no received quantity at all.
    ''' </summary>
    Public Property ReceivedBaseQty As Decimal?
End Class

Public Class BranchStockTransferMessage
    Public Property TransferGuid As Guid
    Public Property TransferNo As String = ""
    Public Property FromNodeID As Integer
    Public Property FromName As String = ""
    Public Property FromWarehouseName As String = ""
    Public Property ToNodeID As Integer
    Public Property ToName As String = ""
    Public Property ToWarehouseName As String = ""
    Public Property TotalCost As Decimal
    Public Property Notes As String = ""
    Public Property SentBy As String = ""
    Public Property SentAt As Date
    Public Property EventName As String = ""
    Public Property Status As String = ""
    Public Property EventBy As String = ""
    Public Property EventAt As Date
    Public Property EventNote As String = ""
    ''' <summary>
    ''' Starts as an empty list, so a new message never has Nothing here unless it is reassigned.
    ''' </summary>
    Public Property Lines As New List(Of BranchStockTransferLineMessage)
End Class

' Transport-only model: draft lines travel as raw base-unit quantities.
Public Class BranchStockTransferDraftLine
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    ''' <summary>
    ''' Nullable like the line message's expiry, so products without an expiry date can still
    ''' travel.
    ''' </summary>
    Public Property ExpiryDate As Date?
    Public Property BaseQty As Decimal
End Class
