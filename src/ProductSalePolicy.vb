''' <summary>
''' Works out the highest sale discount allowed for a product. Service products get MaximumDiscount
''' clamped to 0–100, so 120 becomes 100 and -5 becomes 0. Other products defer to
''' SalesPricingPolicy, passing the purchase discount and the pharmacy reserve.
''' </summary>
Public Class ProductSalePolicy
    Public MaximumDiscount As Decimal = 100D
    Public PurchaseDiscount As Decimal
    Public PharmacyReserve As Decimal
    Public MediumExtra As Decimal
    Public SmallExtra As Decimal
    Public IsServiceProduct As Boolean

    Public ReadOnly Property DiscountLimit As Decimal
        Get
            If IsServiceProduct Then
                Return Math.Max(0D, Math.Min(100D, MaximumDiscount))
            End If

            Return SalesPricingPolicy.CalculateSaleDiscountLimit(
                MaximumDiscount, PurchaseDiscount, PharmacyReserve)
        End Get
    End Property
End Class
