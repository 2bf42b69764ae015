' Plain data holders nested in the purchase invoice adjustment form, with no logic of their own.
' One carries an invoice's header figures and eligibility, one carries a line item's quantities
' and original amounts, and one carries a set of invoice totals. String properties start as empty
' strings and numeric ones as zero, so reading an unassigned field never yields Nothing.
Imports System.Data.SqlClient

Partial Public Class frmPurchaseInvoiceAdjustment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Invoice header; IsEligible starts False until something sets it.
    ''' </summary>
    Private Class PurchaseAdjustmentInvoiceInfo
        Public Property PurchaseId As Integer
        Public Property InvoiceNo As String = ""
        Public Property PurchaseDate As Date
        Public Property PurchaseType As String = ""
        Public Property SupplierDbId As Integer
        Public Property SupplierCode As String = ""
        Public Property SupplierName As String = ""
        Public Property PreviousDue As Decimal
        Public Property FreightCharges As Decimal
        Public Property OtherCharges As Decimal
        Public Property RoundOff As Decimal
        Public Property SubTotal As Decimal
        Public Property DiscountAmount As Decimal
        Public Property DiscountPer As Decimal
        Public Property VATAmount As Decimal
        Public Property VATPer As Decimal
        Public Property Total As Decimal
        Public Property GrandTotal As Decimal
        Public Property TotalPayment As Decimal
        Public Property PaymentDue As Decimal
        Public Property ReturnStatus As Integer
        Public Property EligibilityMessage As String = ""
        Public Property IsEligible As Boolean
    End Class

    ''' <summary>
    ''' State for one line item, keeping its discount, VAT and line total under Original* names.
    ''' </summary>
    Private Class PurchaseAdjustmentRowState
        Public Property StockProductId As Integer
        Public Property ProductId As Integer
        Public Property ProductCode As String = ""
        Public Property ProductName As String = ""
        Public Property Barcode As String = ""
        ''' <summary>
        ''' Typed Object and defaulting to DBNull.Value, so an absent expiry can be held as a
        ''' database null instead of a Date.
        ''' </summary>
        Public Property ExpiryValue As Object = DBNull.Value
        Public Property Qty As Decimal
        Public Property UnitName As String = ""
        Public Property Price As Decimal
        Public Property BaseAmount As Decimal
        Public Property OriginalDiscountPer As Decimal
        Public Property OriginalDiscountAmount As Decimal
        Public Property OriginalVATPer As Decimal
        Public Property OriginalVATAmount As Decimal
        Public Property OriginalLineTotal As Decimal
    End Class

    ''' <summary>
    ''' Holds the same figures as the invoice header, from SubTotal through PaymentDue, except
    ''' TotalPayment.
    ''' </summary>
    Private Class PurchaseAdjustmentTotals
        Public Property SubTotal As Decimal
        Public Property DiscountAmount As Decimal
        Public Property DiscountPer As Decimal
        Public Property VATAmount As Decimal
        Public Property VATPer As Decimal
        Public Property Total As Decimal
        Public Property GrandTotal As Decimal
        Public Property PaymentDue As Decimal
    End Class

End Class
