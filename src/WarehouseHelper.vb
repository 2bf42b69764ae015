' Manages warehouse records in SQL Server for a WinForms program. It creates and migrates the
' Warehouses table and the store columns of related tables, caches the list of active internal
' warehouses, fills and reads warehouse combo boxes, resolves and saves the default warehouse for
' the purchase, sale and transfer roles, and soft-deletes warehouses that hold no stock.
' EnsureWarehouseSchema should run before any lookup, because the cached query expects the table
' and its flag columns to exist. Lookups go through GetInternalWarehousesTable, which serves
' copies of one cached DataTable keyed by connection string; schema setup, default saving and
' deletion each clear that cache so the next read reloads. The combo helpers expect bound items to
' be DataRowView rows with WarehouseID and WarehouseName columns.
Imports System.Data.SqlClient

Public Module WarehouseHelper
    ''' <summary>
    ''' T-SQL batch run by DeleteEmptyWarehouse inside a serializable transaction. The
    ''' UPDLOCK,HOLDLOCK hints keep the warehouse row and the movement rows read by the balance
    ''' check locked until commit, so nothing can change between the checks and the deactivation.
    ''' The checks run in order: a missing or inactive warehouse raises 50001, any nonzero balance
    ''' raises 50002, and a default role raises 50003. THROW ends the batch, so the UPDATE runs only
    ''' when every check passes. Deletion is soft: IsActive becomes 0 and the row stays.
    ''' </summary>
    Friend Const DeleteEmptyWarehouseSql As String = "
DECLARE @Name nvarchar(100), @Default bit;
SELECT @Name=WarehouseName,
       @Default=CASE WHEN IsDefaultPurchase=1 OR IsDefaultSale=1 OR IsDefaultTransfer=1 THEN 1 ELSE 0 END
FROM dbo.Warehouses WITH (UPDLOCK,HOLDLOCK)
WHERE WarehouseID=@WarehouseID AND IsActive=1;
IF @Name IS NULL
    THROW 50001,N'المخزن غير موجود أو تم حذفه بالفعل.',1;
IF EXISTS (
    SELECT ProductID, ExpiryDate
    FROM dbo.StockMovement WITH (UPDLOCK,HOLDLOCK)
    WHERE WarehouseID=@WarehouseID
       OR (ISNULL(WarehouseID,0)=0 AND WarehouseName=@Name)
    GROUP BY ProductID, ExpiryDate
    HAVING SUM(ISNULL(SignedQty,0))<>0
)
    THROW 50002,N'لا يمكن حذف المخزن لوجود أصناف لها رصيد موجب أو سالب. صفّر رصيد كل صنف وكل صلاحية أولًا من خلال التحويل أو التسوية.',1;
IF @Default=1
    THROW 50003,N'المخزن محدد كمخزن افتراضي. اختر مخزنًا بديلًا واحفظ الافتراضيات أولًا.',1;
