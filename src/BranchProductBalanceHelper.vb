' Keeps per-product stock balances moving from a branch database to a master warehouse through the
' sync outbox, and applies those balance payloads on the receiving side. On the sending side,
' QueueChangedBranchBalances reads StockMovement rows past a stored watermark, totals each changed
' product and enqueues superseding outbox messages. QueueBranchProductBalanceSnapshotForMovement
' instead enqueues one snapshot inside a caller's movement transaction; both paths find the master
' through ResolveMasterReplicationTarget. On the receiving side, ApplyBranchProductBalancePayload
' deserializes the JSON and UpsertBranchProductBalance writes the balance row, plus an optional
' log row, under a key lock. EnsureBranchProductBalanceSchema must succeed before the balance
' tables are used, and it caches each success per connection string in process-wide state.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Newtonsoft.Json

''' <summary>
''' All members are shared module functions; the schema-ready set below is the only mutable state,
''' and every database call opens its own connection or runs on the one the caller passes in.
''' </summary>
Public Module BranchProductBalanceHelper
    ''' <summary>
    ''' Entity type written on every balance outbox row and master change log entry from this
    ''' module; QueueSupersedingOutbox matches on it when retiring older rows.
    ''' </summary>
    Public Const BranchBalanceEntityType As String = "BranchProductBalance"
    ''' <summary>
    ''' The only operation tag these queue paths use: each payload carries a full quantity rather
    ''' than a delta, so applying it again just writes the same quantity.
    ''' </summary>
    Public Const BranchBalanceOperationUpsert As String = "UPSERT"
    ''' <summary>
    ''' Caps the span of MovementID values handled in one QueueChangedBranchBalances run. It limits
    ''' the ID range, not the row count, so gaps in IDs can mean fewer movements per cycle.
    ''' </summary>
    Private Const BranchBalanceMovementsPerCycle As Integer = 5000
    ''' <summary>
    ''' Connection strings whose schema script has completed in this process. The comparer is
    ''' case-insensitive, so strings differing only in letter case share one entry; failures are
    ''' never added, so a later call retries.
    ''' </summary>
    Private ReadOnly _balanceSchemaReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Returns how many outbox rows were created, and 0 when sync is off, no branch warehouse is
    ''' set, the schema can't be prepared, no master target exists or no movement is newer than the
    ''' watermark. Database errors during the read or the queuing transaction propagate to the
    ''' caller.
    ''' </summary>
    Public Function QueueChangedBranchBalances(connectionString As String) As Integer
        If String.IsNullOrWhiteSpace(connectionString) Then Return 0

        Dim syncProfile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        ' The branch warehouse ID becomes the source of every payload and entity key below, so a
        ' profile without a positive ID cannot queue anything.
        If syncProfile Is Nothing OrElse Not syncProfile.IsSyncEnabled OrElse syncProfile.BranchWarehouseID <= 0 Then Return 0
        ' showErrors is False, so a failure here returns quietly without a message box; this path
        ' runs without user interaction.
        If Not EnsureBranchProductBalanceSchema(connectionString, False) Then Return 0

        Dim queued As Integer = 0
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The session lock timeout makes any statement on this connection that waits on a lock
            ' more than 5000 ms fail with an error, instead of blocking the sync cycle
            ' indefinitely.
            Using lockTimeoutCmd As New SqlCommand("SET LOCK_TIMEOUT 5000;", connection)
                lockTimeoutCmd.ExecuteNonQuery()
            End Using
            ' Resolved on the same connection with no transaction yet; a missing target or one
            ' with a blank server address ends the run before the watermark is read.
            Dim target = ResolveMasterReplicationTarget(connection, Nothing)
            If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim = "" Then Return 0

            ' Pull the watermark; bail early when there is nothing new in StockMovement.
            Dim currentWatermark As Integer = 0
            ' The watermark table holds a single row with ID 1; when it is missing, ISNULL yields
            ' 0 and the first run starts from the first movement.
            Using waterCmd As New SqlCommand("SELECT ISNULL((SELECT LastMovementID FROM dbo.BranchBalanceWatermark WHERE ID=1), 0)", connection)
                currentWatermark = Convert.ToInt32(waterCmd.ExecuteScalar())
            End Using
            Dim latestMovementId As Integer = 0
            Using latestCmd As New SqlCommand("SELECT ISNULL(MAX(MovementID), 0) FROM dbo.StockMovement", connection)
                latestMovementId = Convert.ToInt32(latestCmd.ExecuteScalar())
            End Using
            ' Returning here leaves the watermark untouched, so a quiet branch costs only two
            ' scalar queries per cycle.
            If latestMovementId <= currentWatermark Then Return 0
            ' Bounded cycle: process at most one batch of new movements; the
            ' watermark advances only to this cap so any tail rolls into the
            ' next sync cycle, keeping each run well under the
            ' CommandTimeout regardless of how long the branch has been live.
            Dim upperMovementId As Integer = CInt(Math.Min(CLng(latestMovementId), CLng(currentWatermark) + CLng(BranchBalanceMovementsPerCycle)))

            ' The inner subquery only finds which products moved in the window; the outer join
            ' then sums every movement of each such product across the whole StockMovement table
            ' and all warehouses, so Qty is the product's full net balance. The inner join to
            ' Product drops movements whose product row no longer exists.
            Dim balanceSnapshots As New List(Of BranchProductBalanceSnapshotRow)()
            Using cmd As New SqlCommand("
SELECT
    p.PID AS ProductID,
    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
    CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) AS Qty,
    MAX(sm.MovementDate) AS LastMovementDate
FROM (SELECT DISTINCT ProductID
      FROM dbo.StockMovement
      WHERE MovementID > @LastMovementID AND MovementID <= @UpperMovementID) changed
INNER JOIN dbo.Product p ON p.PID = changed.ProductID
LEFT OUTER JOIN dbo.StockMovement sm ON sm.ProductID = changed.ProductID
GROUP BY p.PID, RTRIM(ISNULL(p.ProductCode, N'')), RTRIM(ISNULL(p.ProductName, N''))", connection)
                ' The aggregate can scan many rows for busy products, so this command gets a
                ' longer timeout than the default; the StockMovement index created by the schema
                ' script covers ProductID with SignedQty and MovementDate.
                cmd.CommandTimeout = 120
                cmd.Parameters.AddWithValue("@LastMovementID", currentWatermark)
                cmd.Parameters.AddWithValue("@UpperMovementID", upperMovementId)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        ' Barcode stays empty and the local warehouse is left at 0 here, matching
                        ' the per-product rather than per-warehouse total the query produces.
                        balanceSnapshots.Add(New BranchProductBalanceSnapshotRow() With {
                            .ProductID = Convert.ToInt32(reader("ProductID")),
                            .ProductCode = reader("ProductCode").ToString().Trim(),
                            .ProductName = reader("ProductName").ToString().Trim(),
                            .Barcode = "",
                            .Qty = Convert.ToDecimal(reader("Qty")),
                            .LastMovementDate = If(reader("LastMovementDate") Is DBNull.Value, CType(Nothing, DateTime?), CType(Convert.ToDateTime(reader("LastMovementDate")), DateTime?))
                        })
                    End While
                End Using
            End Using

            ' One timestamp is stamped on every payload of this batch; on the receiving side
            ' UpsertBranchProductBalance skips a payload whose SourceChangedAt is older than the
            ' one already stored.
            Dim sourceChangedAt As DateTime = DateTime.Now
            ' All outbox inserts and the watermark advance commit together, so a failure leaves
            ' the watermark where it was and the next run retries the same window from scratch.
            Using tx As SqlTransaction = connection.BeginTransaction()
                Try
                    For Each row In balanceSnapshots
                        Dim payload As New BranchProductBalancePayload() With {
                            .BranchWarehouseID = syncProfile.BranchWarehouseID,
                            .BranchWarehouseName = If(syncProfile.BranchWarehouseName, "").Trim(),
                            .LocalWarehouseID = 0,
                            .LocalWarehouseName = "",
                            .ProductID = row.ProductID,
                            .ProductCode = row.ProductCode,
                            .ProductName = row.ProductName,
                            .Barcode = "",
                            .Qty = row.Qty,
                            .LastMovementDate = row.LastMovementDate,
                            .SourceChangedAt = sourceChangedAt
                        }
                        ' The entity key uses local warehouse 0 and an empty barcode, so each
                        ' product has one key per branch; superseding retires any pending or
                        ' failed message for that key before the new one is added.
                        If QueueSupersedingOutbox(
                            connection,
                            tx,
                            BranchBalanceEntityType,
                            BuildBranchProductBalanceEntityKey(syncProfile.BranchWarehouseID, 0, row.ProductID, ""),
                            BranchBalanceOperationUpsert,
                            JsonConvert.SerializeObject(payload),
                            syncProfile.BranchWarehouseID,
                            syncProfile.BranchWarehouseName,
                            target.WarehouseID,
                            target.WarehouseName,
                            target.ServerAddress) > 0 Then
                            ' Counts only rows for which the outbox call reported a positive ID; a
                            ' zero result still lets the loop continue and the watermark advance.
                            queued += 1
                        End If
                    Next

                    ' Advance the watermark only to the processed batch cap, so
                    ' any tail of unprocessed movements rolls into the next
                    ' sync cycle instead of being skipped in this one.
                    Using advanceCmd As New SqlCommand("
UPDATE dbo.BranchBalanceWatermark SET LastMovementID=@ID, UpdatedAt=GETDATE() WHERE ID=1;
IF @@ROWCOUNT = 0 INSERT INTO dbo.BranchBalanceWatermark (ID, LastMovementID, UpdatedAt) VALUES (1, @ID, GETDATE());", connection, tx)
                        ' The watermark moves to the batch cap rather than to the latest
                        ' MovementID, matching the window the snapshot query read.
                        advanceCmd.Parameters.AddWithValue("@ID", upperMovementId)
                        advanceCmd.ExecuteNonQuery()
                    End Using

                    tx.Commit()
                Catch
                    ' The rollback is wrapped so that an error while rolling back cannot replace
                    ' the original exception, which Throw then rethrows unchanged.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using

        End Using

        Return queued
    End Function

    ''' <summary>
    ''' Variant of QueueSyncOutbox that supersedes any older pending/failed
    ''' rows for the same (EntityType, EntityKey, TargetWarehouseID) before
    ''' enqueuing. This keeps the outbox bounded as balance snapshots
    ''' accumulate: only the most recent payload stays Pending so the branch
    ''' client does not have to apply stale snapshots when it
    ''' finally comes online after a long absence.
    ''' </summary>
    Public Function QueueSupersedingOutbox(connection As SqlConnection, transaction As SqlTransaction,
                                           entityType As String, entityKey As String, operationType As String,
                                           payload As String, sourceWarehouseId As Integer,
                                           sourceWarehouseName As String, targetWarehouseId As Integer,
                                           targetWarehouseName As String, targetServerAddress As String) As Integer
        ' Runs in the caller's transaction, so retiring old rows and inserting the new one commit
        ' or roll back together. The target comparison wraps the column in ISNULL and clamps the
        ' argument at 0, so a NULL stored target and a zero or negative argument both match target
        ' 0.
        Using cmd As New SqlCommand("
UPDATE dbo.SyncOutbox
SET Status=@Completed, LastError=N'Superseded by a newer message', UpdatedAt=GETDATE()
WHERE EntityType=@EntityType
  AND EntityKey=@EntityKey
  AND ISNULL(TargetWarehouseID, 0)=@TargetWarehouseID
  AND Status IN (@Pending, @Failed);", connection, transaction)
            ' Status codes are passed as parameters named Completed, Pending and Failed; only rows
            ' in the Pending or Failed codes are retired, and they are moved to the Completed code
            ' with a note in LastError.
            cmd.Parameters.AddWithValue("@Completed", 2)
            cmd.Parameters.AddWithValue("@Pending", 0)
            cmd.Parameters.AddWithValue("@Failed", 3)
            cmd.Parameters.AddWithValue("@EntityType", entityType)
            cmd.Parameters.AddWithValue("@EntityKey", If(entityKey, ""))
            cmd.Parameters.AddWithValue("@TargetWarehouseID", Math.Max(targetWarehouseId, 0))
            cmd.ExecuteNonQuery()
        End Using
        ' The returned value is whatever QueueSyncOutbox reports for the new row; the superseding
        ' update runs even when that insert later yields 0.
        Return BranchSyncHelper.QueueSyncOutbox(
            connection, transaction, entityType, entityKey, operationType, payload,
            sourceWarehouseId, sourceWarehouseName, targetWarehouseId, targetWarehouseName,
            targetServerAddress)
    End Function

    ''' <summary>
    ''' The set is locked only while it is read or written, not while the schema script runs, so two
    ''' threads calling for the same new connection string may both run the script; each step in it
    ''' first checks whether its object already exists.
    ''' </summary>
    Public Function EnsureBranchProductBalanceSchema(connectionString As String, Optional showErrors As Boolean = True) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        SyncLock _balanceSchemaReady
            If _balanceSchemaReady.Contains(connectionString) Then
                Return True
            End If
        End SyncLock

        ' A failure is not cached, so every later call tries again until the script succeeds once.
        If Not EnsureBranchProductBalanceSchemaCore(connectionString, showErrors) Then Return False

        SyncLock _balanceSchemaReady
            _balanceSchemaReady.Add(connectionString)
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Returns True only when the sync schema helper succeeds and the whole script below runs
    ''' without error; any exception is caught and turned into False.
    ''' </summary>
    Private Function EnsureBranchProductBalanceSchemaCore(connectionString As String, showErrors As Boolean) As Boolean
        Try
            ' The base sync schema is prepared first; when it fails, nothing is created here and
            ' the caller gets False.
            If Not BranchSyncHelper.EnsureBranchSyncSchema(connectionString) Then Return False
            ' The script creates each table when missing and otherwise adds any missing column, so
            ' older databases reach the same shape. Constraint names on the ADD paths carry a
            ' Legacy suffix, distinct from those used by CREATE TABLE.
            Dim sql As String = "IF OBJECT_ID(N'dbo.BranchProductBalance', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.BranchProductBalance
    (
        BalanceID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        BranchWarehouseID INT NOT NULL,
        BranchWarehouseName NVARCHAR(100) NULL,
        LocalWarehouseID INT NOT NULL CONSTRAINT DF_BranchProductBalance_LocalWarehouseID DEFAULT(0),
        LocalWarehouseName NVARCHAR(100) NULL,
        ProductID INT NOT NULL,
        ProductCode NVARCHAR(100) NULL,
        ProductName NVARCHAR(200) NULL,
        Barcode NVARCHAR(100) NOT NULL CONSTRAINT DF_BranchProductBalance_Barcode DEFAULT(N''),
        Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalance_Qty DEFAULT(0),
        LastMovementDate DATETIME NULL,
        LastSourceChangeAt DATETIME NULL,
        LastSyncAt DATETIME NOT NULL CONSTRAINT DF_BranchProductBalance_LastSyncAt DEFAULT(GETDATE())
    );
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'BranchWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD BranchWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'LocalWarehouseID') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD LocalWarehouseID INT NOT NULL CONSTRAINT DF_BranchProductBalance_LocalWarehouseID_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'LocalWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD LocalWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'ProductCode') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD ProductCode NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'ProductName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD ProductName NVARCHAR(200) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'Barcode') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD Barcode NVARCHAR(100) NOT NULL CONSTRAINT DF_BranchProductBalance_Barcode_Legacy DEFAULT(N'');
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'Qty') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD Qty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalance_Qty_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'LastMovementDate') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD LastMovementDate DATETIME NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'LastSourceChangeAt') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD LastSourceChangeAt DATETIME NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'LastSyncAt') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalance ADD LastSyncAt DATETIME NOT NULL CONSTRAINT DF_BranchProductBalance_LastSyncAt_Legacy DEFAULT(GETDATE());
END;

