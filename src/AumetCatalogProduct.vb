' Holds one product record from the external catalog, keeping its list of names, barcode, optional
' public price and first-seen date, descriptive attributes, and the raw record text beside the
' parsed fields.
Imports System.Collections.Generic

Public Class AumetCatalogProduct
    Public Property Id As String = ""
    Public Property Names As New List(Of String)()
    Public Property Barcode As String = ""
    Public Property PublicPrice As Decimal?
    Public Property FirstSeen As Date?
    ''' <summary>السجل الخام من عميت.</summary>
    Public Property RawJson As String = ""
    Public Property NameAr As String = ""
    Public Property NameEn As String = ""
    Public Property Category As String = ""
    Public Property Manufacturer As String = ""
    Public Property ScientificName As String = ""
    Public Property Strength As String = ""
    Public Property DosageForm As String = ""
    Public Property MadeIn As String = ""
    Public Property IsMedicine As Boolean
    Public Property IsCold As Boolean
    ''' <summary>
    ''' The first entry of Names is the display name; with no names it falls back to the id, so Id
    ''' "123" gives "#123".
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return If(Me.Names.Count > 0, Me.Names(0), "#" & Me.Id)
        End Get
    End Property
End Class
