' Plain data holder for one product's ID, code, name, selling price and cost price.
Imports System.Data.SqlClient

Public Class ProductPriceSnapshotInfo
    Public Property ProductId As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property SellingPrice As Decimal
    Public Property CostPrice As Decimal
End Class
