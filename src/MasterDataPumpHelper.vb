' Keeps a queue of changed master-data keys on the HQ database and turns it into outbox rows for
' external branches. EnsureMasterDataPump decides whether the database is HQ. On HQ it creates
' dbo.MasterSyncDirty and one AFTER trigger per table in TriggerSpecs; each trigger merges the
' keys of really changed rows into the queue. Elsewhere it drops those triggers and empties the
' queue. QueueChangedMasterData reads the oldest markers, builds JSON through BuildPayload and the
' per-entity helpers, stages one copy per target, and deletes each marker it handled.
' MarkAllMasterDataForResend stamps every master row so the next drain reships it.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Master Data Distribution pump (HQ -> branches).
''' 1) DB triggers on every master table stamp a dirty queue (deployed by EnsureMasterDataPump).
''' 2) QueueChangedMasterData drains the queue into superseding master outbox rows
'''    (BranchProductBalanceHelper.QueueSupersedingOutbox) - the pump only BUILDS payloads, it never sends.
''' 3) On an external branch the triggers are dropped and the queue is cleared.
''' </summary>
Public Module MasterDataPumpHelper

    ''' <summary>
    ''' Values stored in MasterSyncDirty.EntityType. They must match the third column of
    ''' TriggerSpecs and the literals in the MERGE statements, because BuildPayload dispatches on
    ''' them.
    ''' </summary>
    Private Const DirtyProduct As String = "Product"
    Private Const DirtyCustomer As String = "Customer"
    Private Const DirtySupplier As String = "Supplier"
    Private Const DirtyEmployee As String = "Employee"
    Private Const DirtyWarehouse As String = "Warehouse"
    Private Const DirtyRole As String = "SecurityRole"
    Private Const DirtyLogin As String = "UserLogin"
    Private Const DirtyCurrency As String = "Currency"
    Private Const DirtyCodna As String = "CodnaAccess"
    ''' <summary>
    ''' Cap on markers read per QueueChangedMasterData call. Remaining markers wait for later calls,
    ''' oldest first.
    ''' </summary>
    Private Const MaxRowsPerCycle As Integer = 200

    ' table -> (primary key column, entity type) for the change-stamping triggers
    Private ReadOnly TriggerSpecs(,) As String = {
        {"Product", "PID", "Product"},
        {"ProductBarcode", "ProductID", "Product"},
        {"Customer", "ID", "Customer"},
        {"CustomerAddress", "CustomerDbID", "Customer"},
        {"Supplier", "ID", "Supplier"},
        {"Employee", "EmployeeID", "Employee"},
        {"Warehouses", "WarehouseID", "Warehouse"},
        {"SecurityRole", "RoleID", "SecurityRole"},
        {"Registration", "ID", "UserLogin"},
        {"Currency", "CurrencyID", "Currency"},
        {"CurrencySettings", "ID", "Currency"},
        {"FenvizoCatalogAccess", "Id", "CodnaAccess"}
    }

    ''' <summary>
    ''' Cached result of the last EnsureMasterDataPump run: the connection string and its HQ
    ''' decision. Reads and writes happen under _readyLock.
    ''' </summary>
    Private _readyIsHq As Boolean
    Private ReadOnly _readyLock As New Object()
    ''' <summary>
    ''' Starts empty, so the first call always deploys or tears down.
    ''' </summary>
    Private _readyConnection As String = ""

    ''' <summary>
    ''' Returns whether the database is HQ. DDL runs again only when the connection string or the HQ
    ''' decision differs from the cached pair. The cache is written after the Using block, so a
    ''' failing statement leaves it unchanged and the next call retries.
    ''' </summary>
    Public Function EnsureMasterDataPump(connectionString As String) As Boolean
        ' False for an external branch, and also false when no branch sync warehouse is
        ' configured.
        Dim isHq As Boolean = Not BranchSyncHelper.IsCurrentDatabaseExternalBranch(connectionString) AndAlso
                              BranchSyncHelper.HasConfiguredBranchSyncWarehouse(connectionString)
        SyncLock _readyLock
            ' Compares text ordinally, so the same database reached through a differently written
            ' connection string runs the DDL again.
            If String.Equals(_readyConnection, connectionString, StringComparison.Ordinal) AndAlso _readyIsHq = isHq Then
                Return isHq
            End If

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            If isHq Then
                ' The primary key allows one marker per entity. Triggers refresh ChangedAt on an
                ' existing marker instead of adding a second one.
                Exec(cn, "IF OBJECT_ID(N'dbo.MasterSyncDirty', N'U') IS NULL
CREATE TABLE dbo.MasterSyncDirty
(
    EntityType NVARCHAR(20) NOT NULL,
    EntityKey INT NOT NULL,
    ChangedAt DATETIME2(3) NOT NULL,
    CONSTRAINT PK_MasterSyncDirty PRIMARY KEY (EntityType, EntityKey)
);")
                ' the FenvizoCatalogAccess table must exist before its trigger can be created
                Exec(cn, "IF OBJECT_ID('dbo.FenvizoCatalogAccess','U') IS NULL CREATE TABLE dbo.FenvizoCatalogAccess (Id INT NOT NULL PRIMARY KEY CHECK(Id=1),DatabaseId VARCHAR(36) NOT NULL,ApiKey NVARCHAR(250) NOT NULL);")
                ' Each row holds table, key column and dirty type. Several tables feed one type: a
                ' ProductBarcode change marks the Product whose PID equals its ProductID.
                For i As Integer = 0 To TriggerSpecs.GetLength(0) - 1
                    CreateTrigger(cn, TriggerSpecs(i, 0), TriggerSpecs(i, 1), TriggerSpecs(i, 2))
                Next
                ' seed: stamp the Codna entity dirty whenever the access row exists
                Exec(cn, "IF EXISTS (SELECT 1 FROM dbo.FenvizoCatalogAccess WHERE Id = 1)
MERGE dbo.MasterSyncDirty WITH (HOLDLOCK) AS t
USING (SELECT N'CodnaAccess' AS EntityType, 1 AS EntityKey) s ON t.EntityType = s.EntityType AND t.EntityKey = s.EntityKey
WHEN MATCHED THEN UPDATE SET ChangedAt = SYSDATETIME()
WHEN NOT MATCHED THEN INSERT (EntityType, EntityKey, ChangedAt) VALUES (s.EntityType, s.EntityKey, SYSDATETIME());")
            Else
                ' branch db: drop the triggers and clear the queue
                For i As Integer = 0 To TriggerSpecs.GetLength(0) - 1
                    ' Uses the same TriggerName as the create path, so the names match. The IF
                    ' guard makes repeated teardown harmless.
                    Exec(cn, "IF OBJECT_ID(N'dbo." & TriggerName(TriggerSpecs(i, 0)) & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerName(TriggerSpecs(i, 0)) & ";")
                Next
                ' The table stays but is emptied. QueueChangedMasterData returns 0 on a non-HQ
                ' database, so stale markers would otherwise sit there.
                Exec(cn, "IF OBJECT_ID(N'dbo.MasterSyncDirty', N'U') IS NOT NULL DELETE FROM dbo.MasterSyncDirty;")
            End If
        End Using

            ' Reached only after every DDL statement has succeeded.
            _readyConnection = connectionString
            _readyIsHq = isHq
        End SyncLock
        Return isHq
    End Function

    Private Function TriggerName(tableName As String) As String
        ' Both the create and drop paths build names here, so they stay in agreement.
        Return "TR_" & tableName & "_MasterSync_v1"
    End Function

    ''' <summary>
    ''' Silently does nothing when the table or its key column is absent, which lets TriggerSpecs
    ''' list optional tables.
    ''' </summary>
    Private Sub CreateTrigger(cn As SqlConnection, tableName As String, keyColumn As String, entityType As String)
        Dim trg As String = TriggerName(tableName)
        Using chk As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo." & tableName & "', N'U') IS NULL OR COL_LENGTH(N'dbo." & tableName & "', N'" & keyColumn & "') IS NULL THEN 0 ELSE 1 END", cn)
            If Convert.ToInt32(chk.ExecuteScalar()) = 0 Then Return
        End Using

        ' value columns = every non-computed, non-blob column
        Dim cols As New List(Of String)
        ' Computed columns are left out. text, ntext and image cannot be referenced from inserted
        ' or deleted in an AFTER trigger. xml, spatial, hierarchyid and sql_variant cannot be
        ' compared by EXCEPT. timestamp changes on every update.
        Using qc As New SqlCommand("SELECT c.name FROM sys.columns c JOIN sys.types t ON t.user_type_id = c.user_type_id
WHERE c.object_id = OBJECT_ID(N'dbo." & tableName & "') AND c.is_computed = 0
  AND t.name NOT IN (N'image', N'text', N'ntext', N'xml', N'timestamp', N'geography', N'geometry', N'hierarchyid', N'sql_variant')
ORDER BY c.column_id", cn)
            Using r As SqlDataReader = qc.ExecuteReader()
                While r.Read()
                    ' Doubling ] escapes the name for the bracket quoting used below.
                    cols.Add(r.GetString(0).Replace("]", "]]"))
                End While
            End Using
        End Using
        ' For columns PID and Name this gives "i.[PID], i.[Name]" and "d.[PID], d.[Name]".
        Dim inserted As String = String.Join(", ", cols.ConvertAll(Function(c As String) "i.[" & c & "]"))
        Dim deleted As String = String.Join(", ", cols.ConvertAll(Function(c As String) "d.[" & c & "]"))
        Dim keyRef As String = "[" & keyColumn & "]"

        ' Dropping first lets a rerun rebuild the body from the current column list.
        Exec(cn, "IF OBJECT_ID(N'dbo." & trg & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & trg & ";")
        ' Keys come from inserts (no matching deleted row), updates where EXCEPT finds any
        ' differing column (EXCEPT treats NULLs as equal), and deletes (no matching inserted row).
        ' Setting Name to 'A' on a row already holding 'A' stamps nothing, while changing it to
        ' 'B' stamps (Product, PID). A key change shows up as the old key deleted and the new key
        ' inserted, so both keys are marked.
        Exec(cn, "CREATE TRIGGER dbo." & trg & " ON dbo." & tableName & " AFTER INSERT, UPDATE, DELETE AS
BEGIN
    SET NOCOUNT ON;
    MERGE dbo.MasterSyncDirty WITH (HOLDLOCK) AS t
    USING (SELECT DISTINCT CAST(x.K AS INT) AS EntityKey FROM (
               SELECT i." & keyRef & " AS K FROM inserted i LEFT JOIN deleted d ON d." & keyRef & " = i." & keyRef & "
               WHERE d." & keyRef & " IS NULL OR EXISTS (SELECT " & inserted & " EXCEPT SELECT " & deleted & ")
               UNION ALL
               SELECT d." & keyRef & " FROM deleted d LEFT JOIN inserted i ON i." & keyRef & " = d." & keyRef & " WHERE i." & keyRef & " IS NULL
           ) x WHERE x.K IS NOT NULL) s
    ON t.EntityType = N'" & entityType & "' AND t.EntityKey = s.EntityKey
    WHEN MATCHED THEN UPDATE SET ChangedAt = SYSDATETIME()
    WHEN NOT MATCHED THEN INSERT (EntityType, EntityKey, ChangedAt) VALUES (N'" & entityType & "', s.EntityKey, SYSDATETIME());
END")
    End Sub

    ''' <summary>
    ''' Drain the dirty queue: rebuild FULL payloads and stage them as superseding master
    ''' outbox rows for every external replication target. Runs only on HQ.
    ''' </summary>
    Public Function QueueChangedMasterData(connectionString As String) As Integer
        ' Also deploys or refreshes the triggers on the way. A non-HQ database returns 0 without
        ' reading the queue.
        If Not EnsureMasterDataPump(connectionString) Then Return 0
        ' every configured external branch is a target
        Dim targets As List(Of ExternalWarehouseSyncTarget) =
            BranchSyncHelper.GetExternalReplicationTargets(connectionString)
        ' With no targets the queue is left intact, so markers build up until a target is
        ' configured.
        If targets.Count = 0 Then Return 0

        Dim rows As New List(Of Tuple(Of String, Integer, DateTime))
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Oldest first. All rows are read into memory so the reader is closed before the same
            ' connection runs the outbox and delete commands.
            Using cmd As New SqlCommand("SELECT TOP (@Max) EntityType, EntityKey, ChangedAt FROM dbo.MasterSyncDirty ORDER BY ChangedAt", cn)
                cmd.Parameters.AddWithValue("@Max", MaxRowsPerCycle)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        rows.Add(Tuple.Create(rd.GetString(0), rd.GetInt32(1), rd.GetDateTime(2)))
                    End While
                End Using
            End Using

            For Each row In rows
                Dim entityType As String = ""
                ' Defaults. BuildPayload sets entityType and may switch operation to DELETE.
                Dim operation As String = "UPSERT"
                Dim payload As String = BuildPayload(connectionString, row.Item1, row.Item2, entityType, operation)
                ' An empty payload stages nothing, but the marker is still deleted below.
                ' UserLogin always yields empty because it re-stamps Employee markers instead.
                If payload <> "" Then
                    ' one staged copy per configured target's server. Currency is never warehouse-scoped.
                    Dim rowId As String = If(row.Item1 = DirtyCurrency, "0", row.Item2.ToString())
                    For Each target As ExternalWarehouseSyncTarget In targets
                        ' One call per target with the same payload. An exception here escapes
                        ' before the delete below, so the marker stays queued and is retried on a
                        ' later call.
                        BranchProductBalanceHelper.QueueSupersedingOutbox(cn, Nothing, entityType, rowId,
                            operation, payload, 0, "MASTER", target.WarehouseID, target.WarehouseName, target.ServerAddress)
                    Next
                End If
                ' dequeue exactly the marker we processed
                Using del As New SqlCommand("DELETE FROM dbo.MasterSyncDirty WHERE EntityType=@T AND EntityKey=@K AND ChangedAt=@At", cn)
                    del.Parameters.AddWithValue("@T", row.Item1)
                    del.Parameters.AddWithValue("@K", row.Item2)
                    ' Typed as DateTime2 so the value compares exactly with the DATETIME2(3)
                    ' column. AddWithValue would send a DateTime parameter, whose coarser
                    ' precision can miss the match.
                    del.Parameters.Add("@At", SqlDbType.DateTime2).Value = row.Item3
                    del.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' Counts every marker read, including those that staged nothing.
        Return rows.Count
    End Function

    ''' <summary>
    ''' Full resend: stamp every live master row dirty so the normal drain re-stages it.
    ''' </summary>
    Public Function MarkAllMasterDataForResend(connectionString As String) As Integer
        If Not EnsureMasterDataPump(connectionString) Then Return 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' One key per live row. Currency always uses key 0, and the access entity uses key 1
            ' only when its row exists. Existing markers get a new ChangedAt, so a drain already
            ' in progress leaves them in place and ships them again.
            Using cmd As New SqlCommand("
MERGE dbo.MasterSyncDirty WITH (HOLDLOCK) AS t
USING (
    SELECT N'Product' AS EntityType, CAST(PID AS INT) AS EntityKey FROM dbo.Product
    UNION ALL SELECT N'Customer', CAST(ID AS INT) FROM dbo.Customer
    UNION ALL SELECT N'Supplier', CAST(ID AS INT) FROM dbo.Supplier
    UNION ALL SELECT N'Employee', CAST(EmployeeID AS INT) FROM dbo.Employee
    UNION ALL SELECT N'Warehouse', CAST(WarehouseID AS INT) FROM dbo.Warehouses
    UNION ALL SELECT N'SecurityRole', CAST(RoleID AS INT) FROM dbo.SecurityRole
    UNION ALL SELECT N'Currency', 0 WHERE OBJECT_ID(N'dbo.Currency', N'U') IS NOT NULL
    UNION ALL SELECT N'CodnaAccess', 1 WHERE OBJECT_ID(N'dbo.FenvizoCatalogAccess', N'U') IS NOT NULL AND EXISTS (SELECT 1 FROM dbo.FenvizoCatalogAccess WHERE Id = 1)
) s ON t.EntityType = s.EntityType AND t.EntityKey = s.EntityKey
WHEN MATCHED THEN UPDATE SET ChangedAt = SYSDATETIME()
WHEN NOT MATCHED THEN INSERT (EntityType, EntityKey, ChangedAt) VALUES (s.EntityType, s.EntityKey, SYSDATETIME());", cn)
                ' Zero removes the timeout, since this touches every master row.
                cmd.CommandTimeout = 0
                ' Rows affected by the MERGE: markers inserted plus markers refreshed.
                Return cmd.ExecuteNonQuery()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns "" when nothing should be staged. An unrecognised dirty type falls through the
    ''' Select with an empty payload, so it returns "" and leaves entityType unset.
    ''' </summary>
    Private Function BuildPayload(connectionString As String, dirtyType As String, key As Integer, ByRef entityType As String, ByRef operation As String) As String
        Dim payload As String = ""
        Select Case dirtyType
            Case DirtyProduct
                entityType = "ProductMaster"
                payload = ProductMasterSyncHelper.CreateProductMasterSyncPayload(connectionString, key)
                ' An empty helper result is treated as a removed product. Key 42 becomes a DELETE
                ' with payload {"PID":42}.
                If payload = "" Then
                    operation = "DELETE"
                    Return "{""PID"":" & key.ToString() & "}"
                End If
                ' product + every barcode
                Dim productObj As JObject = JObject.Parse(payload)
                ' OpeningStock is forced to 0 in every shipped product payload.
                productObj("OpeningStock") = 0D
                ' Replaces any Barcodes value from the helper with the trimmed, non-blank codes
                ' from ProductBarcode.
                productObj("Barcodes") = New JArray(LoadProductBarcodes(connectionString, key).ToArray())
                Return productObj.ToString(Formatting.None)
            Case DirtyCustomer
                entityType = "CustomerMaster"
                payload = CustomerMasterSyncHelper.CreateCustomerMasterSyncPayload(connectionString, key)
            Case DirtySupplier
                entityType = "SupplierMaster"
                payload = SupplierMasterSyncHelper.CreateSupplierMasterSyncPayload(connectionString, key)
            Case DirtyEmployee
                entityType = "EmployeeMaster"
                payload = EmployeeMasterSyncHelper.CreateEmployeeMasterSyncPayload(connectionString, key)
            Case DirtyWarehouse
                entityType = "WarehouseMaster"
                payload = WarehouseLocationHelper.CreateWarehouseMasterPayload(connectionString, key)
                ' Same removal handling as products: key 5 becomes a DELETE with payload
                ' {"WarehouseID":5}.
                If payload = "" Then
                    operation = "DELETE"
                    Return "{""WarehouseID"":" & key.ToString() & "}"
                End If
                Return payload
            Case DirtyRole
                ' Returns directly, skipping the OpeningBalance step at the end. An empty result
                ' stages nothing, but the marker is still dequeued.
                entityType = DirtyRole
                Return EmployeeMasterSyncHelper.CreateSecurityRoleSyncPayload(connectionString, key)
            Case DirtyCurrency
                ' global currency settings: one full-settings payload
                entityType = "CurrencySet"
                ' collapse any other dirty Currency rows to this one row
                Using clearCn As New SqlConnection(connectionString)
                    clearCn.Open()
                    Using clear As New SqlCommand("DELETE FROM dbo.MasterSyncDirty WHERE EntityType = N'Currency' AND EntityKey <> @K", clearCn)
                        clear.Parameters.AddWithValue("@K", key)
                        clear.ExecuteNonQuery()
                    End Using
                End Using
                ' The key is ignored: the payload always holds the full currency settings.
                Return CurrencyHelper.CreateCurrencySyncPayload(connectionString)
            Case DirtyCodna
                entityType = "FenvizoCatalogAccess"
                ' The key is ignored. TriggerSpecs and the resend stamp only key 1, matching the
                ' single allowed row.
                Return FenvizoCatalogAccess.CreateSyncPayload(connectionString)
            ' Stamps Employee markers for employees whose RegistrationID equals the key, or whose
            ' RegistrationID is not positive and whose trimmed ProgramUserID equals the trimmed
            ' UserID of that Registration row. For example, registration 7 with UserID ' bob '
            ' marks an employee with RegistrationID 0 and ProgramUserID 'bob'. Those markers carry
            ' a new ChangedAt and are drained on a later call.
            Case DirtyLogin
                ' translate the Registration change into dirty Employee rows
                Using cn As New SqlConnection(connectionString)
                    cn.Open()
                    Using cmd As New SqlCommand("
MERGE dbo.MasterSyncDirty WITH (HOLDLOCK) AS t
USING (SELECT DISTINCT CAST(e.EmployeeID AS INT) AS EntityKey FROM dbo.Employee e
       WHERE e.RegistrationID = @K
          OR (ISNULL(e.RegistrationID,0) <= 0 AND LTRIM(RTRIM(ISNULL(e.ProgramUserID,N''))) <> N''
              AND LTRIM(RTRIM(e.ProgramUserID)) = (SELECT LTRIM(RTRIM(UserID)) FROM dbo.Registration WHERE ID = @K))) s
ON t.EntityType = N'Employee' AND t.EntityKey = s.EntityKey
WHEN MATCHED THEN UPDATE SET ChangedAt = SYSDATETIME()
WHEN NOT MATCHED THEN INSERT (EntityType, EntityKey, ChangedAt) VALUES (N'Employee', s.EntityKey, SYSDATETIME());", cn)
                        cmd.Parameters.AddWithValue("@K", key)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                Return ""
        End Select

        ' Only the customer, supplier and employee cases reach this point.
        If payload = "" Then Return ""
        Dim jo As JObject = JObject.Parse(payload)
        ' Only existing OpeningBalance properties are zeroed; none is added.
        If jo.Property("OpeningBalance") IsNot Nothing Then jo("OpeningBalance") = 0D
        Return jo.ToString(Formatting.None)
    End Function

    Private Function LoadProductBarcodes(connectionString As String, productId As Integer) As List(Of String)
        Dim codes As New List(Of String)()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' When the table is absent no result set comes back, so the list stays empty. Codes
            ' are trimmed, blanks are skipped, and order follows ID.
            Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.ProductBarcode', N'U') IS NOT NULL SELECT LTRIM(RTRIM(Barcode)) FROM dbo.ProductBarcode WHERE ProductID=@P AND LTRIM(RTRIM(ISNULL(Barcode,N''))) <> N'' ORDER BY ID", cn)
                cmd.Parameters.AddWithValue("@P", productId)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        codes.Add(rd.GetString(0))
                    End While
                End Using
            End Using
        End Using
        Return codes
    End Function

    ''' <summary>
    ''' Full-set replacement of a product's extra barcodes inside an open transaction.
    ''' No-op when the table is absent.
    ''' </summary>
    Friend Sub ApplyProductBarcodes(cn As SqlConnection, tr As SqlTransaction, productId As Integer, barcodes As List(Of String))
        ' Nothing leaves existing barcodes untouched, while an empty list deletes them all.
        If barcodes Is Nothing Then Return
        Using tc As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.ProductBarcode', N'U') IS NULL THEN 0 ELSE 1 END", cn, tr)
            If Convert.ToInt32(tc.ExecuteScalar()) = 0 Then Return
        End Using
        ' dedupe (case-sensitive, trimmed)
        Dim clean As New List(Of String)()
        For Each code As String In barcodes
            Dim trimmed As String = If(code, "").Trim()
            If trimmed <> "" AndAlso Not clean.Contains(trimmed) Then clean.Add(trimmed)
        Next
        ' Clears this product's codes before inserting the new set, all inside the caller's
        ' transaction.
        Using del As New SqlCommand("DELETE FROM dbo.ProductBarcode WHERE ProductID=@P", cn, tr)
            del.Parameters.AddWithValue("@P", productId)
            del.ExecuteNonQuery()
        End Using
        For Each code As String In clean
            ' Removes the code from any product before inserting it, so after these statements
            ' each listed code belongs only to this product.
            Using ins As New SqlCommand("DELETE FROM dbo.ProductBarcode WHERE Barcode=@B; INSERT INTO dbo.ProductBarcode(ProductID, Barcode, CreatedAt) VALUES (@P, @B, GETDATE());", cn, tr)
                ins.Parameters.AddWithValue("@P", productId)
                ins.Parameters.AddWithValue("@B", code)
                ins.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Private Sub Exec(cn As SqlConnection, sql As String)
        Using cmd As New SqlCommand(sql, cn)
            ' Fixed 120-second limit for the DDL and queue statements sent through here.
            cmd.CommandTimeout = 120
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
