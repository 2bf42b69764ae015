''' <summary>
''' Holds one product's fields as settable properties, with every text field starting as an empty
''' string. DisplayName is computed on each read: it returns the trimmed ProductNameAr when that is
''' not blank, otherwise the trimmed ProductNameEn. For example, a ProductNameAr of three spaces
''' with a ProductNameEn of " Cough Syrup " yields "Cough Syrup", and if both names are blank it
''' yields an empty string.
''' </summary>
Public Class AumetMarketplaceProductInfo
    Public Property ProductId As Integer
    Public Property ProductCode As String = String.Empty
    Public Property ProductNameAr As String = String.Empty
    Public Property ProductNameEn As String = String.Empty
    Public Property Barcode As String = String.Empty
    Public Property Price As Decimal
    Public Property ManufacturerName As String = String.Empty
    Public Property CategoryName As String = String.Empty
    Public Property ProductTypeName As String = String.Empty
    Public Property FormName As String = String.Empty
    Public Property ScientificName As String = String.Empty
    Public Property ConcentrationText As String = String.Empty
    Public Property UnitName As String = String.Empty
    Public Property PackageSize As String = String.Empty
    Public Property DescriptionText As String = String.Empty
    Public Property DetailsText As String = String.Empty
    Public Property RawJson As String = String.Empty

    Public ReadOnly Property DisplayName As String
        Get
            If ProductNameAr.Trim() <> "" Then Return ProductNameAr.Trim()
            Return ProductNameEn.Trim()
        End Get
    End Property
End Class
