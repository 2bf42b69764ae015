' Two plain data holders describe one sync message between warehouses: the outbox form names its
' target warehouse and server, the inbox form names its source server, and both carry matching
' GUID, entity, operation and payload fields.
Option Strict On
Option Explicit On

Public Class BranchSyncOutboxItem
    Public Property OutboxID As Integer
    Public Property MessageGuid As Guid
    ''' <summary>
    ''' String properties start as empty strings, so a new item holds no Nothing there until one is
    ''' assigned.
    ''' </summary>
    Public Property EntityType As String = ""
    Public Property EntityKey As String = ""
    Public Property OperationType As String = ""
    Public Property Payload As String = ""
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property TargetWarehouseID As Integer
    Public Property TargetWarehouseName As String = ""
    Public Property TargetServerAddress As String = ""
End Class

Public Class BranchSyncInboxItem
    Public Property InboxID As Integer
    Public Property MessageGuid As Guid
    Public Property SourceServerAddress As String = ""
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String = ""
    Public Property EntityType As String = ""
    Public Property EntityKey As String = ""
    Public Property OperationType As String = ""
    Public Property Payload As String = ""
End Class
