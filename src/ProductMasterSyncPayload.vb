''' <summary>
''' Holds one product's master data as a flat set of settable properties with no behavior of its
''' own, so callers simply assign and read values, and the defaults below decide what an unfilled
''' instance looks like.
''' </summary>
Public Class ProductMasterSyncPayload
    Public Property PID As Integer
    ''' <summary>
    ''' Text properties start as empty strings rather than Nothing, so a new instance can be read
    ''' without null checks on these fields.
    ''' </summary>
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property ProductNameAr As String = ""
    Public Property CategoryName As String = ""
    Public Property SubCategoryID As Integer
    Public Property SubCategoryName As String = ""
    Public Property Description As String = ""
    Public Property CostPrice As Decimal
    Public Property SellingPrice As Decimal
    Public Property Discount As Decimal
    Public Property VAT As Decimal
    Public Property ReorderPoint As Decimal
    Public Property OpeningStock As Decimal
    Public Property Barcode As String = ""
    Public Property ShortCode As String = ""
    ''' <summary>
    ''' Nullable dates keep a missing value distinct from any real date and stay Nothing until
    ''' assigned.
    ''' </summary>
    Public Property ExpiryDate As Date?
    Public Property ManufacturingDate As Date?
    Public Property SellingPrice2 As Decimal
    Public Property EmployeeId As Integer?
    Public Property IsActive As Boolean
    Public Property CreatedAt As Date?
    Public Property LastModifiedAt As Date?
    Public Property LastModifiedByEmployeeId As Integer?
    Public Property CostFinalPrice As Decimal
    Public Property ProductGroupID As Integer?
    Public Property ProductGroupNameAr As String = ""
    Public Property ProductDescriptionID As Integer?
    Public Property ProductDescriptionNameAr As String = ""
    Public Property IsServiceProduct As Boolean
    Public Property HasExpiryTracking As Boolean
    Public Property IsShortProduct As Boolean
    Public Property IsDrugProduct As Boolean
    Public Property IsColdProduct As Boolean
    Public Property ProductOrigin As String = ""
    ''' <summary>
    ''' Three possible states: True, False, or Nothing when no value was set.
    ''' </summary>
    Public Property NoForeignMarkup As Boolean?
    ''' <summary>
    ''' As New gives each payload its own fresh instance, so this starts non-null.
    ''' </summary>
    Public Property UnitInfo As New ProductUnitHelper.ProductUnitInfo
    ''' <summary>
    ''' Starts as an empty list per instance, so items can be added without creating it first.
    ''' </summary>
    Public Property PhotoItems As New List(Of String)
    ''' <summary>
    ''' Unlike PhotoItems this has no initializer, so it is Nothing until assigned and needs a check
    ''' before use.
    ''' </summary>
    Public Property Barcodes As List(Of String)
End Class
