''' <summary>
''' Carries one distributor record as settable properties with no logic. Decimal fields such as
''' MinOrderValue and PriorityScore start at zero, and the strings start empty until a caller
''' assigns them.
''' </summary>
Public Class AumetDistributorInfo
    Public Property RawJson As String = String.Empty
    Public Property DistributorId As Integer
    Public Property DistributorName As String = String.Empty
    Public Property CityName As String = String.Empty
    Public Property CoverageAreas As String = String.Empty
    Public Property MinOrderValue As Decimal
    Public Property AverageRate As Decimal
    Public Property PartnerDiscount As Decimal
    Public Property PriorityScore As Decimal
End Class