UPDATE dbo.Warehouses SET IsActive=0
WHERE WarehouseID=@WarehouseID;
"

    ''' <summary>
    ''' Deactivates a warehouse only when every product and expiry pair recorded against it nets to
    ''' zero and it holds no default role. Balances are summed per ProductID and ExpiryDate.
    ''' Movements are counted by WarehouseID or, where WarehouseID is null or 0, by matching
    ''' WarehouseName. For example, +10 and -10 for one product and expiry pass, while +5 on one
    ''' expiry and -5 on another expiry of the same product leave two nonzero groups and block the
    ''' delete. Errors from the batch reach the caller as SqlException after rollback.
    ''' </summary>
    Public Sub DeleteEmptyWarehouse(connectionString As String, warehouseId As Integer)
        ' Rejects 0 and negative IDs before opening a connection; identity IDs start at 1.
        If warehouseId <= 0 Then
            Throw New ArgumentException("اختر المخزن المراد حذفه.")
        End If
        ' EnsureStockMovementSchema must succeed before the balance check runs against
        ' dbo.StockMovement; a False result refuses the deletion.
        If Not StockMovementHelper.EnsureStockMovementSchema(connectionString) Then
            Throw New InvalidOperationException("تعذر التحقق من أرصدة المخزن؛ لم يتم حذفه.")
        End If
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation, together with the lock hints in the batch, makes the checks
            ' and the update one atomic step.
            Using tx As SqlTransaction = cn.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Using cmd As New SqlCommand(DeleteEmptyWarehouseSql, cn, tx)
                        cmd.Parameters.Add("@WarehouseID", SqlDbType.Int).Value = warehouseId
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                Catch
                    ' A failing rollback is swallowed so that the rethrow carries the original
                    ' error from the batch or the commit.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
        ' Reached only after commit, because the Catch rethrows. Dropping the cache makes the next
        ' lookup omit the deactivated warehouse.
        InvalidateWarehouseLookupCache()
    End Sub

    ''' <summary>
    ''' Treats Nothing as empty and ignores surrounding spaces and letter case, so " Server=A " and
    ''' "server=a" count as the same connection.
    ''' </summary>
    Private Function IsSameConnectionString(leftValue As String, rightValue As String) As Boolean
        Return String.Equals((If(leftValue, "")).Trim(), (If(rightValue, "")).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Role names accepted by GetDefaultWarehouseColumnName and SelectDefaultWarehouseInCombo; each
    ''' maps to one IsDefault column of dbo.Warehouses.
    ''' </summary>
    Public Const WarehouseDefaultRolePurchase As String = "Purchase"
    Public Const WarehouseDefaultRoleSale As String = "Sale"
    Public Const WarehouseDefaultRoleTransfer As String = "Transfer"

    ''' <summary>
    ''' Scope values stored in WarehouseScope. Lookups treat a NULL scope as Internal, and schema
    ''' setup clears every default flag on External warehouses.
    ''' </summary>
    Public Const WarehouseScopeInternal As String = "Internal"
    Public Const WarehouseScopeExternal As String = "External"
    ''' <summary>
    ''' Kind values; schema setup fills a blank WarehouseKind with Main.
    ''' </summary>
    Public Const WarehouseKindMain As String = "Main"
    Public Const WarehouseKindSub As String = "Sub"
    Public Const WarehouseKindExpired As String = "Expired"
    Public Const WarehouseKindReturns As String = "Returns"
    ''' <summary>
    ''' Same name that schema setup seeds into an empty Warehouses table.
    ''' </summary>
    Public Const DefaultWarehouseName As String = "المخزن الرئيسي"
    ''' <summary>
    ''' Caption of the ID-0 row that the filter combo puts first; GetWarehouseFilterValue turns it
    ''' into an empty filter.
    ''' </summary>
    Public Const AllWarehousesText As String = "الكل"

    ''' <summary>
    ''' Fast-path memo of the last connection string whose schema setup succeeded, compared loosely
    ''' through IsSameConnectionString.
    ''' </summary>
    Private _warehouseSchemaReady As Boolean = False
    Private _warehouseSchemaConnectionString As String = ""
    ''' <summary>
    ''' Every connection string that completed schema setup, compared exactly; after its first
    ''' success, each database skips setup.
    ''' </summary>
    Private ReadOnly _warehouseSchemaReadySet As New HashSet(Of String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Guards both cache fields so the table and its connection string always change together.
    ''' </summary>
    Private ReadOnly _warehouseCacheSyncRoot As New Object()
    ''' <summary>
    ''' Holds one database's warehouses at a time; a lookup for a different connection string
    ''' reloads and replaces it.
    ''' </summary>
    Private _internalWarehousesCache As DataTable = Nothing
    Private _internalWarehousesCacheConnectionString As String = ""

    ''' <summary>
    ''' Called after any write that can change which warehouses are active, internal or default, so
    ''' stale rows are not served.
    ''' </summary>
    Public Sub InvalidateWarehouseLookupCache()
        SyncLock _warehouseCacheSyncRoot
            _internalWarehousesCache = Nothing
            _internalWarehousesCacheConnectionString = ""
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs schema setup first, because a successful setup clears the cache; loading afterwards
    ''' leaves it filled. A blank connection string or a failed setup leaves the cache untouched.
    ''' </summary>
    Public Sub WarmWarehouseLookupCache(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Return
        If Not EnsureWarehouseSchema(connectionString) Then Return
        GetInternalWarehousesTable(connectionString, False)
    End Sub

    ''' <summary>
    ''' Returns the active internal warehouses ordered by WarehouseID, with the three default flags
    ''' made non-null. Callers get a private copy, so binding or editing the result cannot alter the
    ''' cache. The database read happens outside the lock, so two concurrent misses may both query,
    ''' and the table stored last stays cached.
    ''' </summary>
    Private Function GetInternalWarehousesTable(connectionString As String, Optional forceRefresh As Boolean = False) As DataTable
        SyncLock _warehouseCacheSyncRoot
            If Not forceRefresh AndAlso _internalWarehousesCache IsNot Nothing AndAlso
               IsSameConnectionString(_internalWarehousesCacheConnectionString, connectionString) Then
                Return _internalWarehousesCache.Copy()
            End If
        End SyncLock

        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' ISNULL on WarehouseScope counts rows with a NULL scope as Internal. Inactive and
            ' External warehouses are excluded, so every default lookup below sees only active
            ' internal ones.
            Using cmd As New SqlCommand("SELECT WarehouseID, WarehouseName, ISNULL(IsDefaultPurchase,0) AS IsDefaultPurchase, ISNULL(IsDefaultSale,0) AS IsDefaultSale, ISNULL(IsDefaultTransfer,0) AS IsDefaultTransfer FROM dbo.Warehouses WHERE IsActive = 1 AND ISNULL(WarehouseScope, @WarehouseScope) = @WarehouseScope ORDER BY WarehouseID", cn)
                cmd.Parameters.AddWithValue("@WarehouseScope", WarehouseScopeInternal)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        SyncLock _warehouseCacheSyncRoot
            ' The cache keeps its own copy because dt itself is handed to the caller.
            _internalWarehousesCache = dt.Copy()
            _internalWarehousesCacheConnectionString = connectionString
        End SyncLock

        Return dt
    End Function

    ''' <summary>
    ''' Creates or upgrades dbo.Warehouses and the store columns of InvoiceInfo, Stock, SalesReturn
    ''' and PurchaseReturn. It then repairs data so each default role points to an active internal
    ''' warehouse when one exists. Each statement is guarded so it can be rerun, and each runs on
    ''' its own without a transaction: a failure keeps the earlier steps, and the next call starts
    ''' again from the top. After the first success for a connection string, calls return True
    ''' without touching the database.
    ''' </summary>
    Public Function EnsureWarehouseSchema(connectionString As String) As Boolean
        If _warehouseSchemaReady AndAlso IsSameConnectionString(_warehouseSchemaConnectionString, connectionString) Then
            Return True
        End If
        SyncLock _warehouseSchemaReadySet
            ' Nothing is looked up as an empty string, matching how IsSameConnectionString treats
            ' it.
            If _warehouseSchemaReadySet.Contains(If(connectionString, "")) Then Return True
        End SyncLock

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                Using cmd As New SqlCommand("", cn)

                    ' The unique index on WarehouseName backs the name-based matching used here,
                    ' such as GetWarehouseIdByName and the StoreName backfills below.
                    cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'Warehouses') " &
                                      "BEGIN " &
                                      "CREATE TABLE dbo.Warehouses (" &
                                      "  WarehouseID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
                                      "  WarehouseName NVARCHAR(100) NOT NULL," &
                                      "  WarehouseScope NVARCHAR(20) NOT NULL CONSTRAINT DF_Warehouses_WarehouseScope DEFAULT(N'Internal')," &
                                      "  WarehouseKind NVARCHAR(20) NOT NULL CONSTRAINT DF_Warehouses_WarehouseKind DEFAULT(N'Main')," &
                                      "  ServerAddress NVARCHAR(150) NULL," &
                                      "  IsReplicationEnabled BIT NOT NULL CONSTRAINT DF_Warehouses_IsReplicationEnabled DEFAULT(0)," &
                                      "  IsActive BIT NOT NULL CONSTRAINT DF_Warehouses_IsActive DEFAULT(1)," &
                                      "  IsDefaultPurchase BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultPurchase DEFAULT(0)," &
                                      "  IsDefaultSale BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultSale DEFAULT(0)," &
                                      "  IsDefaultTransfer BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultTransfer DEFAULT(0)," &
                                      "  CreatedAt DATETIME NOT NULL CONSTRAINT DF_Warehouses_CreatedAt DEFAULT(GETDATE())" &
                                      " ); " &
                                      "CREATE UNIQUE INDEX UX_Warehouses_WarehouseName ON dbo.Warehouses(WarehouseName); " &
                                      "END"
                    cmd.ExecuteNonQuery()

                    ' Each ALTER adds a column only when COL_LENGTH reports it absent. NOT NULL
                    ' columns come with a default constraint so existing rows receive a value when
                    ' the column is added.
                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'WarehouseScope') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD WarehouseScope NVARCHAR(20) NOT NULL CONSTRAINT DF_Warehouses_WarehouseScope_Legacy DEFAULT(N'Internal');"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'WarehouseKind') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD WarehouseKind NVARCHAR(20) NOT NULL CONSTRAINT DF_Warehouses_WarehouseKind_Legacy DEFAULT(N'Main');"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'ServerAddress') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD ServerAddress NVARCHAR(150) NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'IsReplicationEnabled') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD IsReplicationEnabled BIT NOT NULL CONSTRAINT DF_Warehouses_IsReplicationEnabled_Legacy DEFAULT(0);"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'IsDefaultPurchase') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD IsDefaultPurchase BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultPurchase_Legacy DEFAULT(0);"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'IsDefaultSale') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD IsDefaultSale BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultSale_Legacy DEFAULT(0);"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Warehouses', 'IsDefaultTransfer') IS NULL " &
                                      "ALTER TABLE dbo.Warehouses ADD IsDefaultTransfer BIT NOT NULL CONSTRAINT DF_Warehouses_IsDefaultTransfer_Legacy DEFAULT(0);"
                    cmd.ExecuteNonQuery()

                    ' Lock-related schema statements come from WarehouseLockHelper and run on the
                    ' same command and connection, in the order returned.
                    For Each sql As String In WarehouseLockHelper.GetWarehouseLockSchemaSql()
                        cmd.CommandText = sql
                        cmd.ExecuteNonQuery()
                    Next

                    ' Seeds one internal main warehouse holding all three default roles, but only
                    ' when the table has no rows at all, inactive ones included.
                    cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses) " &
                                      "BEGIN " &
                                      "INSERT INTO dbo.Warehouses (WarehouseName, WarehouseScope, WarehouseKind, IsReplicationEnabled, IsActive, IsDefaultPurchase, IsDefaultSale, IsDefaultTransfer) " &
                                      "VALUES (N'المخزن الرئيسي', N'Internal', N'Main', 0, 1, 1, 1, 1); " &
                                      "END"
                    cmd.ExecuteNonQuery()

                    ' StoreName and StoreID must exist on the four document tables before the
                    ' backfill updates below reference them.
                    cmd.CommandText = "IF COL_LENGTH('dbo.InvoiceInfo', 'StoreName') IS NULL " &
                                      "ALTER TABLE dbo.InvoiceInfo ADD StoreName NVARCHAR(100) NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Stock', 'StoreName') IS NULL " &
                                      "ALTER TABLE dbo.Stock ADD StoreName NVARCHAR(100) NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.InvoiceInfo', 'StoreID') IS NULL " &
                                      "ALTER TABLE dbo.InvoiceInfo ADD StoreID INT NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.Stock', 'StoreID') IS NULL " &
                                      "ALTER TABLE dbo.Stock ADD StoreID INT NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.SalesReturn', 'StoreID') IS NULL " &
                                      "ALTER TABLE dbo.SalesReturn ADD StoreID INT NULL;"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "IF COL_LENGTH('dbo.PurchaseReturn', 'StoreID') IS NULL " &
                                      "ALTER TABLE dbo.PurchaseReturn ADD StoreID INT NULL;"
                    cmd.ExecuteNonQuery()

                    ' Links invoices to warehouses by trimmed name. Rows with a blank StoreName
                    ' are skipped, and rows already pointing at the right ID are left alone. This
                    ' must run before the SalesReturn update, which copies the invoice's StoreID.
                    cmd.CommandText = "UPDATE I " &
                                      "SET I.StoreID = W.WarehouseID " &
                                      "FROM dbo.InvoiceInfo I " &
                                      "INNER JOIN dbo.Warehouses W ON RTRIM(ISNULL(I.StoreName,'')) = RTRIM(W.WarehouseName) " &
                                      "WHERE RTRIM(ISNULL(I.StoreName,'')) <> '' AND (I.StoreID IS NULL OR I.StoreID <> W.WarehouseID);"
                    cmd.ExecuteNonQuery()

                    ' Same name-to-ID backfill for Stock; it must precede the PurchaseReturn
                    ' update, which copies Stock.StoreID.
                    cmd.CommandText = "UPDATE S " &
                                      "SET S.StoreID = W.WarehouseID " &
                                      "FROM dbo.Stock S " &
                                      "INNER JOIN dbo.Warehouses W ON RTRIM(ISNULL(S.StoreName,'')) = RTRIM(W.WarehouseName) " &
                                      "WHERE RTRIM(ISNULL(S.StoreName,'')) <> '' AND (S.StoreID IS NULL OR S.StoreID <> W.WarehouseID);"
                    cmd.ExecuteNonQuery()

                    ' A sales return without a store takes the store of its invoice, matched by
                    ' Inv_ID = SalesID; returns that already have a StoreID are kept.
                    cmd.CommandText = "UPDATE SR " &
                                      "SET SR.StoreID = I.StoreID " &
                                      "FROM dbo.SalesReturn SR " &
                                      "INNER JOIN dbo.InvoiceInfo I ON I.Inv_ID = SR.SalesID " &
                                      "WHERE SR.StoreID IS NULL;"
                    cmd.ExecuteNonQuery()

                    ' A purchase return without a store inherits it from the Stock row whose ST_ID
                    ' equals PurchaseID.
                    cmd.CommandText = "UPDATE PR " &
                                      "SET PR.StoreID = S.StoreID " &
                                      "FROM dbo.PurchaseReturn PR " &
                                      "INNER JOIN dbo.Stock S ON S.ST_ID = PR.PurchaseID " &
                                      "WHERE PR.StoreID IS NULL;"
                    cmd.ExecuteNonQuery()

                    ' Derives only blank scopes: a warehouse with a server address or with
                    ' replication enabled becomes External, and any other becomes Internal. For
                    ' example, ServerAddress ' ' with replication 0 trims to empty and gives
                    ' Internal.
                    cmd.CommandText = "UPDATE dbo.Warehouses SET WarehouseScope = CASE " &
                                      "    WHEN ISNULL(LTRIM(RTRIM(ServerAddress)), '') <> '' OR ISNULL(IsReplicationEnabled,0) = 1 THEN N'External' " &
                                      "    ELSE N'Internal' END " &
                                      "WHERE ISNULL(LTRIM(RTRIM(WarehouseScope)), '') = '';"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "UPDATE dbo.Warehouses SET WarehouseKind = N'Main' WHERE ISNULL(LTRIM(RTRIM(WarehouseKind)), '') = '';"
                    cmd.ExecuteNonQuery()

                    cmd.CommandText = "UPDATE dbo.Warehouses SET IsReplicationEnabled = 0 WHERE IsReplicationEnabled IS NULL;"
                    cmd.ExecuteNonQuery()

                    ' Clearing External defaults comes before the role checks below. A role held
                    ' only by an External warehouse is then seen as unassigned and moves to an
                    ' internal one.
                    cmd.CommandText = "UPDATE dbo.Warehouses SET IsDefaultPurchase = 0, IsDefaultSale = 0, IsDefaultTransfer = 0 WHERE ISNULL(WarehouseScope, N'Internal') = N'External';"
                    cmd.ExecuteNonQuery()

                    ' If no active warehouse holds the purchase role, the active internal
                    ' warehouse with the lowest WarehouseID gets it; if there is none, nothing
                    ' changes. A flag left on an inactive warehouse stays but does not count as a
                    ' holder.
                    cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses WHERE IsDefaultPurchase = 1 AND IsActive = 1) " &
                                      "BEGIN " &
                                      "WITH FirstWarehouse AS (SELECT TOP 1 WarehouseID FROM dbo.Warehouses WHERE IsActive = 1 AND ISNULL(WarehouseScope, N'Internal') = N'Internal' ORDER BY WarehouseID) " &
                                      "UPDATE W SET IsDefaultPurchase = 1 FROM dbo.Warehouses W INNER JOIN FirstWarehouse F ON F.WarehouseID = W.WarehouseID; " &
                                      "END"
                    cmd.ExecuteNonQuery()

                    ' Same assignment rule for the sale role.
                    cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses WHERE IsDefaultSale = 1 AND IsActive = 1) " &
                                      "BEGIN " &
                                      "WITH FirstWarehouse AS (SELECT TOP 1 WarehouseID FROM dbo.Warehouses WHERE IsActive = 1 AND ISNULL(WarehouseScope, N'Internal') = N'Internal' ORDER BY WarehouseID) " &
                                      "UPDATE W SET IsDefaultSale = 1 FROM dbo.Warehouses W INNER JOIN FirstWarehouse F ON F.WarehouseID = W.WarehouseID; " &
                                      "END"
                    cmd.ExecuteNonQuery()

                    ' Same assignment rule for the transfer role.
                    cmd.CommandText = "IF NOT EXISTS (SELECT 1 FROM dbo.Warehouses WHERE IsDefaultTransfer = 1 AND IsActive = 1) " &
                                      "BEGIN " &
                                      "WITH FirstWarehouse AS (SELECT TOP 1 WarehouseID FROM dbo.Warehouses WHERE IsActive = 1 AND ISNULL(WarehouseScope, N'Internal') = N'Internal' ORDER BY WarehouseID) " &
                                      "UPDATE W SET IsDefaultTransfer = 1 FROM dbo.Warehouses W INNER JOIN FirstWarehouse F ON F.WarehouseID = W.WarehouseID; " &
                                      "END"
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' Marked ready only after every statement succeeds, so a partial run is repeated on
            ' the next call.
            _warehouseSchemaReady = True
            _warehouseSchemaConnectionString = connectionString
            SyncLock _warehouseSchemaReadySet
                _warehouseSchemaReadySet.Add(connectionString)
            End SyncLock
            ' Setup can change scopes and default flags, so any cached list is dropped.
            InvalidateWarehouseLookupCache()
            Return True
        Catch ex As Exception
            ' The error dialog appears only while a message loop is running; calls made before the
            ' UI starts, or without a loop, fail quietly with False.
            If Application.MessageLoop Then
                MessageBox.Show("تعذر تجهيز جدول المخازن." & vbCrLf & ex.Message, "المخازن", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Binds the cached internal warehouses to a combo and selects by ID, then by name. With
    ''' neither given, the first warehouse (lowest ID) is selected. A name that matches nothing
    ''' leaves the bound combo with no selection.
    ''' </summary>
    Public Sub LoadWarehousesIntoCombo(combo As ComboBox, connectionString As String, Optional selectedWarehouseName As String = "", Optional selectedWarehouseId As Integer? = Nothing, Optional forceRefresh As Boolean = False)
        If combo Is Nothing Then Exit Sub

        Dim dt As DataTable = GetInternalWarehousesTable(connectionString, forceRefresh)

        ' The data source is detached before Items is cleared, because Items cannot be changed
        ' while bound. Display and value members are set before rebinding, so items show names and
        ' SelectedValue yields IDs.
        combo.DataSource = Nothing
        combo.Items.Clear()
        combo.DisplayMember = "WarehouseName"
        combo.ValueMember = "WarehouseID"
        combo.DataSource = dt
        ' Clears the automatic first-row selection that binding makes, so the following selection
        ' call decides what is shown.
        combo.SelectedIndex = -1

        SelectWarehouseInCombo(combo, selectedWarehouseId, selectedWarehouseName)
    End Sub

    ''' <summary>
    ''' Builds a filter list with an ID-0 "all" row followed by the cached internal warehouses, then
    ''' selects by name. A blank or unmatched name selects the "all" row. For example, " store a "
    ''' selects a warehouse named "Store A", because names are trimmed and compared without regard
    ''' to case.
    ''' </summary>
    Public Sub LoadWarehousesIntoFilterCombo(combo As ComboBox, connectionString As String, Optional selectedWarehouseName As String = "")
        If combo Is Nothing Then Exit Sub

        Dim dt As New DataTable()
        dt.Columns.Add("WarehouseID", GetType(Integer))
        dt.Columns.Add("WarehouseName", GetType(String))
        dt.Rows.Add(0, AllWarehousesText)

        Dim internalWarehouses As DataTable = GetInternalWarehousesTable(connectionString, False)
        For Each dr As DataRow In internalWarehouses.Rows
            ' Val accepts the ID whatever its boxed type, then CInt narrows it to match the
            ' Integer column.
            dt.Rows.Add(CInt(Val(dr("WarehouseID"))), dr("WarehouseName").ToString())
        Next

        combo.DataSource = Nothing
        combo.Items.Clear()
        combo.DisplayMember = "WarehouseName"
        combo.ValueMember = "WarehouseID"
        combo.DataSource = dt

        If String.IsNullOrWhiteSpace(selectedWarehouseName) Then
            combo.SelectedValue = 0
        Else
            Dim selectedWarehouseId As Integer? = Nothing
            Dim targetName As String = selectedWarehouseName.Trim()
            For Each dr As DataRow In internalWarehouses.Rows
                If String.Equals(dr("WarehouseName").ToString().Trim(), targetName, StringComparison.OrdinalIgnoreCase) Then
                    selectedWarehouseId = CInt(Val(dr("WarehouseID")))
                    Exit For
                End If
            Next

            ' The SelectedIndex check covers an ID the bound list does not contain, falling back
            ' to the "all" row.
            combo.SelectedValue = If(selectedWarehouseId, 0)
            If combo.SelectedIndex < 0 Then
                combo.SelectedValue = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selects by trimmed, case-insensitive name. With a blank name the first item is chosen. On an
    ''' unbound combo, an unmatched name is written into Text, where GetSelectedWarehouseName can
    ''' read it back.
    ''' </summary>
    Public Sub SelectWarehouseInCombo(combo As ComboBox, warehouseName As String)
        If combo Is Nothing Then Exit Sub

        Dim targetName As String = If(String.IsNullOrWhiteSpace(warehouseName), "", warehouseName.Trim())
        Dim selectedIndex As Integer = FindWarehouseComboIndex(combo, Nothing, targetName)

        If selectedIndex >= 0 Then
            combo.SelectedIndex = selectedIndex
        ElseIf targetName = "" AndAlso combo.Items.Count > 0 Then
            combo.SelectedIndex = 0
        ElseIf combo.DataSource Is Nothing AndAlso targetName <> "" Then
            combo.Text = targetName
        End If
    End Sub

    ''' <summary>
    ''' Tries ID and name together first, then falls back to the name-only overload, which also
    ''' handles the blank-name and unbound cases.
    ''' </summary>
    Public Sub SelectWarehouseInCombo(combo As ComboBox, warehouseId As Integer?, warehouseName As String)
        If combo Is Nothing Then Exit Sub

        Dim selectedIndex As Integer = FindWarehouseComboIndex(combo, warehouseId, warehouseName)
        If selectedIndex >= 0 Then
            combo.SelectedIndex = selectedIndex
            Exit Sub
        End If

        SelectWarehouseInCombo(combo, warehouseName)
    End Sub

    ''' <summary>
    ''' Returns the first item matching either the positive ID or the name, so an earlier name match
    ''' is returned before a later ID match. IDs of 0 or below and blank names never match; -1 means
    ''' no match.
    ''' </summary>
    Private Function FindWarehouseComboIndex(combo As ComboBox, warehouseId As Integer?, warehouseName As String) As Integer
        If combo Is Nothing Then Return -1

        Dim targetName As String = If(String.IsNullOrWhiteSpace(warehouseName), "", warehouseName.Trim())
        For i As Integer = 0 To combo.Items.Count - 1
            Dim itemId As Integer = 0
            Dim itemName As String = ""
            ' Items that are not data rows and yield no name are skipped.
            If Not TryReadWarehouseComboItem(combo.Items(i), itemId, itemName) Then
                Continue For
            End If

            If warehouseId.HasValue AndAlso warehouseId.Value > 0 AndAlso itemId = warehouseId.Value Then
                Return i
            End If

            If targetName <> "" AndAlso String.Equals(itemName, targetName, StringComparison.OrdinalIgnoreCase) Then
                Return i
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Reads a combo item as an ID and a name. A data row always succeeds, leaving 0 or "" for a
    ''' missing column. Any other object is taken as a name by its trimmed ToString, with ID 0, so
    ''' such items can be matched only by name.
    ''' </summary>
    Private Function TryReadWarehouseComboItem(item As Object, ByRef warehouseId As Integer, ByRef warehouseName As String) As Boolean
        warehouseId = 0
        warehouseName = ""

        Dim rowView As DataRowView = TryCast(item, DataRowView)
        If rowView IsNot Nothing Then
            If rowView.Row.Table.Columns.Contains("WarehouseID") Then
                warehouseId = CInt(Val(rowView("WarehouseID")))
            End If
            If rowView.Row.Table.Columns.Contains("WarehouseName") Then
                warehouseName = rowView("WarehouseName").ToString().Trim()
            End If
            Return True
        End If

        If item Is Nothing Then Return False

        warehouseName = item.ToString().Trim()
        Return warehouseName <> ""
    End Function

    ''' <summary>
    ''' Falls back from the bound row's name to the combo's Text, then to SelectedValue, and returns
    ''' "" only when all of them are blank; the result is trimmed.
    ''' </summary>
    Public Function GetSelectedWarehouseName(combo As ComboBox) As String
        If combo Is Nothing Then Return ""

        Dim warehouseName As String = ""
        Dim rowView As DataRowView = TryCast(combo.SelectedItem, DataRowView)
        If rowView IsNot Nothing AndAlso rowView.Row.Table.Columns.Contains("WarehouseName") Then
            warehouseName = rowView("WarehouseName").ToString()
        End If

        If String.IsNullOrWhiteSpace(warehouseName) Then
            warehouseName = combo.Text
        End If

        If String.IsNullOrWhiteSpace(warehouseName) AndAlso combo.SelectedValue IsNot Nothing Then
            warehouseName = combo.SelectedValue.ToString()
        End If

        Return warehouseName.Trim()
    End Function

    ''' <summary>
    ''' Returns the warehouse name to filter on, or "" for no filter. On the "all" row,
    ''' GetSelectedWarehouseId gives Nothing because the row's ID is 0. The text then equals
    ''' AllWarehousesText and "" is returned; a text of "0" is treated the same way.
    ''' </summary>
    Public Function GetWarehouseFilterValue(combo As ComboBox) As String
        If combo Is Nothing Then Return ""

        Dim selectedWarehouseId As Integer? = GetSelectedWarehouseId(combo)
        If selectedWarehouseId.HasValue AndAlso selectedWarehouseId.Value <= 0 Then
            Return ""
        End If

        Dim filterValue As String = combo.Text.Trim()
        If filterValue = "" Then
            filterValue = GetSelectedWarehouseName(combo)
        End If

        If String.Equals(filterValue, AllWarehousesText, StringComparison.OrdinalIgnoreCase) Then
            Return ""
        End If

        If filterValue = "0" Then
            Return ""
        End If

        Return filterValue.Trim()
    End Function

    ''' <summary>
    ''' Returns a positive ID or Nothing; 0 and negative IDs, such as the filter combo's "all" row,
    ''' become Nothing. A bound row's WarehouseID is preferred, then a SelectedValue that parses as
    ''' a positive integer.
    ''' </summary>
    Public Function GetSelectedWarehouseId(combo As ComboBox) As Integer?
        If combo Is Nothing Then Return Nothing

        Dim selectedId As Integer = 0

        Dim rowView As DataRowView = TryCast(combo.SelectedItem, DataRowView)
        If rowView IsNot Nothing AndAlso rowView.Row.Table.Columns.Contains("WarehouseID") Then
            selectedId = CInt(Val(rowView("WarehouseID")))
            If selectedId > 0 Then Return selectedId
        End If

        ' A SelectedValue that is itself a row view is skipped; only scalar values are parsed.
        If combo.SelectedValue IsNot Nothing AndAlso Not TypeOf combo.SelectedValue Is DataRowView Then
            If Integer.TryParse(combo.SelectedValue.ToString().Trim(), selectedId) AndAlso selectedId > 0 Then
                Return selectedId
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up an ID by trimmed name on the caller's open connection, joining the caller's
    ''' transaction when one is given; ADO.NET requires that transaction when one is pending on the
    ''' connection. Inactive warehouses are found too. Nothing is returned for a missing connection,
    ''' a blank name or no match.
    ''' </summary>
    Public Function GetWarehouseIdByName(warehouseName As String, connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As Integer?
        If connection Is Nothing Then Return Nothing
        If String.IsNullOrWhiteSpace(warehouseName) Then Return Nothing

        Using cmd As New SqlCommand("SELECT TOP 1 WarehouseID FROM dbo.Warehouses WHERE WarehouseName=@WarehouseName", connection)
            If transaction IsNot Nothing Then
                cmd.Transaction = transaction
            End If
            cmd.Parameters.AddWithValue("@WarehouseName", warehouseName.Trim())

            Dim scalarValue = cmd.ExecuteScalar()
            If scalarValue Is Nothing OrElse scalarValue Is DBNull.Value Then
                Return Nothing
            End If

            Return CInt(scalarValue)
        End Using
    End Function

    ''' <summary>
    ''' Maps a role name to its flag column, ignoring case and surrounding spaces. Unknown roles
    ''' give "", which callers treat as no default; only the three fixed column names are ever
    ''' returned.
    ''' </summary>
    Private Function GetDefaultWarehouseColumnName(role As String) As String
        Select Case (If(role, "")).Trim().ToUpperInvariant()
            Case WarehouseDefaultRolePurchase.ToUpperInvariant()
                Return "IsDefaultPurchase"
            Case WarehouseDefaultRoleSale.ToUpperInvariant()
                Return "IsDefaultSale"
            Case WarehouseDefaultRoleTransfer.ToUpperInvariant()
                Return "IsDefaultTransfer"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Reads a default flag in whatever form it arrives: a Boolean as is, a number as nonzero, and
    ''' the text TRUE in any case. For example, "1" and "true" give True, while "0", "yes" and
    ''' DBNull give False.
    ''' </summary>
    Private Function IsWarehouseDefaultFlagEnabled(value As Object) As Boolean
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        Dim enabled As Integer
        If Integer.TryParse(value.ToString().Trim(), enabled) Then
            Return enabled <> 0
        End If

        Dim flagText As String = value.ToString().Trim()
        If flagText.Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the ID of the first cached warehouse, in WarehouseID order, whose flag for the role
    ''' is set. Since the cache holds only active internal warehouses, a flag on an inactive or
    ''' External warehouse yields Nothing.
    ''' </summary>
    Public Function GetDefaultWarehouseId(connectionString As String, role As String, Optional forceRefresh As Boolean = False) As Integer?
        Dim columnName As String = GetDefaultWarehouseColumnName(role)
        If columnName = "" Then Return Nothing

        Dim dt As DataTable = GetInternalWarehousesTable(connectionString, forceRefresh)
        If Not dt.Columns.Contains(columnName) Then Return Nothing

        For Each dr As DataRow In dt.Rows
            If IsWarehouseDefaultFlagEnabled(dr(columnName)) Then
                Return CInt(Val(dr("WarehouseID")))
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves the ID first, then finds its name in the cached list; returns "" when the role has
    ''' no default. With forceRefresh, the list is reloaded for each of the two reads.
    ''' </summary>
    Public Function GetDefaultWarehouseName(connectionString As String, role As String, Optional forceRefresh As Boolean = False) As String
        Dim defaultWarehouseId As Integer? = GetDefaultWarehouseId(connectionString, role, forceRefresh)
        If Not defaultWarehouseId.HasValue OrElse defaultWarehouseId.Value <= 0 Then Return ""

        Dim dt As DataTable = GetInternalWarehousesTable(connectionString, forceRefresh)
        For Each dr As DataRow In dt.Rows
            If CInt(Val(dr("WarehouseID"))) = defaultWarehouseId.Value Then
                Return dr("WarehouseName").ToString().Trim()
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Asks the active sales and purchase forms, then every open form of those two types, to
    ''' reselect their warehouse from the saved defaults. Forms without a warehouse combo are
    ''' skipped.
    ''' </summary>
    Public Sub RefreshOpenWarehouseSelections(connectionString As String)
        Dim salesForm As frmPOS = frmPOS.GetActiveSalesForm()
        If salesForm IsNot Nothing AndAlso salesForm.cmbstore IsNot Nothing Then
            salesForm.RefreshWarehouseSelectionFromDefaults()
        End If

        Dim purchaseForm As frmPurchaseEntry = PurchaseEntryManager.GetActivePurchaseEntry()
        If purchaseForm IsNot Nothing AndAlso purchaseForm.cmbstore IsNot Nothing Then
            purchaseForm.RefreshWarehouseSelectionFromDefaults()
        End If

        For Each openForm As Form In Application.OpenForms
            Dim openSalesForm As frmPOS = TryCast(openForm, frmPOS)
            If openSalesForm IsNot Nothing AndAlso openSalesForm.cmbstore IsNot Nothing Then
                openSalesForm.RefreshWarehouseSelectionFromDefaults()
                Continue For
            End If

            Dim openPurchaseForm As frmPurchaseEntry = TryCast(openForm, frmPurchaseEntry)
            If openPurchaseForm IsNot Nothing AndAlso openPurchaseForm.cmbstore IsNot Nothing Then
                openPurchaseForm.RefreshWarehouseSelectionFromDefaults()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The role must equal one of the three constants; anything else throws before any lookup. The
    ''' ID and the name are passed together so the combo can match by either.
    ''' </summary>
    Public Sub SelectDefaultWarehouseInCombo(combo As ComboBox, connectionString As String, defaultRole As String)
        If combo Is Nothing Then Exit Sub

        Dim defaultWarehouseId As Integer? = Nothing
        Dim defaultWarehouseName As String = ""

        Select Case defaultRole
            Case WarehouseDefaultRolePurchase, WarehouseDefaultRoleSale, WarehouseDefaultRoleTransfer
                defaultWarehouseId = GetDefaultWarehouseId(connectionString, defaultRole)
                defaultWarehouseName = GetDefaultWarehouseName(connectionString, defaultRole)
            Case Else
                Throw New ArgumentException("نوع المخزن الافتراضي غير معروف: " & defaultRole)
        End Select

        SelectWarehouseInCombo(combo, defaultWarehouseId, defaultWarehouseName)
    End Sub

    ''' <summary>
    ''' Rewrites all three role flags for every warehouse in one UPDATE, setting 1 only where a
    ''' row's ID equals the given one. Nothing becomes NULL, and WarehouseID = NULL is never true,
    ''' so that role is cleared on every row. For example, Purchase 3 and Sale Nothing leave only
    ''' row 3 with IsDefaultPurchase and no row with IsDefaultSale. The IDs are not checked against
    ''' active or internal rows.
    ''' </summary>
    Public Sub SaveDefaultWarehouseSelections(connectionString As String,
                                              defaultPurchaseWarehouseId As Integer?,
                                              defaultSaleWarehouseId As Integer?,
                                              defaultTransferWarehouseId As Integer?)
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using tx = cn.BeginTransaction()
                Try
                    Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET " &
                                                "IsDefaultPurchase = CASE WHEN WarehouseID = @PurchaseID THEN 1 ELSE 0 END, " &
                                                "IsDefaultSale = CASE WHEN WarehouseID = @SaleID THEN 1 ELSE 0 END, " &
                                                "IsDefaultTransfer = CASE WHEN WarehouseID = @TransferID THEN 1 ELSE 0 END;", cn, tx)
                        cmd.Parameters.Add("@PurchaseID", SqlDbType.Int).Value = If(defaultPurchaseWarehouseId.HasValue, CObj(defaultPurchaseWarehouseId.Value), DBNull.Value)
                        cmd.Parameters.Add("@SaleID", SqlDbType.Int).Value = If(defaultSaleWarehouseId.HasValue, CObj(defaultSaleWarehouseId.Value), DBNull.Value)
                        cmd.Parameters.Add("@TransferID", SqlDbType.Int).Value = If(defaultTransferWarehouseId.HasValue, CObj(defaultTransferWarehouseId.Value), DBNull.Value)
                        cmd.ExecuteNonQuery()
                    End Using
                    tx.Commit()
                    ' The cache is cleared only after commit, so a rolled-back save leaves it in
                    ' place.
                    InvalidateWarehouseLookupCache()
                Catch
                    tx.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sets one role column on every row, clearing it everywhere except on the given warehouse. The
    ''' column name is bracket-quoted with any ] doubled. Nothing, 0 or a negative ID is sent as
    ''' NULL, which clears the role on every row.
    ''' </summary>
    Private Sub SaveSingleDefaultWarehouse(connection As SqlConnection, transaction As SqlTransaction, columnName As String, warehouseId As Integer?)
        Using cmd As New SqlCommand("UPDATE dbo.Warehouses SET [" & If(columnName, "").Replace("]", "]]") & "] = CASE WHEN WarehouseID = @WarehouseID AND @WarehouseID IS NOT NULL THEN 1 ELSE 0 END;", connection, transaction)
            cmd.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, CObj(warehouseId.Value), DBNull.Value))
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Module
