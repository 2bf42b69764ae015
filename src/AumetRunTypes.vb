''' <summary>UI model for the run progress.</summary>
Public Class AumetRunProgress
    Public Property Stage As String = ""
    Public Property Done As Integer
    Public Property Total As Integer
    Public Property Message As String = ""
    Public Property IsRunning As Boolean
    Public Property IsError As Boolean
End Class

''' <summary>
''' Per-product data for the run review page: the product, its match and its plan. The label
''' (code + name) comes from the basic product info.
''' </summary>
Public Class AumetRunItem
    Public Property Product As AumetBulkOrderProductInfo
    Public Property Match As AumetMatchResult
    Public Property Plan As AumetPlan
    Public Property ErrorText As String = ""
    ''' <summary>Quantity already in the cart.</summary>
    Public Property InCart As Decimal
    ''' <summary>
    ''' Code and DisplayName both read Product, so Product must be set before either is used.
    ''' </summary>
    Public ReadOnly Property Code As String
        Get
            Return (If(Product.ProductCode, "")).Trim()
        End Get
    End Property
    Public ReadOnly Property DisplayName As String
        Get
            ' This falls back to ProductNameAr when ProductNameEn is blank. A missing name gives
            ' an empty string.
            Return (If(String.IsNullOrWhiteSpace(Product.ProductNameEn), If(Product.ProductNameAr, ""), Product.ProductNameEn)).Trim()
        End Get
    End Property
End Class
