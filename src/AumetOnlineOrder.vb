''' <summary>
''' Holds the settings used to reach an online marketplace order service (pharmacy identity, login,
''' base URL, country and pharmacy ids). It also holds a per-product record that pairs a purchase
''' order item snapshot with its matched marketplace product, price and requested quantity.
''' </summary>
Public Class AumetOnlineOrderSettings
    Public Property PharmacyName As String = ""
    Public Property PharmacySerial As String = ""
    Public Property Mobile As String = ""
    Public Property PharmacyEmail As String = "pharmacy.user@mail.example"
    Public Property Password As String = ""
    Public Property BaseUrl As String = "https://marketplace.aumet.com"
    Public Property CountryId As Integer = 32
    Public Property PharmacyId As Integer
End Class

Public Class AumetBulkOrderProductInfo
    Public Property OrderItem As PurchaseOrderItemSnapshot
    ''' <summary>
    ''' EstimatedUnitCost is nullable so that an unknown cost stays separate from a cost of zero.
    ''' </summary>
    Public Property EstimatedUnitCost As Decimal?
    Public Property ProductId As Integer
    Public Property ProductCode As String = ""
    Public Property ProductNameAr As String = ""
    Public Property ProductNameEn As String = ""
    Public Property Barcode As String = ""
    ''' <summary>
    ''' Defaults to one unit, so a record with no quantity set still asks for one.
    ''' </summary>
    Public Property RequiredQty As Decimal = 1D
    Public Property Price As Decimal
End Class
