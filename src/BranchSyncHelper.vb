' Creates and maintains SQL Server tables for exchanging change messages between warehouses. It
' also records outgoing changes, incoming messages, dispatch attempts and a single-row client
' profile. EnsureBranchSyncSchema runs an existence-guarded DDL batch once per connection string
' per process and caches success; the other methods call it before touching sync tables. The
' connection-string overloads of QueueSyncOutbox, AddMasterChangeLog and GetSyncClientProfile
' first require at least one active, replication-enabled External warehouse with a server address.
' Outbox rows start Pending and due now; MarkSyncOutboxDispatchResult logs each attempt and marks
' the row Completed or Failed with a five-minute retry delay. Inbox rows are deduplicated by
' MessageGuid, and every text value passes through DbNullableText before storage.
Imports System.Data
Imports System.Data.SqlClient

Public Module BranchSyncHelper
    ''' <summary>
    ''' Status codes written to the Status columns of both SyncOutbox and SyncInbox; Pending is 0 to
    ''' match the DEFAULT(0) in the table definitions.
    ''' </summary>
    Public Const SyncQueueStatusPending As Integer = 0
    Public Const SyncQueueStatusProcessing As Integer = 1
    Public Const SyncQueueStatusCompleted As Integer = 2
    Public Const SyncQueueStatusFailed As Integer = 3

    ''' <summary>
    ''' Connection strings whose schema batch has already succeeded in this process, compared by
    ''' exact ordinal text, so two strings that differ only in spacing or key order each run the
    ''' batch once. Every access locks on the set itself.
    ''' </summary>
    Private ReadOnly _branchSyncSchemaReady As New HashSet(Of String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Returns True once the sync tables exist for this database. The first call for a connection
    ''' string runs the batch and caches it; later calls return at the cache check without opening a
    ''' connection. Blank strings and any failure give False.
    ''' </summary>
    Public Function EnsureBranchSyncSchema(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        ' The lock covers only the lookup, not the DDL, so the batch can run more than once for
        ' the same string; every statement in it checks for existence first, so a repeat run on a
        ' prepared database adds nothing.
        SyncLock _branchSyncSchemaReady
            If _branchSyncSchemaReady.Contains(connectionString) Then Return True
        End SyncLock

        Try
            ' The warehouse tables are prepared before the sync tables, because the configuration
            ' checks in this module query dbo.Warehouses.
            WarehouseHelper.EnsureWarehouseSchema(connectionString)

            ' Each table is created only when absent, and COL_LENGTH checks add columns an
            ' existing table lacks. The final INSERT seeds ProfileID 1, the only row the profile
            ' methods read and update. It runs through EXEC so SQL Server compiles it only when
            ' reached, after the ALTER statements in the same batch have added the columns it
            ' names.
            Dim sql As String = "IF OBJECT_ID(N'dbo.SyncOutbox', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SyncOutbox
    (
        OutboxID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        MessageGuid UNIQUEIDENTIFIER NOT NULL CONSTRAINT DF_SyncOutbox_MessageGuid DEFAULT(NEWID()),
        EntityType NVARCHAR(50) NOT NULL,
        EntityKey NVARCHAR(100) NULL,
        OperationType NVARCHAR(20) NOT NULL,
        Payload NVARCHAR(MAX) NULL,
        SourceWarehouseID INT NULL,
        SourceWarehouseName NVARCHAR(100) NULL,
        TargetWarehouseID INT NULL,
        TargetWarehouseName NVARCHAR(100) NULL,
        TargetServerAddress NVARCHAR(150) NULL,
        Status INT NOT NULL CONSTRAINT DF_SyncOutbox_Status DEFAULT(0),
        RetryCount INT NOT NULL CONSTRAINT DF_SyncOutbox_RetryCount DEFAULT(0),
        NextAttemptAt DATETIME NULL,
        LastAttemptAt DATETIME NULL,
        LastError NVARCHAR(1000) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_SyncOutbox_CreatedAt DEFAULT(GETDATE()),
        UpdatedAt DATETIME NULL
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_SyncOutbox_MessageGuid' AND object_id = OBJECT_ID(N'dbo.SyncOutbox'))
BEGIN
    CREATE UNIQUE INDEX UX_SyncOutbox_MessageGuid ON dbo.SyncOutbox(MessageGuid);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_SyncOutbox_Status_NextAttempt' AND object_id = OBJECT_ID(N'dbo.SyncOutbox'))
BEGIN
    CREATE INDEX IX_SyncOutbox_Status_NextAttempt ON dbo.SyncOutbox(Status, NextAttemptAt, CreatedAt);
END;

IF COL_LENGTH('dbo.SyncOutbox', 'TargetWarehouseID') IS NULL
BEGIN
    ALTER TABLE dbo.SyncOutbox ADD TargetWarehouseID INT NULL;
END;

IF COL_LENGTH('dbo.SyncOutbox', 'TargetWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.SyncOutbox ADD TargetWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.SyncOutbox', 'TargetServerAddress') IS NULL
BEGIN
    ALTER TABLE dbo.SyncOutbox ADD TargetServerAddress NVARCHAR(150) NULL;
END;

IF OBJECT_ID(N'dbo.SyncInbox', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SyncInbox
    (
        InboxID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        MessageGuid UNIQUEIDENTIFIER NOT NULL,
        SourceServerAddress NVARCHAR(150) NULL,
        SourceWarehouseID INT NULL,
        SourceWarehouseName NVARCHAR(100) NULL,
        EntityType NVARCHAR(50) NOT NULL,
        EntityKey NVARCHAR(100) NULL,
        OperationType NVARCHAR(20) NOT NULL,
        Payload NVARCHAR(MAX) NULL,
        Status INT NOT NULL CONSTRAINT DF_SyncInbox_Status DEFAULT(0),
        ProcessedAt DATETIME NULL,
        LastError NVARCHAR(1000) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_SyncInbox_CreatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_SyncInbox_MessageGuid' AND object_id = OBJECT_ID(N'dbo.SyncInbox'))
BEGIN
    CREATE UNIQUE INDEX UX_SyncInbox_MessageGuid ON dbo.SyncInbox(MessageGuid);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_SyncInbox_Status_CreatedAt' AND object_id = OBJECT_ID(N'dbo.SyncInbox'))
BEGIN
    CREATE INDEX IX_SyncInbox_Status_CreatedAt ON dbo.SyncInbox(Status, CreatedAt);
END;

IF OBJECT_ID(N'dbo.SyncDispatchLog', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SyncDispatchLog
    (
        DispatchID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        OutboxID INT NOT NULL,
        MessageGuid UNIQUEIDENTIFIER NOT NULL,
        TargetWarehouseID INT NULL,
        TargetWarehouseName NVARCHAR(100) NULL,
        TargetServerAddress NVARCHAR(150) NULL,
        AttemptNo INT NOT NULL CONSTRAINT DF_SyncDispatchLog_AttemptNo DEFAULT(1),
        IsSuccess BIT NOT NULL CONSTRAINT DF_SyncDispatchLog_IsSuccess DEFAULT(0),
        ErrorMessage NVARCHAR(1000) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_SyncDispatchLog_CreatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_SyncDispatchLog_OutboxID' AND object_id = OBJECT_ID(N'dbo.SyncDispatchLog'))
BEGIN
    CREATE INDEX IX_SyncDispatchLog_OutboxID ON dbo.SyncDispatchLog(OutboxID, CreatedAt);
END;

IF OBJECT_ID(N'dbo.MasterChangeLog', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.MasterChangeLog
    (
        ChangeLogID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        EntityType NVARCHAR(50) NOT NULL,
        EntityKey NVARCHAR(100) NULL,
        OperationType NVARCHAR(20) NOT NULL,
        ChangedColumns NVARCHAR(1000) NULL,
        ChangedBy NVARCHAR(100) NULL,
        Notes NVARCHAR(1000) NULL,
        Payload NVARCHAR(MAX) NULL,
        CreatedAt DATETIME NOT NULL CONSTRAINT DF_MasterChangeLog_CreatedAt DEFAULT(GETDATE())
    );
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_MasterChangeLog_Entity' AND object_id = OBJECT_ID(N'dbo.MasterChangeLog'))
BEGIN
    CREATE INDEX IX_MasterChangeLog_Entity ON dbo.MasterChangeLog(EntityType, EntityKey, CreatedAt);
END;

IF OBJECT_ID(N'dbo.SyncClientProfile', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.SyncClientProfile
    (
        ProfileID INT NOT NULL CONSTRAINT PK_SyncClientProfile PRIMARY KEY,
        BranchWarehouseID INT NULL,
        BranchWarehouseName NVARCHAR(100) NULL,
        MasterServerAddress NVARCHAR(150) NULL,
        IsSyncEnabled BIT NOT NULL CONSTRAINT DF_SyncClientProfile_IsSyncEnabled DEFAULT(0),
        UpdatedAt DATETIME NOT NULL CONSTRAINT DF_SyncClientProfile_UpdatedAt DEFAULT(GETDATE())
    );
END;

IF COL_LENGTH('dbo.SyncClientProfile', 'BranchWarehouseID') IS NULL
BEGIN
    ALTER TABLE dbo.SyncClientProfile ADD BranchWarehouseID INT NULL;
END;

IF COL_LENGTH('dbo.SyncClientProfile', 'BranchWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.SyncClientProfile ADD BranchWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.SyncClientProfile', 'MasterServerAddress') IS NULL
BEGIN
    ALTER TABLE dbo.SyncClientProfile ADD MasterServerAddress NVARCHAR(150) NULL;
END;

IF COL_LENGTH('dbo.SyncClientProfile', 'IsSyncEnabled') IS NULL
BEGIN
    ALTER TABLE dbo.SyncClientProfile ADD IsSyncEnabled BIT NOT NULL CONSTRAINT DF_SyncClientProfile_IsSyncEnabled_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.SyncClientProfile', 'UpdatedAt') IS NULL
BEGIN
    ALTER TABLE dbo.SyncClientProfile ADD UpdatedAt DATETIME NOT NULL CONSTRAINT DF_SyncClientProfile_UpdatedAt_Legacy DEFAULT(GETDATE());
END;

IF NOT EXISTS (SELECT 1 FROM dbo.SyncClientProfile WHERE ProfileID = 1)
BEGIN
    EXEC(N'INSERT INTO dbo.SyncClientProfile (ProfileID, BranchWarehouseID, BranchWarehouseName, MasterServerAddress, IsSyncEnabled)
    VALUES (1, NULL, NULL, NULL, 0);');
END;"

            ' The whole batch is one command, so an error in any statement jumps to Catch with the
            ' string left uncached, and the next call tries again.
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using cmd As New SqlCommand(sql, con)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Cached only after the batch completed, so a failed run is retried on the next call.
            SyncLock _branchSyncSchemaReady
                _branchSyncSchemaReady.Add(connectionString)
            End SyncLock

            Return True
        Catch ex As Exception
            ' The error dialog appears only when a Windows Forms message loop runs on the calling
            ' thread; background callers just get False.
            If Application.MessageLoop Then MessageBox.Show("تعذر تجهيز جداول المزامنة بين الفروع." & vbCrLf & ex.Message, "المزامنة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Lists the warehouses to push changes to. NULL IsActive counts as active, NULL
    ''' IsReplicationEnabled as disabled, NULL WarehouseScope as External, and blank or whitespace
    ''' server addresses are excluded. A blank connection string yields an empty list; database
    ''' errors are not caught here and reach the caller.
    ''' </summary>
    Public Function GetExternalReplicationTargets(connectionString As String) As List(Of ExternalWarehouseSyncTarget)
        Dim result As New List(Of ExternalWarehouseSyncTarget)()
        If String.IsNullOrWhiteSpace(connectionString) Then Return result

        WarehouseHelper.EnsureWarehouseSchema(connectionString)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("SELECT WarehouseID, ISNULL(WarehouseName, N'') AS WarehouseName, ISNULL(ServerAddress, N'') AS ServerAddress " &
                                        "FROM dbo.Warehouses " &
                                        "WHERE ISNULL(IsActive,1)=1 AND ISNULL(IsReplicationEnabled,0)=1 AND ISNULL(WarehouseScope, @Scope) = @Scope AND ISNULL(LTRIM(RTRIM(ServerAddress)), N'') <> N'' " &
                                        "ORDER BY WarehouseName, WarehouseID", con)
                ' The same value serves as the fallback for NULL scope and as the value to match.
                cmd.Parameters.AddWithValue("@Scope", "External")
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        result.Add(New ExternalWarehouseSyncTarget With {
                            .WarehouseID = Convert.ToInt32(dr("WarehouseID")),
                            .WarehouseName = dr("WarehouseName").ToString().Trim(),
                            .ServerAddress = dr("ServerAddress").ToString().Trim()
                        })
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Same filter as GetExternalReplicationTargets, reduced to an existence test. Any error
    ''' returns False, so an unreachable database looks the same as one with no external warehouse,
    ''' and the gated callers then quietly return 0.
    ''' </summary>
    Public Function HasConfiguredBranchSyncWarehouse(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return False

        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using cmd As New SqlCommand("SELECT TOP 1 1 FROM dbo.Warehouses " &
                                            "WHERE ISNULL(IsActive,1)=1 AND ISNULL(IsReplicationEnabled,0)=1 AND ISNULL(WarehouseScope, @Scope) = @Scope AND ISNULL(LTRIM(RTRIM(ServerAddress)), N'') <> N''", con)
                    cmd.Parameters.AddWithValue("@Scope", "External")
                    Dim result = cmd.ExecuteScalar()
                    ' ExecuteScalar gives Nothing when no row matches, which becomes False.
                    Return result IsNot Nothing AndAlso result IsNot DBNull.Value
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 without writing when the entity type or operation is blank, no external warehouse
    ''' is configured, or the schema cannot be prepared; otherwise it opens its own connection,
    ''' inserts without a transaction and returns the new OutboxID.
    ''' </summary>
    Public Function QueueSyncOutbox(connectionString As String, entityType As String, entityKey As String, operationType As String, payload As String, Optional sourceWarehouseId As Integer = 0, Optional sourceWarehouseName As String = "", Optional targetWarehouseId As Integer = 0, Optional targetWarehouseName As String = "", Optional targetServerAddress As String = "") As Integer
        If String.IsNullOrWhiteSpace(entityType) OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not HasConfiguredBranchSyncWarehouse(connectionString) Then Return 0
        If Not EnsureBranchSyncSchema(connectionString) Then Return 0

        Using con As New SqlConnection(connectionString)
            con.Open()
            Return QueueSyncOutbox(con, Nothing, entityType, entityKey, operationType, payload, sourceWarehouseId, sourceWarehouseName, targetWarehouseId, targetWarehouseName, targetServerAddress)
        End Using
    End Function

    ''' <summary>
    ''' Lets a caller enqueue inside its own transaction so the outbox row commits or rolls back
    ''' with the business change. It performs neither the warehouse check nor the schema check, so
    ''' the caller must know the table exists. Returns the new OutboxID, or 0 for a missing
    ''' connection or blank type/operation.
    ''' </summary>
    Public Function QueueSyncOutbox(connection As SqlConnection, transaction As SqlTransaction, entityType As String, entityKey As String, operationType As String, payload As String, Optional sourceWarehouseId As Integer = 0, Optional sourceWarehouseName As String = "", Optional targetWarehouseId As Integer = 0, Optional targetWarehouseName As String = "", Optional targetServerAddress As String = "") As Integer
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(entityType) OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0

        ' NextAttemptAt is set to now so the row is due at once. MessageGuid comes from the column
        ' default NEWID(), and the unique index on it keeps every message identity distinct.
        Using cmd As New SqlCommand("
INSERT INTO dbo.SyncOutbox
    (EntityType, EntityKey, OperationType, Payload, SourceWarehouseID, SourceWarehouseName, TargetWarehouseID, TargetWarehouseName, TargetServerAddress, Status, RetryCount, NextAttemptAt, UpdatedAt)
VALUES
    (@EntityType, @EntityKey, @OperationType, @Payload, @SourceWarehouseID, @SourceWarehouseName, @TargetWarehouseID, @TargetWarehouseName, @TargetServerAddress, @Status, 0, GETDATE(), GETDATE());
SELECT CAST(SCOPE_IDENTITY() AS INT);", connection)
            ' A command on a connection with an open transaction must be given that transaction,
            ' or SqlClient refuses to execute it.
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@EntityType", entityType.Trim())
            cmd.Parameters.AddWithValue("@EntityKey", DbNullableText(entityKey, 100))
            cmd.Parameters.AddWithValue("@OperationType", operationType.Trim())
            ' A length of -1 disables truncation, matching the NVARCHAR(MAX) Payload column.
            cmd.Parameters.AddWithValue("@Payload", DbNullableText(payload, -1))
            ' Zero or negative ids are stored as NULL, e.g. the default sourceWarehouseId 0 leaves
            ' SourceWarehouseID empty.
            cmd.Parameters.AddWithValue("@SourceWarehouseID", If(sourceWarehouseId > 0, CType(sourceWarehouseId, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@SourceWarehouseName", DbNullableText(sourceWarehouseName, 100))
            cmd.Parameters.AddWithValue("@TargetWarehouseID", If(targetWarehouseId > 0, CType(targetWarehouseId, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@TargetWarehouseName", DbNullableText(targetWarehouseName, 100))
            cmd.Parameters.AddWithValue("@TargetServerAddress", DbNullableText(targetServerAddress, 150))
            cmd.Parameters.AddWithValue("@Status", SyncQueueStatusPending)
            Return Convert.ToInt32(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Writes one audit row describing a change, gated by the same configured-warehouse and schema
    ''' checks as QueueSyncOutbox. CreatedAt comes from the column default. Returns the new
    ''' ChangeLogID, or 0 when skipped.
    ''' </summary>
    Public Function AddMasterChangeLog(connectionString As String, entityType As String, entityKey As String, operationType As String, payload As String, Optional changedColumns As String = "", Optional changedBy As String = "", Optional notes As String = "") As Integer
        If String.IsNullOrWhiteSpace(entityType) OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not HasConfiguredBranchSyncWarehouse(connectionString) Then Return 0
        If Not EnsureBranchSyncSchema(connectionString) Then Return 0

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
INSERT INTO dbo.MasterChangeLog
    (EntityType, EntityKey, OperationType, ChangedColumns, ChangedBy, Notes, Payload)
VALUES
    (@EntityType, @EntityKey, @OperationType, @ChangedColumns, @ChangedBy, @Notes, @Payload);
SELECT CAST(SCOPE_IDENTITY() AS INT);", con)
                cmd.Parameters.AddWithValue("@EntityType", entityType.Trim())
                cmd.Parameters.AddWithValue("@EntityKey", DbNullableText(entityKey, 100))
                cmd.Parameters.AddWithValue("@OperationType", operationType.Trim())
                cmd.Parameters.AddWithValue("@ChangedColumns", DbNullableText(changedColumns, 1000))
                cmd.Parameters.AddWithValue("@ChangedBy", DbNullableText(changedBy, 100))
                cmd.Parameters.AddWithValue("@Notes", DbNullableText(notes, 1000))
                cmd.Parameters.AddWithValue("@Payload", DbNullableText(payload, -1))
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Records a received message idempotently: a MessageGuid already present returns its existing
    ''' InboxID instead of inserting, so repeated delivery yields one row. Returns 0 for an empty
    ''' Guid or blank type/operation. Unlike the outbox methods, it does not require a configured
    ''' external warehouse.
    ''' </summary>
    Public Function RegisterSyncInboxMessage(connectionString As String, messageGuid As Guid, sourceServerAddress As String, sourceWarehouseId As Integer, sourceWarehouseName As String, entityType As String, entityKey As String, operationType As String, payload As String) As Integer
        If messageGuid = Guid.Empty OrElse String.IsNullOrWhiteSpace(entityType) OrElse String.IsNullOrWhiteSpace(operationType) Then Return 0
        If Not EnsureBranchSyncSchema(connectionString) Then Return 0

        Using con As New SqlConnection(connectionString)
            con.Open()

            ' The lookup and the insert are separate statements; if two callers race with the same
            ' GUID, the unique index UX_SyncInbox_MessageGuid makes the second insert throw rather
            ' than add a duplicate.
            Using cmd As New SqlCommand("SELECT TOP 1 InboxID FROM dbo.SyncInbox WHERE MessageGuid=@MessageGuid", con)
                cmd.Parameters.AddWithValue("@MessageGuid", messageGuid)
                Dim existing = cmd.ExecuteScalar()
                If existing IsNot Nothing AndAlso existing IsNot DBNull.Value Then
                    Return Convert.ToInt32(existing)
                End If
            End Using

            Using cmd As New SqlCommand("
INSERT INTO dbo.SyncInbox
    (MessageGuid, SourceServerAddress, SourceWarehouseID, SourceWarehouseName, EntityType, EntityKey, OperationType, Payload, Status)
VALUES
    (@MessageGuid, @SourceServerAddress, @SourceWarehouseID, @SourceWarehouseName, @EntityType, @EntityKey, @OperationType, @Payload, @Status);
SELECT CAST(SCOPE_IDENTITY() AS INT);", con)
                cmd.Parameters.AddWithValue("@MessageGuid", messageGuid)
                cmd.Parameters.AddWithValue("@SourceServerAddress", DbNullableText(sourceServerAddress, 150))
                cmd.Parameters.AddWithValue("@SourceWarehouseID", If(sourceWarehouseId > 0, CType(sourceWarehouseId, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@SourceWarehouseName", DbNullableText(sourceWarehouseName, 100))
                cmd.Parameters.AddWithValue("@EntityType", entityType.Trim())
                cmd.Parameters.AddWithValue("@EntityKey", DbNullableText(entityKey, 100))
                cmd.Parameters.AddWithValue("@OperationType", operationType.Trim())
                cmd.Parameters.AddWithValue("@Payload", DbNullableText(payload, -1))
                cmd.Parameters.AddWithValue("@Status", SyncQueueStatusPending)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Sets an inbox row to Completed or Failed and stamps ProcessedAt. An errorMessage is stored
    ''' even on success, and a blank one clears LastError to NULL. A non-positive or unknown id
    ''' changes nothing and raises no error.
    ''' </summary>
    Public Sub MarkSyncInboxProcessed(connectionString As String, inboxId As Integer, isSuccess As Boolean, Optional errorMessage As String = "")
        If inboxId <= 0 OrElse Not EnsureBranchSyncSchema(connectionString) Then Return
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
UPDATE dbo.SyncInbox
SET Status=@Status,
    ProcessedAt=GETDATE(),
    LastError=@LastError
WHERE InboxID=@InboxID", con)
                cmd.Parameters.AddWithValue("@Status", If(isSuccess, SyncQueueStatusCompleted, SyncQueueStatusFailed))
                cmd.Parameters.AddWithValue("@LastError", DbNullableText(errorMessage, 1000))
                cmd.Parameters.AddWithValue("@InboxID", inboxId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Records one delivery attempt in a single transaction: it reads the message GUID and
    ''' RetryCount, logs the attempt, then updates the outbox row. Example: a row with RetryCount 2
    ''' that fails gets log AttemptNo 3, RetryCount 3, Status Failed and NextAttemptAt five minutes
    ''' ahead. On success RetryCount is kept and NextAttemptAt becomes NULL.
    ''' </summary>
    Public Sub MarkSyncOutboxDispatchResult(connectionString As String, outboxId As Integer, targetWarehouseId As Integer, targetWarehouseName As String, targetServerAddress As String, isSuccess As Boolean, Optional errorMessage As String = "")
        If outboxId <= 0 OrElse Not EnsureBranchSyncSchema(connectionString) Then Return

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction()
                Try
                    Dim messageGuid As Guid = Guid.Empty
                    ' If the outbox row is not found, these defaults remain: the log row is still
                    ' written with an empty GUID and AttemptNo 1, and the UPDATE matches nothing.
                    Dim retryCount As Integer = 1

                    Using getCmd As New SqlCommand("SELECT TOP 1 MessageGuid, ISNULL(RetryCount,0) AS RetryCount FROM dbo.SyncOutbox WHERE OutboxID=@OutboxID", con, tx)
                        getCmd.Parameters.AddWithValue("@OutboxID", outboxId)
                        Using reader = getCmd.ExecuteReader()
                            If reader.Read() Then
                                messageGuid = CType(reader("MessageGuid"), Guid)
                                ' AttemptNo counts the current attempt, so it is the stored
                                ' RetryCount plus one.
                                retryCount = Convert.ToInt32(reader("RetryCount")) + 1
                            End If
                        End Using
                    End Using

                    ' The reader has been closed by this point; without MARS a SqlConnection
                    ' allows only one open reader, and this command would otherwise fail.
                    Using logCmd As New SqlCommand("
INSERT INTO dbo.SyncDispatchLog
    (OutboxID, MessageGuid, TargetWarehouseID, TargetWarehouseName, TargetServerAddress, AttemptNo, IsSuccess, ErrorMessage)
VALUES
    (@OutboxID, @MessageGuid, @TargetWarehouseID, @TargetWarehouseName, @TargetServerAddress, @AttemptNo, @IsSuccess, @ErrorMessage)", con, tx)
                        logCmd.Parameters.AddWithValue("@OutboxID", outboxId)
                        logCmd.Parameters.AddWithValue("@MessageGuid", messageGuid)
                        logCmd.Parameters.AddWithValue("@TargetWarehouseID", If(targetWarehouseId > 0, CType(targetWarehouseId, Object), DBNull.Value))
                        logCmd.Parameters.AddWithValue("@TargetWarehouseName", DbNullableText(targetWarehouseName, 100))
                        logCmd.Parameters.AddWithValue("@TargetServerAddress", DbNullableText(targetServerAddress, 150))
                        logCmd.Parameters.AddWithValue("@AttemptNo", retryCount)
                        logCmd.Parameters.AddWithValue("@IsSuccess", If(isSuccess, 1, 0))
                        logCmd.Parameters.AddWithValue("@ErrorMessage", DbNullableText(errorMessage, 1000))
                        logCmd.ExecuteNonQuery()
                    End Using

                    ' RetryCount is incremented in SQL from the stored value rather than from the
                    ' number read earlier, and only on failure.
                    Using updateCmd As New SqlCommand("
UPDATE dbo.SyncOutbox
SET Status=@Status,
    RetryCount=CASE WHEN @IsSuccess = 1 THEN RetryCount ELSE RetryCount + 1 END,
    NextAttemptAt=CASE WHEN @IsSuccess = 1 THEN NULL ELSE DATEADD(MINUTE, 5, GETDATE()) END,
    LastAttemptAt=GETDATE(),
    LastError=@LastError,
    UpdatedAt=GETDATE()
WHERE OutboxID=@OutboxID", con, tx)
                        updateCmd.Parameters.AddWithValue("@Status", If(isSuccess, SyncQueueStatusCompleted, SyncQueueStatusFailed))
                        updateCmd.Parameters.AddWithValue("@IsSuccess", If(isSuccess, 1, 0))
                        updateCmd.Parameters.AddWithValue("@LastError", DbNullableText(errorMessage, 1000))
                        updateCmd.Parameters.AddWithValue("@OutboxID", outboxId)
                        updateCmd.ExecuteNonQuery()
                    End Using

                    ' Both writes commit together; any failure rolls back both and rethrows, so a
                    ' log row never persists without its outbox update or the reverse.
                    tx.Commit()
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns a newly constructed profile, without querying, when the connection string is blank,
    ''' no external warehouse is configured, or the schema cannot be prepared.
    ''' </summary>
    Public Function GetSyncClientProfile(connectionString As String) As BranchSyncClientProfile
        If String.IsNullOrWhiteSpace(connectionString) Then Return New BranchSyncClientProfile()
        If Not HasConfiguredBranchSyncWarehouse(connectionString) Then Return New BranchSyncClientProfile()
        If Not EnsureBranchSyncSchema(connectionString) Then Return New BranchSyncClientProfile()

        Using con As New SqlConnection(connectionString)
            con.Open()
            Return GetSyncClientProfile(con, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Reads row ProfileID 1 and swallows read errors, such as a missing table, leaving the new
    ''' object's defaults. Auto-detection runs outside that Try, so its errors reach the caller.
    ''' </summary>
    Public Function GetSyncClientProfile(connection As SqlConnection, transaction As SqlTransaction) As BranchSyncClientProfile
        Dim profile As New BranchSyncClientProfile()
        If connection Is Nothing Then Return profile

        Try
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(BranchWarehouseID,0) AS BranchWarehouseID, ISNULL(BranchWarehouseName,N'') AS BranchWarehouseName, ISNULL(MasterServerAddress,N'') AS MasterServerAddress, ISNULL(IsSyncEnabled,0) AS IsSyncEnabled FROM dbo.SyncClientProfile WHERE ProfileID = 1", connection)
                If transaction IsNot Nothing Then cmd.Transaction = transaction
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        profile.BranchWarehouseID = Convert.ToInt32(dr("BranchWarehouseID"))
                        profile.BranchWarehouseName = dr("BranchWarehouseName").ToString().Trim()
                        profile.MasterServerAddress = dr("MasterServerAddress").ToString().Trim()
                        profile.IsSyncEnabled = Convert.ToBoolean(dr("IsSyncEnabled"))
                    End If
                End Using
            End Using
        Catch
        End Try

        ' A stored profile lacking a positive branch id or disabled is replaced only by an
        ' auto-detected one that is usable. Example: stored id 7 but disabled, auto match id 3,
        ' gives id 3 enabled with a blank MasterServerAddress. With no match, the stored values
        ' are returned as read.
        If profile.BranchWarehouseID <= 0 OrElse Not profile.IsSyncEnabled Then
            Dim autoProfile As BranchSyncClientProfile = GetAutoSyncClientProfile(connection, transaction)
            If autoProfile IsNot Nothing AndAlso autoProfile.BranchWarehouseID > 0 AndAlso autoProfile.IsSyncEnabled Then
                Return autoProfile
            End If
        End If

        Return profile
    End Function

    ''' <summary>
    ''' Overwrites the single row ProfileID 1 seeded by the schema batch. It returns False when that
    ''' row is absent, because the statement only updates. A non-positive id is stored as NULL and
    ''' reads back as 0.
    ''' </summary>
    Public Function SaveSyncClientProfile(connectionString As String, branchWarehouseId As Integer, branchWarehouseName As String, masterServerAddress As String, isSyncEnabled As Boolean) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False
        If Not EnsureBranchSyncSchema(connectionString) Then Return False

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using cmd As New SqlCommand("
UPDATE dbo.SyncClientProfile
SET BranchWarehouseID=@BranchWarehouseID,
    BranchWarehouseName=@BranchWarehouseName,
    MasterServerAddress=@MasterServerAddress,
    IsSyncEnabled=@IsSyncEnabled,
    UpdatedAt=GETDATE()
WHERE ProfileID=1", con)
                cmd.Parameters.AddWithValue("@BranchWarehouseID", If(branchWarehouseId > 0, CType(branchWarehouseId, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@BranchWarehouseName", DbNullableText(branchWarehouseName, 100))
                cmd.Parameters.AddWithValue("@MasterServerAddress", DbNullableText(masterServerAddress, 150))
                cmd.Parameters.AddWithValue("@IsSyncEnabled", If(isSyncEnabled, 1, 0))
                Return cmd.ExecuteNonQuery() > 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Looks at the effective profile, stored or auto-detected, so a database whose own server
    ''' address matches an external warehouse counts as a branch even without a saved profile.
    ''' </summary>
    Public Function IsCurrentDatabaseExternalBranch(connectionString As String) As Boolean
        Dim profile As BranchSyncClientProfile = GetSyncClientProfile(connectionString)
        Return profile IsNot Nothing AndAlso profile.IsSyncEnabled AndAlso profile.BranchWarehouseID > 0
    End Function

    ''' <summary>
    ''' Plain negation: any database the branch test rejects counts as master.
    ''' </summary>
    Public Function IsCurrentDatabaseMasterNode(connectionString As String) As Boolean
        Return Not IsCurrentDatabaseExternalBranch(connectionString)
    End Function

    ''' <summary>
    ''' Compares this connection's normalized data source with the normalized ServerAddress of each
    ''' active, replication-enabled External warehouse, in WarehouseID order. The first match wins
    ''' and is marked enabled with no master address. A blank data source or no match returns a
    ''' newly constructed profile.
    ''' </summary>
    Private Function GetAutoSyncClientProfile(connection As SqlConnection, transaction As SqlTransaction) As BranchSyncClientProfile
        Dim currentServer As String = NormalizeServerIdentity(GetConnectionDataSource(connection))
        If currentServer = "" Then Return New BranchSyncClientProfile()

        Using cmd As New SqlCommand("
SELECT
    WarehouseID,
    ISNULL(WarehouseName, N'') AS WarehouseName,
    ISNULL(ServerAddress, N'') AS ServerAddress
FROM dbo.Warehouses
WHERE ISNULL(IsActive,1)=1
  AND ISNULL(IsReplicationEnabled,0)=1
  AND ISNULL(WarehouseScope, @Scope) = @Scope
  AND ISNULL(LTRIM(RTRIM(ServerAddress)), N'') <> N''
ORDER BY WarehouseID", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@Scope", "External")

            Using dr As SqlDataReader = cmd.ExecuteReader()
                While dr.Read()
                    Dim warehouseServer As String = dr("ServerAddress").ToString().Trim()
                    If NormalizeServerIdentity(warehouseServer) = currentServer Then
                        Return New BranchSyncClientProfile With {
                            .BranchWarehouseID = Convert.ToInt32(dr("WarehouseID")),
                            .BranchWarehouseName = dr("WarehouseName").ToString().Trim(),
                            .MasterServerAddress = "",
                            .IsSyncEnabled = True
                        }
                    End If
                End While
            End Using
        End Using

        Return New BranchSyncClientProfile()
    End Function

    ''' <summary>
    ''' Takes Data Source from the parsed connection string and falls back to the connection's
    ''' DataSource property if parsing throws; returns "" when both fail or the connection is
    ''' Nothing.
    ''' </summary>
    Private Function GetConnectionDataSource(connection As SqlConnection) As String
        If connection Is Nothing Then Return ""

        Try
            Dim builder As New SqlConnectionStringBuilder(connection.ConnectionString)
            Return If(builder.DataSource, "").Trim()
        Catch
            Try
                Return If(connection.DataSource, "").Trim()
            Catch
                Return ""
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Reduces a server name to a comparable key. Example: "tcp:srv01\SQLEXPRESS,1433" drops
    ''' "tcp:", is cut at the comma to "srv01\SQLEXPRESS", then uppercased to "SRV01\SQLEXPRESS".
    ''' Instance names stay, so "srv01" and "srv01\SQLEXPRESS" do not match, and aliases such as "."
    ''' or "localhost" are not unified with the machine name.
    ''' </summary>
    Private Function NormalizeServerIdentity(serverName As String) As String
        Dim value As String = If(serverName, "").Trim()
        If value = "" Then Return ""

        If value.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then
            value = value.Substring(4).Trim()
        End If

        ' Anything from the first slash on is discarded, e.g. "srv01/branch" becomes "srv01".
        Dim slashIndex As Integer = value.IndexOf("/"c)
        If slashIndex >= 0 Then
            value = value.Substring(0, slashIndex).Trim()
        End If

        Dim commaIndex As Integer = value.IndexOf(","c)
        If commaIndex >= 0 Then
            value = value.Substring(0, commaIndex).Trim()
        End If

        Return value.Trim().ToUpperInvariant()
    End Function

    ''' <summary>
    ''' Trims the value and turns Nothing or blank into DBNull. It cuts text longer than a positive
    ''' maxLength so inserts stay within the column sizes, e.g. a 120-character name with maxLength
    ''' 100 keeps its first 100 characters; -1 disables the cut.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim safeValue As String = If(value, "").Trim()
        If safeValue = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso safeValue.Length > maxLength Then safeValue = safeValue.Substring(0, maxLength)
        Return safeValue
    End Function

End Module
