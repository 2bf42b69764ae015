''' <summary>
''' Plain data holders for product candidates, their scored form, and a match result that carries
''' its chosen product and alternatives.
''' </summary>
Public Class AumetCandidate
    Public Property ProductId As String = ""
    Public Property Name As String = ""
    Public Property Barcode As String = ""
    Public Property Price As Decimal?
End Class

Public Class AumetScoredCandidate
    Public Property ProductId As String = ""
    Public Property Name As String = ""
    Public Property Barcode As String = ""
    Public Property Price As Decimal?
    Public Property Score As Double
    Public Property NameScore As Double
    Public Property PriceDiff As Double?
End Class

Public Class AumetMatchResult
    Public Property State As String = "none"
    Public Property ProductId As String = ""
    Public Property ProductName As String = ""
    Public Property ProductPrice As Decimal?
    Public Property Score As Double
    Public Property Method As String = "none"
    Public Property Alternatives As New List(Of AumetScoredCandidate)
    ''' <summary>
    ''' Requires a non-empty ProductId and a State of "auto" or "confirmed". A new result starts
    ''' with State "none", so it is not usable until both are set.
    ''' </summary>
    Public ReadOnly Property IsUsable As Boolean
        Get
            Return Me.ProductId <> "" AndAlso (Me.State = "auto" OrElse Me.State = "confirmed")
        End Get
    End Property
End Class
