''' <summary>
''' Carries a source warehouse's ID, name and server address, with both strings starting empty.
''' </summary>
Friend Class BranchOperationalSourceContext
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property SourceServerAddress As String = ""
End Class
