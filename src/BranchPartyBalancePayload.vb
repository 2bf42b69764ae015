''' <summary>
''' Plain data holder for one party's balance at one branch warehouse, plus when its source data
''' last changed.
''' </summary>
Public Class BranchPartyBalancePayload

    Public Property BranchWarehouseID As Integer
    Public Property BranchWarehouseName As String = ""
    Public Property PartyType As String = ""
    Public Property PartyCode As String = ""
    Public Property PartyName As String = ""
    Public Property Balance As Decimal
    Public Property SourceChangedAt As Date?

End Class
