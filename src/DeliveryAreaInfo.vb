''' <summary>
''' Plain data holder for one delivery area: its ID, area name, governorate name and delivery
''' charge, with both names defaulting to empty strings.
''' </summary>
Public Class DeliveryAreaInfo
    Public Property AreaID As Integer
    Public Property AreaName As String = ""
    Public Property GovernorateName As String = ""
    Public Property DeliveryCharge As Decimal
End Class
