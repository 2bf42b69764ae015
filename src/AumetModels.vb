Public Class AumetOffer
    Public Property OfferId As String = ""
    Public Property ProductId As String = ""
    Public Property EntityId As String = ""
    Public Property SellerId As String = ""
    Public Property Distributor As String = ""
    Public Property Stock As Integer
    Public Property PublicPrice As Decimal?
    Public Property Price As Decimal?
    Public Property Discount As Decimal?
    Public Property Expiry As String = ""
End Class

Public Class AumetPlanLine
    Public Property Offer As AumetOffer
    Public Property Qty As Integer
    Public Property Cost As Decimal
End Class

Public Class AumetPlan
    ''' <summary>
    ''' A new plan starts with status "no_offers" and no lines.
    ''' </summary>
    Public Property Status As String = "no_offers"
    Public Property Qty As Integer
    ''' <summary>
    ''' Initialised to an empty list, so Text on a fresh plan returns an empty string rather than
    ''' failing.
    ''' </summary>
    Public Property Lines As New List(Of AumetPlanLine)
    Public Property Allocated As Integer
    Public Property Shortfall As Integer
    Public Property Total As Decimal
    Public Property CheapestAny As AumetOffer
    Public Property Alternative As AumetOffer
    Public Property Offers As New List(Of AumetOffer)
    Public ReadOnly Property Text As String
        Get
            ' Each line's quantity uses invariant culture, so digits don't depend on locale; two
            ' lines with 3 from distributor A and 2 from B give "A ×3 + B ×2".
            Return String.Join(" + ", Lines.Select(Function(l) $"{l.Offer.Distributor} ×{l.Qty.ToString(Globalization.CultureInfo.InvariantCulture)}"))
        End Get
    End Property
End Class
