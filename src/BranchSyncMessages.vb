''' <summary>
''' Hold, as plain properties with no logic, a subset of the columns of dbo.SyncOutbox and
''' dbo.SyncInbox under the same names. Status holds one of the SyncQueueStatus constants from
''' BranchSyncHelper.
''' </summary>
Public Class BranchSyncOutboxMessage
    Public Property OutboxID As Integer
    Public Property MessageGuid As Guid
    Public Property EntityType As String
    Public Property EntityKey As String
    Public Property OperationType As String
    Public Property Payload As String
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String
    Public Property TargetWarehouseID As Integer
    Public Property TargetWarehouseName As String
    Public Property TargetServerAddress As String
    Public Property Status As Integer
    Public Property RetryCount As Integer
    ''' <summary>
    ''' Nullable because a successful dispatch sets the NextAttemptAt column to NULL.
    ''' </summary>
    Public Property NextAttemptAt As Date?
End Class

''' <summary>
''' Carries no ProcessedAt or LastError, which exist only in the table.
''' </summary>
Public Class BranchSyncInboxMessage
    Public Property InboxID As Integer
    Public Property MessageGuid As Guid
    Public Property SourceServerAddress As String
    Public Property SourceWarehouseID As Integer
    Public Property SourceWarehouseName As String
    Public Property EntityType As String
    Public Property EntityKey As String
    Public Property OperationType As String
    Public Property Payload As String
    Public Property Status As Integer
End Class