UPDATE dbo.BranchProductBalance
SET Barcode = N''
WHERE Barcode IS NULL;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'UX_BranchProductBalance_Key' AND object_id = OBJECT_ID(N'dbo.BranchProductBalance'))
BEGIN
    CREATE UNIQUE INDEX UX_BranchProductBalance_Key
    ON dbo.BranchProductBalance(BranchWarehouseID, LocalWarehouseID, ProductID, Barcode);
END;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_BranchProductBalance_Product' AND object_id = OBJECT_ID(N'dbo.BranchProductBalance'))
BEGIN
    CREATE INDEX IX_BranchProductBalance_Product
    ON dbo.BranchProductBalance(ProductID, BranchWarehouseID, LocalWarehouseID);
END;

IF OBJECT_ID(N'dbo.BranchProductBalanceLog', N'U') IS NULL
BEGIN
    CREATE TABLE dbo.BranchProductBalanceLog
    (
        ChangeID INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
        BranchWarehouseID INT NOT NULL,
        BranchWarehouseName NVARCHAR(100) NULL,
        LocalWarehouseID INT NOT NULL CONSTRAINT DF_BranchProductBalanceLog_LocalWarehouseID DEFAULT(0),
        LocalWarehouseName NVARCHAR(100) NULL,
        ProductID INT NOT NULL,
        ProductCode NVARCHAR(100) NULL,
        ProductName NVARCHAR(200) NULL,
        Barcode NVARCHAR(100) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_Barcode DEFAULT(N''),
        PreviousQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_PreviousQty DEFAULT(0),
        NewQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_NewQty DEFAULT(0),
        DeltaQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_DeltaQty DEFAULT(0),
        ChangeSource NVARCHAR(30) NULL,
        ReferenceNo NVARCHAR(100) NULL,
        Notes NVARCHAR(500) NULL,
        LastMovementDate DATETIME NULL,
        RecordedAt DATETIME NOT NULL CONSTRAINT DF_BranchProductBalanceLog_RecordedAt DEFAULT(GETDATE())
    );
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'BranchWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD BranchWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'LocalWarehouseID') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD LocalWarehouseID INT NOT NULL CONSTRAINT DF_BranchProductBalanceLog_LocalWarehouseID_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'LocalWarehouseName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD LocalWarehouseName NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'ProductCode') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD ProductCode NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'ProductName') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD ProductName NVARCHAR(200) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'Barcode') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD Barcode NVARCHAR(100) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_Barcode_Legacy DEFAULT(N'');
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'PreviousQty') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD PreviousQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_PreviousQty_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'NewQty') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD NewQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_NewQty_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'DeltaQty') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD DeltaQty DECIMAL(18,4) NOT NULL CONSTRAINT DF_BranchProductBalanceLog_DeltaQty_Legacy DEFAULT(0);
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'ChangeSource') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD ChangeSource NVARCHAR(30) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'ReferenceNo') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD ReferenceNo NVARCHAR(100) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'Notes') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD Notes NVARCHAR(500) NULL;
END;

