''' <summary>
''' Two plain property bags describe one product's quantity for a pairing of branch and local
''' warehouse, with the same fields except that the payload adds SourceChangedAt; string properties
''' start as empty strings, so they are not Nothing unless assigned so.
''' </summary>
Public Class BranchProductBalanceSnapshotRow
    Public Property BranchWarehouseID As Integer
    Public Property BranchWarehouseName As String = ""
    Public Property LocalWarehouseID As Integer
    Public Property LocalWarehouseName As String = ""
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Barcode As String = ""
    Public Property Qty As Decimal
    Public Property LastMovementDate As DateTime?
End Class

Public Class BranchProductBalancePayload
    Public Property BranchWarehouseID As Integer
    Public Property BranchWarehouseName As String = ""
    Public Property LocalWarehouseID As Integer
    Public Property LocalWarehouseName As String = ""
    Public Property ProductID As Integer
    Public Property ProductCode As String = ""
    Public Property ProductName As String = ""
    Public Property Barcode As String = ""
    Public Property Qty As Decimal
    Public Property LastMovementDate As DateTime?
    ''' <summary>
    ''' Nullable, so a payload may carry no source change time.
    ''' </summary>
    Public Property SourceChangedAt As DateTime?
End Class
