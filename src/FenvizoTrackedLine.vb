' Read-side view of one saved order line, with state derived from requested, added and received
' quantities, plus the result type that SaveBatch returns. ReceivedQty is not stored in the table.
' LoadLines fills it from stock movements, and RemainingQty, State and IsOpen depend on it.
Option Strict On

Public Class FenvizoTrackedLine

    Property LineId As Integer
    Property OrderId As Integer
    Property CreatedAt As Date
    Property ProductId As Integer
    Property ProductCode As String = ""
    Property ProductName As String = ""
    Property ProductNameAr As String = ""
    Property Barcode As String = ""
    Property UnitName As String = ""
    Property SellingPrice As Decimal?
    Property RequestedQty As Decimal
    Property AddedQty As Decimal
    Property Distributor As String = ""
    Property UnitPrice As Decimal?
    Property Discount As Decimal?
    Property LineTotal As Decimal?
    Property CartStatus As String = ""
    Property AumetName As String = ""
    Property ClosedAt As Date?
    Property CloseNote As String = ""

    ' ─── تراكم الاستلام ───
    Property ReceivedQty As Decimal

    Public ReadOnly Property Reference As String
        Get
            Return "AT-" & OrderId.ToString(Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property

    Public ReadOnly Property ShortAtSupplier As Decimal
        Get
            ' The part the supplier could not supply. For example, requested 10 with 6 added gives
            ' 4, and it never goes below 0.
            Return Math.Max(0D, RequestedQty - AddedQty)
        End Get
    End Property

    ''' <summary>
    ''' Measured against what was received, not what was added. This is the quantity PrepareReorder
    ''' rounds up.
    ''' </summary>
    Public ReadOnly Property RemainingQty As Decimal
        Get
            Return Math.Max(0D, RequestedQty - ReceivedQty)
        End Get
    End Property

    ''' <summary>
    ''' Checked in order, so full arrival outranks closing. For example, requested 10, added 6,
    ''' received 6 gives "short". Requested 10, added 10, received 4 gives "partial". Nothing added
    ''' and nothing received gives "unavailable".
    ''' </summary>
    Public ReadOnly Property State As String
        Get
            If ReceivedQty >= RequestedQty AndAlso RequestedQty > 0 Then Return "arrived"
            If ClosedAt IsNot Nothing Then Return "closed"
            If AddedQty > 0 AndAlso ReceivedQty >= AddedQty Then Return "short"
            If ReceivedQty > 0 Then Return "partial"
            If AddedQty <= 0 Then Return "unavailable"
            Return "pending"
        End Get
    End Property

    Public ReadOnly Property StateText As String
        Get
            Select Case State
                Case "arrived" : Return "وصل"
                Case "short" : Return "وصل · ناقص " & FenvizoAumetOrders.FormatQty(RemainingQty)
                Case "partial" : Return "وصل جزئي"
                Case "unavailable" : Return "مش متاح عند المورد"
                Case "closed" : Return "مقفول" & If(String.IsNullOrWhiteSpace(CloseNote), "", " · " & CloseNote)
                Case Else : Return "لم يصل"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A line is open only while it is unclosed and still missing quantity.
    ''' </summary>
    Public ReadOnly Property IsOpen As Boolean
        Get
            Return ClosedAt Is Nothing AndAlso RemainingQty > 0
        End Get
    End Property

End Class

Public Class FenvizoAumetOrderResult
    Property Success As Boolean
    Property OrderId As Integer
    Property LineCount As Integer
    Property AddedCount As Integer
    Property ShortCount As Integer
    Property EstimatedTotal As Decimal
    Property ErrorMessage As String = ""
    Property Duplicate As Boolean

    ''' <summary>
    ''' Matches ReferencePrefix plus the order id. It is only meaningful after OrderId has been set.
    ''' </summary>
    Public ReadOnly Property Reference As String
        Get
            Return "AT-" & OrderId.ToString(Globalization.CultureInfo.InvariantCulture)
        End Get
    End Property
End Class
