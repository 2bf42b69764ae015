' Maintains the location layout stored in dbo.Warehouses. It adds the location columns once per
' connection string and picks a head office. It points every warehouse at a location and derives
' each row's scope and replication flag relative to the database's own location. It also stores
' the head office server address and exchanges single warehouse records as JSON between head
' office and replicas. Schema setup must come before any method that reads the new columns.
' RecomputeLocalWarehouseRoles runs after layout changes, and the warehouse lookup cache is
' invalidated once rows change.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Public Module WarehouseLocationHelper

    Public Const WarehouseMasterEntityType As String = "WarehouseMaster"

    ''' <summary>
    ''' Records the connection strings whose columns were already ensured in this process.
    ''' Comparison is ordinal, so strings that differ only in case are checked again. That is
    ''' harmless because the DDL is guarded.
    ''' </summary>
    Private ReadOnly _schemaReady As New HashSet(Of String)(StringComparer.Ordinal)

    Public Sub EnsureWarehouseLocationSchema(connectionString As String)
        ' The lock is released before the DDL runs, so two callers may both run it. The COL_LENGTH
        ' guards make a repeat run add nothing.
        SyncLock _schemaReady
            If _schemaReady.Contains(connectionString) Then Return
        End SyncLock

        ' The base table must exist before columns can be added to it.
        WarehouseHelper.EnsureWarehouseSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("
IF COL_LENGTH('dbo.Warehouses', 'LocationWarehouseID') IS NULL ALTER TABLE dbo.Warehouses ADD LocationWarehouseID INT NULL;
IF COL_LENGTH('dbo.Warehouses', 'IsHeadOffice') IS NULL ALTER TABLE dbo.Warehouses ADD IsHeadOffice BIT NOT NULL CONSTRAINT DF_Warehouses_IsHeadOffice DEFAULT(0);", cn)
                ' IsHeadOffice is NOT NULL with default 0, so existing rows start as
                ' non-head-office.
                cmd.ExecuteNonQuery()
            End Using
        End Using

        SyncLock _schemaReady
            ' A string is marked ready only after the DDL succeeds, so an exception leaves it to
            ' be retried on the next call.
            _schemaReady.Add(connectionString)
        End SyncLock
    End Sub

    Public Sub EnsureWarehouseLocations(connectionString As String)
        EnsureWarehouseLocationSchema(connectionString)

        ' An external branch database takes its own location from the sync profile and skips the
        ' head office bootstrap below.
        Dim isExternalLocalDb = BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString)
        Dim localLocationId As Integer = 0
        If isExternalLocalDb Then
            localLocationId = BranchSyncHelper.GetSyncClientProfile(connectionString).BranchWarehouseID
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            If Not isExternalLocalDb Then
                ' Head office bootstrap. Say active internal warehouses 1, 2 and 4 exist and none
                ' is head office: 1 becomes head office and its own location, internal rows with
                ' NULL location get 1, and External rows with NULL become their own location. With
                ' no eligible row, @Hq is NULL and internal rows stay NULL.
                Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses WHERE IsHeadOffice = 1)
    UPDATE dbo.Warehouses SET IsHeadOffice = 1
    WHERE WarehouseID = (SELECT MIN(WarehouseID) FROM dbo.Warehouses
                         WHERE ISNULL(IsActive,1) = 1 AND ISNULL(WarehouseScope, @Internal) = @Internal);
DECLARE @Hq INT = (SELECT MIN(WarehouseID) FROM dbo.Warehouses WHERE IsHeadOffice = 1);
UPDATE dbo.Warehouses SET LocationWarehouseID = WarehouseID WHERE WarehouseID = @Hq AND ISNULL(LocationWarehouseID, 0) <> WarehouseID;
UPDATE dbo.Warehouses SET LocationWarehouseID = @Hq
WHERE LocationWarehouseID IS NULL AND ISNULL(WarehouseScope, @Internal) = @Internal AND @Hq IS NOT NULL;
UPDATE dbo.Warehouses SET LocationWarehouseID = WarehouseID
WHERE LocationWarehouseID IS NULL AND WarehouseScope = @External;", cn)
                    cmd.Parameters.AddWithValue("@Internal", "Internal")
                    cmd.Parameters.AddWithValue("@External", "External")
                    cmd.ExecuteNonQuery()
                End Using
            End If

            ' A branch uses its profile warehouse; otherwise the head office ID is used. A result
            ' of 0 skips the role recompute.
            Dim selfLocationId = localLocationId
            If Not isExternalLocalDb Then
                Using cmd As New SqlCommand("SELECT ISNULL(MIN(WarehouseID), 0) FROM dbo.Warehouses WHERE IsHeadOffice = 1", cn)
                    selfLocationId = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End If
            If selfLocationId > 0 Then
                RecomputeLocalWarehouseRoles(cn, Nothing, selfLocationId, Not isExternalLocalDb)
            End If
        End Using
    End Sub

    Friend Sub RecomputeLocalWarehouseRoles(cn As SqlConnection, tr As SqlTransaction, selfLocationId As Integer, isHq As Boolean)
        Using cmd As New SqlCommand("
UPDATE w SET
    WarehouseScope = x.Scope,
    IsReplicationEnabled = x.Repl
FROM dbo.Warehouses w
CROSS APPLY (SELECT
    CASE WHEN ISNULL(w.LocationWarehouseID, w.WarehouseID) = @Self THEN @Internal ELSE @External END AS Scope,
    CAST(CASE WHEN ISNULL(w.LocationWarehouseID, w.WarehouseID) <> @Self
               AND ISNULL(w.LocationWarehouseID, w.WarehouseID) = w.WarehouseID
               AND (@IsHq = 1 OR w.IsHeadOffice = 1) THEN 1 ELSE 0 END AS BIT) AS Repl) x
WHERE ISNULL(w.WarehouseScope, N'') <> x.Scope OR ISNULL(w.IsReplicationEnabled, 0) <> x.Repl;", cn, tr)
            cmd.Parameters.AddWithValue("@Self", selfLocationId)
            cmd.Parameters.AddWithValue("@IsHq", If(isHq, 1, 0))
            cmd.Parameters.AddWithValue("@Internal", "Internal")
            cmd.Parameters.AddWithValue("@External", "External")
            ' The cache is cleared only when some row actually changed.
            If cmd.ExecuteNonQuery() > 0 Then
                WarehouseHelper.InvalidateWarehouseLookupCache()
            End If
        End Using
    End Sub

    Public Sub SetHeadOfficeServerAddress(connectionString As String, serverAddress As String)
        ' Runs first so a head office row exists to receive the address.
        EnsureWarehouseLocations(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET ServerAddress = @Server WHERE IsHeadOffice = 1 AND ISNULL(ServerAddress, N'') <> ISNULL(@Server, N'')", cn)
                ' A blank address is stored as NULL. The ISNULL comparison skips rows that already
                ' hold the same value.
                cmd.Parameters.AddWithValue("@Server", If(String.IsNullOrWhiteSpace(serverAddress), CType(DBNull.Value, Object), serverAddress.Trim()))
                cmd.ExecuteNonQuery()
            End Using
        End Using
        WarehouseHelper.InvalidateWarehouseLookupCache()
    End Sub

    Public Function GetHeadOfficeServerAddress(connectionString As String) As String
        ' Only the schema is ensured here. If no row is flagged head office, ExecuteScalar returns
        ' Nothing and Convert.ToString turns that into "".
        EnsureWarehouseLocationSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(ServerAddress, N'') FROM dbo.Warehouses WHERE IsHeadOffice = 1 ORDER BY WarehouseID", cn)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns "" for an unknown ID. A NULL IsActive becomes True, and a NULL location becomes the
    ''' warehouse's own ID.
    ''' </summary>
    Public Function CreateWarehouseMasterPayload(connectionString As String, warehouseId As Integer) As String
        EnsureWarehouseLocationSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT WarehouseID, ISNULL(WarehouseName, N''), ISNULL(IsActive, 1), ISNULL(WarehouseKind, N''), ISNULL(LocationWarehouseID, WarehouseID), IsHeadOffice, ISNULL(ServerAddress, N'') FROM dbo.Warehouses WHERE WarehouseID = @ID", cn)
                cmd.Parameters.AddWithValue("@ID", warehouseId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return ""
                    Return JsonConvert.SerializeObject(New WarehouseMasterPayload() With {
                        .WarehouseID = rd.GetInt32(0),
                        .WarehouseName = rd.GetString(1).Trim(),
                        .IsActive = rd.GetBoolean(2),
                        .WarehouseKind = rd.GetString(3).Trim(),
                        .LocationWarehouseID = rd.GetInt32(4),
                        .IsHeadOffice = rd.GetBoolean(5),
                        .ServerAddress = rd.GetString(6).Trim()})
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Unreadable JSON or a non-positive ID returns False before the database is touched.
    ''' </summary>
    Public Function ApplyWarehouseMasterPayload(connectionString As String, payloadJson As String, operationType As String) As Boolean
        Dim payload As WarehouseMasterPayload = Nothing
        Try
            payload = JsonConvert.DeserializeObject(Of WarehouseMasterPayload)(payloadJson)
        Catch
            payload = Nothing
        End Try

        If payload Is Nothing OrElse payload.WarehouseID <= 0 Then
            Return False
        End If

        EnsureWarehouseLocationSchema(connectionString)

        ' Master bootstrap: on a location (internal OR external branch DB)
        ' already connected to its HQ, the HQ master -> local replica direction
        ' wins. An HQ/standalone DB must not accept incoming writes here.
        Dim profile = BranchSyncHelper.GetSyncClientProfile(connectionString)
        ' Only a database with sync enabled and a branch warehouse accepts the record. Any other
        ' database returns True without writing anything.
        Dim isReplica = profile IsNot Nothing AndAlso profile.IsSyncEnabled AndAlso profile.BranchWarehouseID > 0
        If Not isReplica Then
            Return True
        End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Rename propagation, upsert and role recompute commit together. An exception before
            ' Commit disposes the transaction uncommitted.
            Using tr = cn.BeginTransaction()
                ' DELETE only deactivates the row. An unknown ID changes nothing.
                If String.Equals(If(operationType, "").Trim(), "DELETE", StringComparison.OrdinalIgnoreCase) Then
                    Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET IsActive = 0 WHERE WarehouseID = @ID", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", payload.WarehouseID)
                        cmd.ExecuteNonQuery()
                    End Using
                Else
                    ' Rename mid-stream: carry the old name over to the rows that store it.
                    Using cmd As New SqlCommand("
DECLARE @Old NVARCHAR(100) = (SELECT WarehouseName FROM dbo.Warehouses WHERE WarehouseID = @ID);
IF @Old IS NOT NULL AND @Old <> @Name
BEGIN
    IF COL_LENGTH('dbo.InvoiceInfo', 'StoreName') IS NOT NULL EXEC sp_executesql N'UPDATE dbo.InvoiceInfo SET StoreName = @N WHERE StoreName = @O', N'@N NVARCHAR(100), @O NVARCHAR(100)', @Name, @Old;
    IF COL_LENGTH('dbo.Stock', 'StoreName') IS NOT NULL EXEC sp_executesql N'UPDATE dbo.Stock SET StoreName = @N WHERE StoreName = @O', N'@N NVARCHAR(100), @O NVARCHAR(100)', @Name, @Old;
END", cn, tr)
                        ' Must run before the upsert, because it reads the old name from the row.
                        ' sp_executesql keeps the batch compilable where a StoreName column is
                        ' absent. For example, "Main" renamed to "Central" rewrites StoreName
                        ' "Main" to "Central".
                        cmd.Parameters.AddWithValue("@ID", payload.WarehouseID)
                        cmd.Parameters.AddWithValue("@Name", If(payload.WarehouseName, "").Trim())
                        cmd.ExecuteNonQuery()
                    End Using
                    ' An existing row is overwritten. Otherwise the row is inserted under the
                    ' sender's ID via IDENTITY_INSERT, starting as External with no defaults and
                    ' replication off. The recompute below then sets its real scope.
                    Using cmd As New SqlCommand("
IF EXISTS (SELECT 1 FROM dbo.Warehouses WHERE WarehouseID = @ID)
    UPDATE dbo.Warehouses SET WarehouseName = @Name, IsActive = @Active, WarehouseKind = @Kind,
        LocationWarehouseID = @Loc, IsHeadOffice = @Hq, ServerAddress = @Server
    WHERE WarehouseID = @ID;
ELSE
BEGIN
    SET IDENTITY_INSERT dbo.Warehouses ON;
    INSERT INTO dbo.Warehouses (WarehouseID, WarehouseName, IsActive, CreatedAt, IsDefaultPurchase, IsDefaultSale, IsDefaultTransfer,
        WarehouseScope, WarehouseKind, ServerAddress, IsReplicationEnabled, LocationWarehouseID, IsHeadOffice)
    VALUES (@ID, @Name, @Active, GETDATE(), 0, 0, 0, @External, @Kind, @Server, 0, @Loc, @Hq);
    SET IDENTITY_INSERT dbo.Warehouses OFF;
END", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", payload.WarehouseID)
                        cmd.Parameters.AddWithValue("@Name", If(payload.WarehouseName, "").Trim())
                        cmd.Parameters.AddWithValue("@Active", payload.IsActive)
                        ' A blank kind becomes "Main", a non-positive location becomes the
                        ' warehouse's own ID, and a blank server becomes NULL.
                        cmd.Parameters.AddWithValue("@Kind", If(String.IsNullOrWhiteSpace(payload.WarehouseKind), "Main", payload.WarehouseKind.Trim()))
                        cmd.Parameters.AddWithValue("@Loc", If(payload.LocationWarehouseID > 0, payload.LocationWarehouseID, payload.WarehouseID))
                        cmd.Parameters.AddWithValue("@Hq", payload.IsHeadOffice)
                        cmd.Parameters.AddWithValue("@Server", If(String.IsNullOrWhiteSpace(payload.ServerAddress), CType(DBNull.Value, Object), payload.ServerAddress.Trim()))
                        cmd.Parameters.AddWithValue("@External", "External")
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                ' Roles are recomputed with the branch warehouse as self and isHq False, inside
                ' the same transaction.
                RecomputeLocalWarehouseRoles(cn, tr, profile.BranchWarehouseID, False)
                tr.Commit()
            End Using
        End Using
        ' The cache is cleared after commit for both deletes and upserts.
        WarehouseHelper.InvalidateWarehouseLookupCache()

        Return True
    End Function

End Module
