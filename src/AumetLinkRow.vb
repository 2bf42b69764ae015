''' <summary>
''' Holds one local product's link to a catalog entry: local fields, the matched catalog id, name,
''' barcode and price, a score with scored alternatives, and a State code that StateText turns into
''' an Arabic label.
''' </summary>
Public Class AumetLinkRow

    Public Property ProductId As Integer
    Public Property Code As String = ""
    Public Property Name As String = ""
    Public Property NameAr As String = ""
    Public Property Barcode As String = ""
    Public Property SellingPrice As Decimal
    Public Property LastPurchase As DateTime?
    Public Property State As String = ""
    Public Property AumetProductId As String = ""
    Public Property AumetName As String = ""
    Public Property AumetBarcode As String = ""
    Public Property AumetPrice As Decimal?
    Public Property Score As Double
    ''' <summary>
    ''' Starts as an empty list, so callers can add to it or loop over it without a null check.
    ''' </summary>
    Public Property Alternatives As List(Of AumetScoredCandidate) = New List(Of AumetScoredCandidate)()
    Public Property UpdatedAt As DateTime?

    Public ReadOnly Property StateText As String
        Get
            ' Matching is exact and case-sensitive; the default "" or any unknown code falls to
            ' Case Else and shows as not linked.
            Select Case State
                Case "auto"
                    Return "مربوط تلقائي"
                Case "confirmed"
                    Return "مربوط (مؤكد)"
                Case "review"
                    Return "محتاج مراجعة"
                Case "excluded"
                    Return "مش على أوميت"
                Case "none"
                    Return "مش لاقيه"
                Case Else
                    Return "مش مربوط"
            End Select
        End Get
    End Property

End Class
