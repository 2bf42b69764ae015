' Holds one warehouse's master fields as a plain property bag; string properties default to empty
' and IsActive defaults to True.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Class WarehouseMasterPayload
    Public Property WarehouseID As Integer
    Public Property WarehouseName As String = ""
    Public Property IsActive As Boolean = True
    Public Property WarehouseKind As String = ""
    Public Property LocationWarehouseID As Integer
    Public Property IsHeadOffice As Boolean
    Public Property ServerAddress As String = ""
End Class