IF COL_LENGTH('dbo.BranchProductBalanceLog', 'LastMovementDate') IS NULL
BEGIN
    ALTER TABLE dbo.BranchProductBalanceLog ADD LastMovementDate DATETIME NULL;
END;

UPDATE dbo.BranchProductBalanceLog
SET Barcode = N''
WHERE Barcode IS NULL;

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_BranchProductBalanceLog_Product' AND object_id = OBJECT_ID(N'dbo.BranchProductBalanceLog'))
BEGIN
    CREATE INDEX IX_BranchProductBalanceLog_Product
    ON dbo.BranchProductBalanceLog(ProductID, BranchWarehouseID, LocalWarehouseID, RecordedAt);
END;

IF COL_LENGTH('dbo.BranchProductBalance', 'SourceChangedAt') IS NULL
    ALTER TABLE dbo.BranchProductBalance ADD SourceChangedAt DATETIME NULL;

IF OBJECT_ID(N'dbo.BranchBalanceWatermark', N'U') IS NULL
    CREATE TABLE dbo.BranchBalanceWatermark
    (
        ID INT NOT NULL PRIMARY KEY,
        LastMovementID INT NOT NULL,
        UpdatedAt DATETIME NOT NULL
    );

IF OBJECT_ID(N'dbo.StockMovement', N'U') IS NOT NULL
   AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = N'IX_StockMovement_ProductQtySummary' AND object_id = OBJECT_ID(N'dbo.StockMovement'))
    EXEC(N'CREATE INDEX IX_StockMovement_ProductQtySummary ON dbo.StockMovement(ProductID) INCLUDE (SignedQty, MovementDate);');"

            ' The script is sent as one batch on a fresh connection, outside any caller
            ' transaction.
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using cmd As New SqlCommand(sql, connection)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' A message box appears only when errors are requested and a Windows Forms message
            ' loop is running on the current thread, so background callers never block on a
            ' dialog; either way the result is False.
            If showErrors AndAlso Application.MessageLoop Then
                MessageBox.Show("تعذر تجهيز جداول أرصدة الفروع." & vbCrLf & ex.Message, "المزامنة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads balances straight from StockMovement rather than from BranchProductBalance, grouped by
    ''' local warehouse, product and trimmed barcode. Returns an empty list for a blank connection
    ''' string or when the stock movement schema helper fails.
    ''' </summary>
    Public Function GetCurrentWarehouseBalanceSnapshot(connectionString As String, Optional localWarehouseId As Integer? = Nothing) As List(Of BranchProductBalanceSnapshotRow)
        Dim rows As New List(Of BranchProductBalanceSnapshotRow)()
        ' The empty list is returned, not Nothing, so callers can loop without a null check.
        If String.IsNullOrWhiteSpace(connectionString) OrElse Not StockMovementHelper.EnsureStockMovementSchema(connectionString) Then Return rows

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' The warehouse name prefers the Warehouses table and falls back to the name stored on
            ' the movement. The HAVING clause drops groups whose net is within 0.00005 of zero: a
            ' sum of 0.00004 is left out, while 0.0001 is kept.
            Using cmd As New SqlCommand("
SELECT
    0 AS BranchWarehouseID,
    N'' AS BranchWarehouseName,
    ISNULL(sm.WarehouseID, 0) AS LocalWarehouseID,
    RTRIM(ISNULL(w.WarehouseName, ISNULL(sm.WarehouseName, N''))) AS LocalWarehouseName,
    sm.ProductID,
    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
    RTRIM(ISNULL(sm.Barcode, N'')) AS Barcode,
    CAST(SUM(ISNULL(sm.SignedQty, 0)) AS DECIMAL(18,4)) AS Qty,
    MAX(sm.MovementDate) AS LastMovementDate
FROM dbo.StockMovement sm
LEFT OUTER JOIN dbo.Product p ON p.PID = sm.ProductID
LEFT OUTER JOIN dbo.Warehouses w ON w.WarehouseID = sm.WarehouseID
WHERE (@LocalWarehouseID IS NULL OR sm.WarehouseID = @LocalWarehouseID)
GROUP BY
    ISNULL(sm.WarehouseID, 0),
    RTRIM(ISNULL(w.WarehouseName, ISNULL(sm.WarehouseName, N''))),
    sm.ProductID,
    RTRIM(ISNULL(p.ProductCode, N'')),
    RTRIM(ISNULL(p.ProductName, N'')),
    RTRIM(ISNULL(sm.Barcode, N''))
HAVING ABS(SUM(ISNULL(sm.SignedQty, 0))) > 0.00005
ORDER BY LocalWarehouseName, ProductName, ProductID, Barcode", connection)
                ' A missing or non-positive warehouse ID becomes NULL, which turns the warehouse
                ' filter off and returns every warehouse.
                cmd.Parameters.AddWithValue("@LocalWarehouseID", If(localWarehouseId.HasValue AndAlso localWarehouseId.Value > 0, CType(localWarehouseId.Value, Object), DBNull.Value))
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim movementDate As DateTime? = Nothing
                        If reader("LastMovementDate") IsNot DBNull.Value Then
                            movementDate = Convert.ToDateTime(reader("LastMovementDate"))
                        End If

                        ' BranchWarehouseID and BranchWarehouseName are not set here; the caller
                        ' supplies the branch when queuing each row.
                        rows.Add(New BranchProductBalanceSnapshotRow() With {
                            .LocalWarehouseID = Convert.ToInt32(reader("LocalWarehouseID")),
                            .LocalWarehouseName = reader("LocalWarehouseName").ToString().Trim(),
                            .ProductID = Convert.ToInt32(reader("ProductID")),
                            .ProductCode = reader("ProductCode").ToString().Trim(),
                            .ProductName = reader("ProductName").ToString().Trim(),
                            .Barcode = reader("Barcode").ToString().Trim(),
                            .Qty = Convert.ToDecimal(reader("Qty")),
                            .LastMovementDate = movementDate
                        })
                    End While
                End Using
            End Using
        End Using

        Return rows
    End Function

    ''' <summary>
    ''' Serializes a payload after clamping negative IDs to 0 and turning Nothing text into trimmed
    ''' empty strings; SourceChangedAt is left unset, so payloads built here never trigger the
    ''' stale-payload skip in UpsertBranchProductBalance.
    ''' </summary>
    Public Function CreateBranchProductBalancePayload(branchWarehouseId As Integer, branchWarehouseName As String, localWarehouseId As Integer,
                                                      localWarehouseName As String, productId As Integer, productCode As String,
                                                      productName As String, barcode As String, qty As Decimal,
                                                      Optional lastMovementDate As DateTime? = Nothing) As String
        Dim payload As New BranchProductBalancePayload() With {
            .BranchWarehouseID = Math.Max(branchWarehouseId, 0),
            .BranchWarehouseName = If(branchWarehouseName, "").Trim(),
            .LocalWarehouseID = Math.Max(localWarehouseId, 0),
            .LocalWarehouseName = If(localWarehouseName, "").Trim(),
            .ProductID = Math.Max(productId, 0),
            .ProductCode = If(productCode, "").Trim(),
            .ProductName = If(productName, "").Trim(),
            .Barcode = If(barcode, "").Trim(),
            .Qty = qty,
            .LastMovementDate = lastMovementDate
        }

        Return JsonConvert.SerializeObject(payload)
    End Function

    ''' <summary>
    ''' Returns 0 for a non-positive branch or product ID or when the schema can't be prepared,
    ''' which may show a message box; otherwise it returns QueueSyncOutbox's result.
    ''' </summary>
    Public Function QueueBranchProductBalanceSync(connectionString As String, branchWarehouseId As Integer, branchWarehouseName As String,
                                                  localWarehouseId As Integer, localWarehouseName As String, productId As Integer,
                                                  productCode As String, productName As String, barcode As String, qty As Decimal,
                                                  Optional lastMovementDate As DateTime? = Nothing) As Integer
        If branchWarehouseId <= 0 OrElse productId <= 0 Then Return 0
        If Not EnsureBranchProductBalanceSchema(connectionString, True) Then Return 0

        Dim entityKey As String = BuildBranchProductBalanceEntityKey(branchWarehouseId, localWarehouseId, productId, barcode)
        Dim payload As String = CreateBranchProductBalancePayload(branchWarehouseId, branchWarehouseName, localWarehouseId, localWarehouseName, productId, productCode, productName, barcode, qty, lastMovementDate)
        ' This overload takes the connection string, so the row is queued on its own connection
        ' with target 0 and empty target name and address, and no older rows for the key are
        ' superseded.
        Return BranchSyncHelper.QueueSyncOutbox(connectionString, BranchBalanceEntityType, entityKey, BranchBalanceOperationUpsert, payload, branchWarehouseId, branchWarehouseName, 0, "", "")
    End Function

    ''' <summary>
    ''' Returns how many rows were queued with a positive outbox ID; a non-positive branch ID
    ''' returns 0 before any query runs.
    ''' </summary>
    Public Function QueueCurrentWarehouseBalanceSnapshot(connectionString As String, branchWarehouseId As Integer,
                                                         branchWarehouseName As String,
                                                         Optional localWarehouseId As Integer? = Nothing) As Integer
        If branchWarehouseId <= 0 Then Return 0

        Dim rows = GetCurrentWarehouseBalanceSnapshot(connectionString, localWarehouseId)
        Dim queued As Integer = 0

        ' Each row goes through its own queue call with no transaction spanning the loop, so a
        ' failure partway leaves the rows before it queued.
        For Each row In rows
            Dim outboxId = QueueBranchProductBalanceSync(connectionString, branchWarehouseId, branchWarehouseName, row.LocalWarehouseID, row.LocalWarehouseName, row.ProductID, row.ProductCode, row.ProductName, row.Barcode, row.Qty, row.LastMovementDate)
            If outboxId > 0 Then queued += 1
        Next

        Return queued
    End Function

    ''' <summary>
    ''' Runs inside the caller's stock movement transaction, so the outbox row and change log entry
    ''' commit only with the movement itself. Returns the outbox ID, not a count, and 0 when any
    ''' precondition fails.
    ''' </summary>
    Public Function QueueBranchProductBalanceSnapshotForMovement(connection As SqlConnection, transaction As SqlTransaction,
                                                                 productId As Integer, localWarehouseId As Integer?,
                                                                 localWarehouseName As String, barcode As String,
                                                                 movementDate As DateTime,
                                                                 Optional referenceNo As String = "") As Integer
        If connection Is Nothing OrElse productId <= 0 Then Return 0

        ' Uses the overload that takes the open connection and transaction, so the profile is read
        ' inside the caller's transaction.
        Dim syncProfile = BranchSyncHelper.GetSyncClientProfile(connection, transaction)
        If syncProfile Is Nothing OrElse Not syncProfile.IsSyncEnabled OrElse syncProfile.BranchWarehouseID <= 0 Then Return 0

        Dim target = ResolveMasterReplicationTarget(connection, transaction)
        If target Is Nothing OrElse target.WarehouseID <= 0 OrElse target.ServerAddress.Trim = "" Then Return 0

        ' The snapshot totals only movements for this warehouse and barcode, unlike the
        ' per-product total in QueueChangedBranchBalances.
        Dim snapshotRow = BuildMovementSnapshotRow(connection, transaction, productId, localWarehouseId, localWarehouseName, barcode, movementDate)
        If snapshotRow Is Nothing Then Return 0

        ' Example: branch 7, warehouse 3, product 42 and barcode ABC give the key 7|3|42|ABC,
        ' while the batch path for the same product uses 7|0|42| with an empty barcode, so the two
        ' paths never share or supersede each other's rows.
        Dim entityKey As String = BuildBranchProductBalanceEntityKey(syncProfile.BranchWarehouseID, snapshotRow.LocalWarehouseID, snapshotRow.ProductID, snapshotRow.Barcode)
        Dim payload As String = CreateBranchProductBalancePayload(
            syncProfile.BranchWarehouseID,
            syncProfile.BranchWarehouseName,
            snapshotRow.LocalWarehouseID,
            snapshotRow.LocalWarehouseName,
            snapshotRow.ProductID,
            snapshotRow.ProductCode,
            snapshotRow.ProductName,
            snapshotRow.Barcode,
            snapshotRow.Qty,
            snapshotRow.LastMovementDate)

        ' Plain QueueSyncOutbox rather than the superseding variant, so earlier pending rows for
        ' this key remain queued alongside the new one.
        Dim outboxId = BranchSyncHelper.QueueSyncOutbox(
            connection,
            transaction,
            BranchBalanceEntityType,
            entityKey,
            BranchBalanceOperationUpsert,
            payload,
            syncProfile.BranchWarehouseID,
            syncProfile.BranchWarehouseName,
            target.WarehouseID,
            target.WarehouseName,
            target.ServerAddress)

        If outboxId > 0 Then
            ' The change log entry is added only after a positive outbox ID; ChangedBy is left
            ' empty, so DbNullableText stores NULL, and the notes join AUTO: with the trimmed
            ' reference number.
            AddMasterChangeLogEntry(
                connection,
                transaction,
                BranchBalanceEntityType,
                entityKey,
                BranchBalanceOperationUpsert,
                payload,
                "Qty",
                "",
                "AUTO:" & If(referenceNo, "").Trim())
        End If

        Return outboxId
    End Function

    ''' <summary>
    ''' Returns False for blank JSON, JSON that fails to deserialize or a null result such as the
    ''' literal null; otherwise returns UpsertBranchProductBalance's result, whose database errors
    ''' propagate.
    ''' </summary>
    Public Function ApplyBranchProductBalancePayload(connectionString As String, payloadJson As String,
                                                     Optional changeSource As String = "SYNC",
                                                     Optional referenceNo As String = "",
                                                     Optional notes As String = "") As Boolean
        If String.IsNullOrWhiteSpace(payloadJson) Then Return False

        Dim payload As BranchProductBalancePayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of BranchProductBalancePayload)(payloadJson)
        Catch
            Return False
        End Try

        If payload Is Nothing Then Return False

        ' The balance log row is written for every source except SYNC, compared
        ' case-insensitively, so payloads applied from the outbox update the balance without
        ' adding history rows.
        Return UpsertBranchProductBalance(
            connectionString,
            payload.BranchWarehouseID,
            payload.BranchWarehouseName,
            payload.LocalWarehouseID,
            payload.LocalWarehouseName,
            payload.ProductID,
            payload.ProductCode,
            payload.ProductName,
            payload.Barcode,
            payload.Qty,
            payload.LastMovementDate,
            changeSource,
            referenceNo,
            notes,
            payload.SourceChangedAt,
            writeLog:=Not String.Equals(changeSource, "SYNC", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns False only for a non-positive branch or product ID or a failed schema step; a stale
    ''' payload that is skipped still returns True, and database errors are rethrown after rollback.
    ''' </summary>
    Public Function UpsertBranchProductBalance(connectionString As String, branchWarehouseId As Integer,
                                               branchWarehouseName As String, localWarehouseId As Integer,
                                               localWarehouseName As String, productId As Integer,
                                               productCode As String, productName As String, barcode As String,
                                               qty As Decimal,
                                               Optional lastMovementDate As DateTime? = Nothing,
                                               Optional changeSource As String = "SYNC",
                                               Optional referenceNo As String = "",
                                               Optional notes As String = "",
                                               Optional sourceChangedAt As DateTime? = Nothing,
                                               Optional writeLog As Boolean = True) As Boolean
        ' showErrors is False, so a schema failure here never raises a dialog.
        If branchWarehouseId <= 0 OrElse productId <= 0 Then Return False
        If Not EnsureBranchProductBalanceSchema(connectionString, False) Then Return False

        ' The barcode is trimmed but never turned into NULL, since it is part of the unique key
        ' and the NOT NULL column defaults to an empty string.
        Dim cleanBarcode As String = If(barcode, "").Trim()
        Dim cleanBranchName As String = If(branchWarehouseName, "").Trim()
        Dim cleanLocalName As String = If(localWarehouseName, "").Trim()
        Dim cleanProductCode As String = If(productCode, "").Trim()
        Dim cleanProductName As String = If(productName, "").Trim()

        Dim previousQty As Decimal = 0D
        Dim exists As Boolean = False

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using tx As SqlTransaction = connection.BeginTransaction()
                Try
                    Dim currentSourceChangedAt As DateTime? = Nothing

                    ' UPDLOCK with HOLDLOCK keeps the key range locked until commit, so two
                    ' concurrent upserts for the same key run one after the other; the second then
                    ' finds the row and updates it instead of inserting a duplicate that the
                    ' unique index would reject.
                    Using selectCmd As New SqlCommand("
SELECT TOP 1 Qty, SourceChangedAt
FROM dbo.BranchProductBalance WITH (UPDLOCK, HOLDLOCK)
WHERE BranchWarehouseID=@BranchWarehouseID
  AND LocalWarehouseID=@LocalWarehouseID
  AND ProductID=@ProductID
  AND Barcode=@Barcode", connection, tx)
                        selectCmd.Parameters.AddWithValue("@BranchWarehouseID", branchWarehouseId)
                        selectCmd.Parameters.AddWithValue("@LocalWarehouseID", Math.Max(localWarehouseId, 0))
                        selectCmd.Parameters.AddWithValue("@ProductID", productId)
                        selectCmd.Parameters.AddWithValue("@Barcode", cleanBarcode)

                        Using reader As SqlDataReader = selectCmd.ExecuteReader()
                            If reader.Read() Then
                                exists = True
                                previousQty = Convert.ToDecimal(reader("Qty"))
                                If reader("SourceChangedAt") IsNot DBNull.Value Then
                                    currentSourceChangedAt = Convert.ToDateTime(reader("SourceChangedAt"))
                                End If
                            End If
                        End Using
                    End Using

                    ' The skip needs both timestamps. Example: stored 10:05 and incoming 10:00
                    ' leave the row untouched; an equal time, or a missing time on either side,
                    ' applies the payload. The commit here only releases the locks taken by the
                    ' select.
                    If exists AndAlso sourceChangedAt.HasValue AndAlso currentSourceChangedAt.HasValue AndAlso currentSourceChangedAt.Value > sourceChangedAt.Value Then
                        tx.Commit()
                        Return True
                    End If

                    If exists Then
                        ' LastSourceChangeAt moves only when the quantity changes, while
                        ' LastSyncAt moves on every apply; an incoming NULL SourceChangedAt keeps
                        ' the stored one.
                        Using updateCmd As New SqlCommand("
UPDATE dbo.BranchProductBalance
SET BranchWarehouseName=@BranchWarehouseName,
    LocalWarehouseName=@LocalWarehouseName,
    ProductCode=@ProductCode,
    ProductName=@ProductName,
    Qty=@Qty,
    LastMovementDate=@LastMovementDate,
    LastSourceChangeAt=CASE WHEN @PreviousQty <> @Qty THEN GETDATE() ELSE LastSourceChangeAt END,
    SourceChangedAt=ISNULL(@SourceChangedAt, SourceChangedAt),
    LastSyncAt=GETDATE()
WHERE BranchWarehouseID=@BranchWarehouseID
  AND LocalWarehouseID=@LocalWarehouseID
  AND ProductID=@ProductID
  AND Barcode=@Barcode", connection, tx)
                            ' Names pass through DbNullableText, so blanks are stored as NULL and
                            ' longer values are cut to the column widths of the schema script.
                            updateCmd.Parameters.AddWithValue("@BranchWarehouseName", DbNullableText(cleanBranchName, 100))
                            updateCmd.Parameters.AddWithValue("@LocalWarehouseName", DbNullableText(cleanLocalName, 100))
                            updateCmd.Parameters.AddWithValue("@ProductCode", DbNullableText(cleanProductCode, 100))
                            updateCmd.Parameters.AddWithValue("@ProductName", DbNullableText(cleanProductName, 200))
                            updateCmd.Parameters.AddWithValue("@Qty", qty)
                            updateCmd.Parameters.AddWithValue("@LastMovementDate", If(lastMovementDate.HasValue, CType(lastMovementDate.Value, Object), DBNull.Value))
                            updateCmd.Parameters.AddWithValue("@PreviousQty", previousQty)
                            updateCmd.Parameters.AddWithValue("@SourceChangedAt", If(sourceChangedAt.HasValue, CType(sourceChangedAt.Value, Object), DBNull.Value))
                            updateCmd.Parameters.AddWithValue("@BranchWarehouseID", branchWarehouseId)
                            updateCmd.Parameters.AddWithValue("@LocalWarehouseID", Math.Max(localWarehouseId, 0))
                            updateCmd.Parameters.AddWithValue("@ProductID", productId)
                            updateCmd.Parameters.AddWithValue("@Barcode", cleanBarcode)
                            updateCmd.ExecuteNonQuery()
                        End Using
                    Else
                        ' A new row always stamps LastSourceChangeAt, because there was no
                        ' previous quantity to compare with.
                        Using insertCmd As New SqlCommand("
INSERT INTO dbo.BranchProductBalance
    (BranchWarehouseID, BranchWarehouseName, LocalWarehouseID, LocalWarehouseName, ProductID, ProductCode, ProductName, Barcode, Qty, LastMovementDate, LastSourceChangeAt, SourceChangedAt, LastSyncAt)
VALUES
    (@BranchWarehouseID, @BranchWarehouseName, @LocalWarehouseID, @LocalWarehouseName, @ProductID, @ProductCode, @ProductName, @Barcode, @Qty, @LastMovementDate, GETDATE(), @SourceChangedAt, GETDATE())", connection, tx)
                            insertCmd.Parameters.AddWithValue("@SourceChangedAt", If(sourceChangedAt.HasValue, CType(sourceChangedAt.Value, Object), DBNull.Value))
                            insertCmd.Parameters.AddWithValue("@BranchWarehouseID", branchWarehouseId)
                            insertCmd.Parameters.AddWithValue("@BranchWarehouseName", DbNullableText(cleanBranchName, 100))
                            insertCmd.Parameters.AddWithValue("@LocalWarehouseID", Math.Max(localWarehouseId, 0))
                            insertCmd.Parameters.AddWithValue("@LocalWarehouseName", DbNullableText(cleanLocalName, 100))
                            insertCmd.Parameters.AddWithValue("@ProductID", productId)
                            insertCmd.Parameters.AddWithValue("@ProductCode", DbNullableText(cleanProductCode, 100))
                            insertCmd.Parameters.AddWithValue("@ProductName", DbNullableText(cleanProductName, 200))
                            insertCmd.Parameters.AddWithValue("@Barcode", cleanBarcode)
                            insertCmd.Parameters.AddWithValue("@Qty", qty)
                            insertCmd.Parameters.AddWithValue("@LastMovementDate", If(lastMovementDate.HasValue, CType(lastMovementDate.Value, Object), DBNull.Value))
                            insertCmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' A log row is added for a new balance or a changed quantity; re-applying the
                    ' same quantity adds nothing. Example: previous 12 and new 9 log a delta of
                    ' -3, while a new row logs previous 0 and delta equal to the quantity.
                    If writeLog AndAlso (Not exists OrElse previousQty <> qty) Then
                        Using logCmd As New SqlCommand("
INSERT INTO dbo.BranchProductBalanceLog
    (BranchWarehouseID, BranchWarehouseName, LocalWarehouseID, LocalWarehouseName, ProductID, ProductCode, ProductName, Barcode, PreviousQty, NewQty, DeltaQty, ChangeSource, ReferenceNo, Notes, LastMovementDate)
VALUES
    (@BranchWarehouseID, @BranchWarehouseName, @LocalWarehouseID, @LocalWarehouseName, @ProductID, @ProductCode, @ProductName, @Barcode, @PreviousQty, @NewQty, @DeltaQty, @ChangeSource, @ReferenceNo, @Notes, @LastMovementDate)", connection, tx)
                            logCmd.Parameters.AddWithValue("@BranchWarehouseID", branchWarehouseId)
                            logCmd.Parameters.AddWithValue("@BranchWarehouseName", DbNullableText(cleanBranchName, 100))
                            logCmd.Parameters.AddWithValue("@LocalWarehouseID", Math.Max(localWarehouseId, 0))
                            logCmd.Parameters.AddWithValue("@LocalWarehouseName", DbNullableText(cleanLocalName, 100))
                            logCmd.Parameters.AddWithValue("@ProductID", productId)
                            logCmd.Parameters.AddWithValue("@ProductCode", DbNullableText(cleanProductCode, 100))
                            logCmd.Parameters.AddWithValue("@ProductName", DbNullableText(cleanProductName, 200))
                            logCmd.Parameters.AddWithValue("@Barcode", cleanBarcode)
                            logCmd.Parameters.AddWithValue("@PreviousQty", previousQty)
                            logCmd.Parameters.AddWithValue("@NewQty", qty)
                            logCmd.Parameters.AddWithValue("@DeltaQty", qty - previousQty)
                            logCmd.Parameters.AddWithValue("@ChangeSource", DbNullableText(changeSource, 30))
                            logCmd.Parameters.AddWithValue("@ReferenceNo", DbNullableText(referenceNo, 100))
                            logCmd.Parameters.AddWithValue("@Notes", DbNullableText(notes, 500))
                            logCmd.Parameters.AddWithValue("@LastMovementDate", If(lastMovementDate.HasValue, CType(lastMovementDate.Value, Object), DBNull.Value))
                            logCmd.ExecuteNonQuery()
                        End Using
                    End If

                    ' The balance row and its log row commit together.
                    tx.Commit()
                    Return True
                Catch
                    ' The rollback error, if any, is swallowed so the original exception is the
                    ' one rethrown.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 when the row is missing, the IDs are not positive or the schema can't be prepared,
    ''' which may show a message box; callers cannot tell these cases from a stored zero balance.
    ''' </summary>
    Public Function GetBranchProductBalance(connectionString As String, branchWarehouseId As Integer, localWarehouseId As Integer,
                                            productId As Integer, Optional barcode As String = "") As Decimal
        If branchWarehouseId <= 0 OrElse productId <= 0 OrElse Not EnsureBranchProductBalanceSchema(connectionString, True) Then Return 0D

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using cmd As New SqlCommand("
SELECT TOP 1 Qty
FROM dbo.BranchProductBalance
WHERE BranchWarehouseID=@BranchWarehouseID
  AND LocalWarehouseID=@LocalWarehouseID
  AND ProductID=@ProductID
  AND Barcode=@Barcode", connection)
                cmd.Parameters.AddWithValue("@BranchWarehouseID", branchWarehouseId)
                cmd.Parameters.AddWithValue("@LocalWarehouseID", Math.Max(localWarehouseId, 0))
                cmd.Parameters.AddWithValue("@ProductID", productId)
                ' The barcode is trimmed the same way as in UpsertBranchProductBalance, so lookups
                ' match what was stored.
                cmd.Parameters.AddWithValue("@Barcode", If(barcode, "").Trim())
                Dim value = cmd.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
                Return Convert.ToDecimal(value)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Joins the parts with a pipe, clamping the local warehouse to 0 and trimming the barcode; the
    ''' branch and product IDs are used as given. Example: branch 5, warehouse -1, product 10,
    ''' barcode " X " give 5|0|10|X.
    ''' </summary>
    Private Function BuildBranchProductBalanceEntityKey(branchWarehouseId As Integer, localWarehouseId As Integer, productId As Integer, barcode As String) As String
        Return branchWarehouseId.ToString() & "|" & Math.Max(localWarehouseId, 0).ToString() & "|" & productId.ToString() & "|" & If(barcode, "").Trim()
    End Function

    ''' <summary>
    ''' Returns Nothing only when the product ID is not in the Product table; the outer join still
    ''' yields a row with Qty 0 when no movement matches the warehouse and barcode filters.
    ''' </summary>
    Private Function BuildMovementSnapshotRow(connection As SqlConnection, transaction As SqlTransaction, productId As Integer,
                                              localWarehouseId As Integer?, localWarehouseName As String, barcode As String,
                                              movementDate As DateTime) As BranchProductBalanceSnapshotRow
        Dim row As BranchProductBalanceSnapshotRow = Nothing
        Dim cleanBarcode = If(barcode, "").Trim()
        Dim cleanLocalName = If(localWarehouseName, "").Trim()

        ' The warehouse name is looked up only when a positive ID comes with a blank name, so a
        ' caller-supplied name is kept as given.
        If localWarehouseId.HasValue AndAlso localWarehouseId.Value > 0 AndAlso cleanLocalName = "" Then
            cleanLocalName = GetWarehouseNameById(connection, transaction, localWarehouseId.Value)
        End If

        ' The barcode filter compares trimmed stock movement barcodes with the trimmed argument,
        ' and a missing warehouse ID turns the warehouse filter off, summing across all
        ' warehouses.
        Using cmd As New SqlCommand("
SELECT TOP 1
    p.PID AS ProductID,
    RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
    RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
    CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) AS Qty
FROM dbo.Product p
LEFT OUTER JOIN dbo.StockMovement sm
    ON sm.ProductID = p.PID
   AND (@LocalWarehouseID IS NULL OR sm.WarehouseID = @LocalWarehouseID)
   AND RTRIM(ISNULL(sm.Barcode, N'')) = @Barcode
WHERE p.PID=@ProductID
GROUP BY p.PID, RTRIM(ISNULL(p.ProductCode, N'')), RTRIM(ISNULL(p.ProductName, N''))", connection)
            ' SqlClient requires a command on a connection with a pending local transaction to
            ' carry that transaction, so it is attached whenever one is supplied.
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@LocalWarehouseID", If(localWarehouseId.HasValue AndAlso localWarehouseId.Value > 0, CType(localWarehouseId.Value, Object), DBNull.Value))
            cmd.Parameters.AddWithValue("@Barcode", cleanBarcode)
            cmd.Parameters.AddWithValue("@ProductID", productId)

            Using reader As SqlDataReader = cmd.ExecuteReader()
                If reader.Read() Then
                    ' LastMovementDate is the date the caller passes in, not the latest date in
                    ' StockMovement, and the local warehouse falls back to 0 when no positive ID
                    ' was given.
                    row = New BranchProductBalanceSnapshotRow() With {
                        .LocalWarehouseID = If(localWarehouseId.HasValue AndAlso localWarehouseId.Value > 0, localWarehouseId.Value, 0),
                        .LocalWarehouseName = cleanLocalName,
                        .ProductID = Convert.ToInt32(reader("ProductID")),
                        .ProductCode = reader("ProductCode").ToString().Trim(),
                        .ProductName = reader("ProductName").ToString().Trim(),
                        .Barcode = cleanBarcode,
                        .Qty = Convert.ToDecimal(reader("Qty")),
                        .LastMovementDate = movementDate
                    }
                End If
            End Using
        End Using

        Return row
    End Function

    ''' <summary>
    ''' Picks the external, active, replication-enabled warehouse to send balances to, skipping any
    ''' whose server matches the current connection. Returns Nothing when no row qualifies.
    ''' </summary>
    Friend Function ResolveMasterReplicationTarget(connection As SqlConnection, transaction As SqlTransaction) As ExternalWarehouseSyncTarget
        If connection Is Nothing Then Return Nothing

        ' An empty identity, from an unparseable connection string, excludes no row whose address
        ' normalizes to a non-empty value.
        Dim currentServer As String = NormalizeServerIdentityFromConnection(connection)
        Dim fallbackExternal As ExternalWarehouseSyncTarget = Nothing

        ' A NULL WarehouseKind counts as Main, and Main rows are sorted first, then by
        ' WarehouseID.
        Using cmd As New SqlCommand("
SELECT
    WarehouseID,
    ISNULL(WarehouseName, N'') AS WarehouseName,
    ISNULL(ServerAddress, N'') AS ServerAddress,
    ISNULL(WarehouseKind, @DefaultKind) AS WarehouseKind
FROM dbo.Warehouses
WHERE ISNULL(IsActive,1)=1
  AND ISNULL(IsReplicationEnabled,0)=1
  AND ISNULL(WarehouseScope, @Scope) = @Scope
  AND ISNULL(LTRIM(RTRIM(ServerAddress)), N'') <> N''
ORDER BY CASE WHEN ISNULL(WarehouseKind, @DefaultKind) = @MainKind THEN 0 ELSE 1 END, WarehouseID", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@Scope", "External")
            cmd.Parameters.AddWithValue("@DefaultKind", "Main")
            cmd.Parameters.AddWithValue("@MainKind", "Main")

            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dim serverAddress As String = reader("ServerAddress").ToString().Trim()
                    If serverAddress = "" Then Continue While

                    Dim target As New ExternalWarehouseSyncTarget() With {
                        .WarehouseID = Convert.ToInt32(reader("WarehouseID")),
                        .WarehouseName = reader("WarehouseName").ToString().Trim(),
                        .ServerAddress = serverAddress
                    }

                    ' Rows pointing back at this same server are skipped, so a branch never
                    ' targets itself.
                    If NormalizeServerIdentity(serverAddress) = currentServer Then
                        Continue While
                    End If

                    ' Because Main rows come first, the first row that isn't skipped is either a
                    ' Main row, which is returned at once, or the first non-Main row, which
                    ' becomes the result once the loop finds no Main row after it.
                    If fallbackExternal Is Nothing Then
                        fallbackExternal = target
                    End If

                    Dim warehouseKind As String = reader("WarehouseKind").ToString().Trim()
                    If String.Equals(warehouseKind, "Main", StringComparison.OrdinalIgnoreCase) Then
                        Return target
                    End If
                End While
            End Using
        End Using

        Return fallbackExternal
    End Function

    ''' <summary>
    ''' Returns an empty string for a non-positive ID, a missing connection or a missing warehouse
    ''' row, so callers can store the result without a null check.
    ''' </summary>
    Private Function GetWarehouseNameById(connection As SqlConnection, transaction As SqlTransaction, warehouseId As Integer) As String
        If connection Is Nothing OrElse warehouseId <= 0 Then Return ""

        Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(WarehouseName, N'')) FROM dbo.Warehouses WHERE WarehouseID=@WarehouseID", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            Dim result = cmd.ExecuteScalar()
            If result Is Nothing OrElse result Is DBNull.Value Then Return ""
            Return result.ToString().Trim()
        End Using
    End Function

    ''' <summary>
    ''' entityType and operationType are passed through Trim only; the other text fields go through
    ''' DbNullableText, so blanks become NULL and long values are cut to the given length, with -1
    ''' leaving the payload uncut.
    ''' </summary>
    Private Sub AddMasterChangeLogEntry(connection As SqlConnection, transaction As SqlTransaction, entityType As String,
                                        entityKey As String, operationType As String, payload As String,
                                        changedColumns As String, changedBy As String, notes As String)
        Using cmd As New SqlCommand("
INSERT INTO dbo.MasterChangeLog
    (EntityType, EntityKey, OperationType, ChangedColumns, ChangedBy, Notes, Payload)
VALUES
    (@EntityType, @EntityKey, @OperationType, @ChangedColumns, @ChangedBy, @Notes, @Payload)", connection)
            ' Attached for the same reason as the other commands: it must join the caller's
            ' pending transaction on this connection.
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@EntityType", entityType.Trim())
            cmd.Parameters.AddWithValue("@EntityKey", DbNullableText(entityKey, 100))
            cmd.Parameters.AddWithValue("@OperationType", operationType.Trim())
            cmd.Parameters.AddWithValue("@ChangedColumns", DbNullableText(changedColumns, 1000))
            cmd.Parameters.AddWithValue("@ChangedBy", DbNullableText(changedBy, 100))
            cmd.Parameters.AddWithValue("@Notes", DbNullableText(notes, 1000))
            cmd.Parameters.AddWithValue("@Payload", DbNullableText(payload, -1))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Trims, turns Nothing or blank into DBNull, and cuts to maxLength when that is positive.
    ''' Example: " abcdef " with length 3 becomes abc; a length of 0 or -1 keeps the whole trimmed
    ''' value.
    ''' </summary>
    Private Function DbNullableText(value As String, maxLength As Integer) As Object
        Dim cleanValue = If(value, "").Trim()
        If cleanValue = "" Then Return DBNull.Value
        If maxLength > 0 AndAlso cleanValue.Length > maxLength Then
            cleanValue = cleanValue.Substring(0, maxLength)
        End If
        Return cleanValue
    End Function

    ''' <summary>
    ''' Compares servers by the DataSource of the open connection; any parsing failure gives an
    ''' empty identity rather than an exception.
    ''' </summary>
    Private Function NormalizeServerIdentityFromConnection(connection As SqlConnection) As String
        If connection Is Nothing Then Return ""

        Try
            Dim builder As New SqlConnectionStringBuilder(connection.ConnectionString)
            Return NormalizeServerIdentity(builder.DataSource)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Strips a tcp: prefix, then anything after a forward slash, then anything after a comma, and
    ''' uppercases the rest. Example: tcp:x,1433 becomes X, so the same host matches with or without
    ''' a port or protocol prefix.
    ''' </summary>
    Private Function NormalizeServerIdentity(serverName As String) As String
        Dim clean As String = If(serverName, "").Trim()
        If clean = "" Then Return ""
        If clean.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then clean = clean.Substring(4).Trim()

        ' The slash is cut before the comma, so a value holding both keeps only the text before
        ' the slash.
        Dim slashIndex As Integer = clean.IndexOf("/"c)
        If slashIndex >= 0 Then clean = clean.Substring(0, slashIndex).Trim()

        Dim commaIndex As Integer = clean.IndexOf(","c)
        If commaIndex >= 0 Then clean = clean.Substring(0, commaIndex).Trim()

        Return clean.Trim().ToUpperInvariant()
    End Function
End Module
