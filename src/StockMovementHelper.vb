''' <summary>
''' Records stock as signed rows in dbo.StockMovement and reads balances by summing SignedQty per
''' product, optionally narrowed to one warehouse and one expiry month. Every write ends in
''' SaveStockMovement, either directly or through ApplyStockChange and SaveOrReplaceOpeningBalance;
''' it checks expiry tracking and sale stock before inserting, and for movement types 5 and 6 it
''' also writes an AccountingStockValue row. Balance reads can be answered from per-thread caches
''' while a scope from BeginStockReadScope is open; the caches are dropped when the outermost scope
''' is disposed or InvalidateStockReadCache runs. The schema-ensure functions create or upgrade
''' tables and record success in SchemaReadyCache. A group of routines carries balances from the
''' older Temp_Stock table into opening-balance movements. Methods that take an optional connection
''' or transaction reuse it; otherwise they open their own connection and close it.
''' </summary>
Public Module StockMovementHelper

    ''' <summary>
    ''' ReferenceNo stamped on rows inserted by the Temp_Stock migration. The issue loader's SQL
    ''' compares against the same text as a literal, so the constant and that literal must change
    ''' together.
    ''' </summary>
    Private Const LegacyTempStockMigrationReferenceNo As String = "LEGACY-TEMP-STOCK"
    ''' <summary>
    ''' ReferenceNo on reconciliation rows. Every reconciliation path skips a product that already
    ''' has an OpeningBalance movement with this ReferenceNo, so these routines give each product at
    ''' most one such correction.
    ''' </summary>
    Private Const LegacyTempStockReconciliationReferenceNo As String = "LEGACY-TEMP-STOCK-RECON"
    ''' <summary>
    ''' Written to AdjustmentReason on reconciliation rows, and by the constant below on migration
    ''' rows, so the two kinds can be told apart in the table.
    ''' </summary>
    Private Const LegacyTempStockReconciliationReason As String = "Legacy Temp_Stock opening balance reconciliation"
    Private Const LegacyTempStockMigrationReason As String = "رصيد افتتاحي محول من Temp_Stock"

    ''' <summary>
    ''' Values stored in StockMovement.MovementType. SQL in this module hardcodes 1 for Sale, 5 for
    ''' Adjustment and 6 for OpeningBalance, so renumbering breaks the sale reversal and the
    ''' valuation insert. GetSignedQty makes Sale, PurchaseReturn, TransferFromWarehouse and
    ''' BranchTransferOut negative and all other types positive.
    ''' </summary>
    Public Enum StockMovementType
        Sale = 1
        SalesReturn = 2
        Purchase = 3
        PurchaseReturn = 4
        Adjustment = 5
        OpeningBalance = 6
        TransferFromWarehouse = 7
        TransferToWarehouse = 8
        ' حركة تسوية الصنف المباع بدون رصيد
        SaleWithoutStockSettlement = 9
        BranchTransferOut = 10
        BranchTransferIn = 11
        BranchTransferReturnBack = 12
    End Enum

    ''' <summary>
    ''' Caller-facing kinds accepted by ApplyStockChange. ResolveMovementType maps Purchase, Sale,
    ''' the returns, OpeningBalance and the transfers to their own movement types; every settlement,
    ''' inventory and write-off kind is stored as Adjustment, with its sign set in ApplyStockChange.
    ''' TransferIn maps to TransferToWarehouse and TransferOut maps to TransferFromWarehouse.
    ''' </summary>
    Public Enum UnifiedStockChangeType
        Purchase = 1
        Sale = 2
        PurchaseReturn = 3
        SalesReturn = 4
        OpeningBalance = 5
        TransferIn = 6
        TransferOut = 7
        StockSettlementIncrease = 8
        StockSettlementDecrease = 9
        InventoryIncrease = 10
        InventoryDecrease = 11
        ExpiredWriteOff = 12
        ' Names some callers use for the kinds above; they share their values.
        AdjustmentSurplus = StockSettlementIncrease
        AdjustmentIn = StockSettlementIncrease
        AdjustmentDeficit = StockSettlementDecrease
        BatchUsed = StockSettlementDecrease
        SalesDecrease = Sale
        PosSoldFromTransferPurchase = Sale
        PurchaseReturnDecrease = PurchaseReturn
    End Enum

    ''' <summary>
    ''' Handle returned by BeginStockReadScope. Disposing it lowers the thread's depth counter, and
    ''' the caches are released only when the count reaches zero. _done makes a second Dispose of
    ''' the same handle do nothing, so disposing twice cannot pull the count below the number of
    ''' open scopes.
    ''' </summary>
    Private NotInheritable Class StockReadScope
        Implements IDisposable

        Private _done As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            If _done Then Return
            _done = True
            _stockReadScopeDepth -= 1
            ' Clamping keeps the depth from going negative. With two nested scopes, the inner
            ' Dispose leaves depth 1 and keeps the caches; the outer Dispose takes it to 0 and
            ' drops both dictionaries.
            If _stockReadScopeDepth <= 0 Then
                _stockReadScopeDepth = 0
                _stockReadCache = Nothing
                _scopeValueCache = Nothing
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Reports only the current thread's state, because the depth field is ThreadStatic.
    ''' </summary>
    Public ReadOnly Property IsStockReadScopeOpen As Boolean
        Get
            Return _stockReadScopeDepth > 0
        End Get
    End Property

    ''' <summary>
    ''' Meant for a Using block, and scopes may nest. Only the counter changes here; the cache
    ''' dictionaries are created lazily on the first cached read.
    ''' </summary>
    Public Function BeginStockReadScope() As IDisposable
        _stockReadScopeDepth += 1
        Return New StockReadScope()
    End Function

    ''' <summary>
    ''' Shared by all threads, unlike the scope fields, so TableHasColumn guards it with SyncLock.
    ''' Only columns found to exist are stored, keyed by server|database|table|column; a missing
    ''' column is queried again on every call.
    ''' </summary>
    Private ReadOnly _knownColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' ThreadStatic gives each thread its own depth and caches, starting at 0 and Nothing. A scope
    ''' opened on one thread never serves or clears reads on another.
    ''' </summary>
    <ThreadStatic> Private _stockReadScopeDepth As Integer
    ''' <summary>
    ''' Keyed by connectionString|productId|warehouse-or-empty. Each entry holds the month-bucket
    ''' balances loaded by TryGetScopedExpiryBalances.
    ''' </summary>
    <ThreadStatic> Private _stockReadCache As Dictionary(Of String, List(Of StockExpiryBalanceRow))
    ' كاش عام لحساب القيم داخل نطاق واحد — كل قيمة بمفتاح مستقل
    <ThreadStatic> Private _scopeValueCache As Dictionary(Of String, Object)

    ''' <summary>
    ''' Empties both caches but leaves the dictionaries and the depth alone, so the scope stays
    ''' open. Call it after writing inside a scope, so later reads go back to the database.
    ''' _knownColumns is not touched.
    ''' </summary>
    Public Sub InvalidateStockReadCache()
        If _stockReadCache IsNot Nothing Then _stockReadCache.Clear()
        If _scopeValueCache IsNot Nothing Then _scopeValueCache.Clear()
    End Sub

    ' يعيد القيمة المخزنة في scope لنفس المفتاح، وإلا يحسبها ويحفظها. بدون scope مفتوح
    ' لا يوجد كاش ويُنفّذ الحساب طازجاً كل مرة.
    Public Function ScopeCached(Of T)(key As String, load As Func(Of T)) As T
        ' With no open scope, load runs on every call and nothing is stored.
        If _stockReadScopeDepth <= 0 Then Return load()
        If _scopeValueCache Is Nothing Then _scopeValueCache = New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Dim cached As Object = Nothing
        ' TryGetValue also hits on a stored Nothing, so a null result is not loaded again. Because
        ' one dictionary holds every type, a key stored with one T and read with another makes the
        ' CType throw an InvalidCastException.
        If _scopeValueCache.TryGetValue(key, cached) Then Return CType(cached, T)
        Dim value As T = load()
        _scopeValueCache(key) = value
        Return value
    End Function

    ''' <summary>
    ''' Returns Nothing to mean "no cached data, query directly": outside a scope, for productId
    ''' &lt;= 0, when StockMovement lacks ExpiryDate, or when the query throws. Failures are not
    ''' stored, so the next call tries again.
    ''' </summary>
    Private Function TryGetScopedExpiryBalances(connectionString As String, productId As Integer, warehouseId As Integer?) As List(Of StockExpiryBalanceRow)
        If _stockReadScopeDepth <= 0 OrElse productId <= 0 Then Return Nothing

        Dim filterByWarehouse As Boolean = warehouseId.HasValue AndAlso warehouseId.Value > 0
        ' For product 42 the key ends "|42|3" when the warehouse is 3, and "|42|" when warehouseId
        ' is Nothing or <= 0. Those last two cases share one entry because both mean all
        ' warehouses.
        Dim cacheKey As String = connectionString & "|" & productId.ToString() & "|" & If(filterByWarehouse, warehouseId.Value.ToString(), "")

        If _stockReadCache Is Nothing Then _stockReadCache = New Dictionary(Of String, List(Of StockExpiryBalanceRow))(StringComparer.Ordinal)

        Dim rows As List(Of StockExpiryBalanceRow) = Nothing
        ' Returns the cached list itself. GetStockBalance only reads it; GetStockExpiryBalances
        ' copies it before handing it out.
        If _stockReadCache.TryGetValue(cacheKey, rows) Then
            Return rows
        End If

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' نتحقق من وجود كولوم ExpiryDate قبل القراءة
                If Not TableHasColumn(connection, Nothing, "StockMovement", "ExpiryDate") Then Return Nothing
                ' Runs on its own new connection with no transaction. This is why both callers use
                ' the cache only when they were given neither a connection nor a transaction.
                rows = ExecuteExpiryBalancesQuery(connection, Nothing, "dbo.StockMovement", "SignedQty", productId, warehouseId, filterByWarehouse)
            End Using
        Catch
            Return Nothing
        End Try

        ' An empty list is cached as well, so a product with no movements is not queried again
        ' inside the scope.
        _stockReadCache(cacheKey) = rows
        Return rows
    End Function

    Private Function CopyExpiryRows(rows As List(Of StockExpiryBalanceRow)) As List(Of StockExpiryBalanceRow)
        ' New row objects keep a caller that edits Qty from changing the cached balance.
        Return rows.Select(Function(r) New StockExpiryBalanceRow With {.ExpiryDate = r.ExpiryDate, .Qty = r.Qty}).ToList()
    End Function

    ' جلب الأصناف التي تحتاج تصحيح رصيد افتتاحي لتوضيحها للمستخدم قبل التنفيذ.
    Public Function GetLegacyTempStockOpeningBalanceReconciliationIssues(connectionString As String) As DataTable
        ' On a blank connection string, a failed schema step or an exception, the caller gets an
        ' empty table with no columns. Errors are shown in a message box and not thrown.
        Dim result As New DataTable()

        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return result
            ' Warehouses come first and then StockMovement, because the loader's SQL reads
            ' dbo.Warehouses and dbo.StockMovement.
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return result
            If Not EnsureStockMovementSchema(connectionString) Then Return result

            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                result = LoadLegacyTempStockOpeningBalanceReconciliationIssues(connection, Nothing)
            End Using

            Return result
        Catch ex As Exception
            MessageBox.Show("تعذر تحميل الأصناف التي تحتاج تصحيح رصيد افتتاحي." & Environment.NewLine & ex.Message, "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return result
        End Try
    End Function

    ' تطبيق تصحيح الرصيد الافتتاحي على جميع الأصناف لإظهار رصيدها في كارت الصنف.
    ' لو تم تمرير قائمة productIds يتم تطبيق التصحيح على الأصناف المحددة فقط.
    Public Function ApplyLegacyTempStockOpeningBalanceReconciliation(connectionString As String, Optional productIds As Integer() = Nothing) As DataTable
        ' The result holds one row per issue that passed the productIds filter, whether or not a
        ' movement was inserted; ActionDetails tells which.
        Dim result As New DataTable()
        result.Columns.Add("ProductID", GetType(Integer))
        result.Columns.Add("ProductCode", GetType(String))
        result.Columns.Add("ProductName", GetType(String))
        result.Columns.Add("DifferenceQty", GetType(Decimal))
        result.Columns.Add("ActionDetails", GetType(String))

        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return result
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return result
            If Not EnsureStockMovementSchema(connectionString) Then Return result

            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                ' Loading and every insert share one transaction, so the selected corrections are
                ' committed together. If anything throws before Commit, disposing the transaction
                ' rolls all of them back.
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction()
                    Dim issues As DataTable = LoadLegacyTempStockOpeningBalanceReconciliationIssues(connection, transaction)

                    For Each row As DataRow In issues.Rows
                        Dim productId As Integer = Convert.ToInt32(row("ProductID"))
                        ' Nothing or an empty array means every listed product. With productIds
                        ' {5, 9}, the issue for product 7 is skipped.
                        If productIds IsNot Nothing AndAlso productIds.Length > 0 AndAlso Array.IndexOf(productIds, productId) < 0 Then
                            Continue For
                        End If

                        ' The loader joins Product with a LEFT JOIN, so code and name may be
                        ' DBNull; DBNull.ToString() gives an empty string.
                        Dim productCode As String = (If(row("ProductCode"), "")).ToString().Trim()
                        Dim productName As String = (If(row("ProductName"), "")).ToString().Trim()
                        Dim differenceQty As Decimal = If(row.IsNull("DifferenceQty"), 0D, Convert.ToDecimal(row("DifferenceQty")))
                        ' The correction is dated one second before the product's earliest counted
                        ' movement, so it sorts first; a first movement at 08:00:00 gives 07:59:59
                        ' on the same day. With no FirstMovementDate, the current time is used.
                        Dim movementDate As DateTime = DateTime.Now
                        If Not row.IsNull("FirstMovementDate") Then
                            movementDate = Convert.ToDateTime(row("FirstMovementDate")).AddSeconds(-1)
                        End If

                        Dim actionDetails As String
                        Const insertSql As String =
"IF NOT EXISTS
(
    SELECT 1
    FROM dbo.StockMovement sm
    WHERE sm.ProductID = @ProductID
      AND sm.MovementType = @MovementType
      AND LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) = @ReferenceNo
)
BEGIN
    INSERT INTO dbo.StockMovement
    (
        WarehouseID,
        WarehouseName,
        ProductID,
        Barcode,
        Qty,
        SignedQty,
        ExpiryDate,
        BatchNo,
        MovementType,
        AdjustmentReason,
        MovementDate,
        ReferenceNo,
        ReferenceID,
        UserID,
        EmployeeID
    )
    VALUES
    (
        @WarehouseID,
        @WarehouseName,
        @ProductID,
        NULL,
        ABS(@DifferenceQty),
        @DifferenceQty,
        NULL,
        NULL,
        @MovementType,
        @AdjustmentReason,
        @MovementDate,
        @ReferenceNo,
        @ProductID,
        NULL,
        NULL
    );
END;"

                        Using insertCmd As New SqlClient.SqlCommand(insertSql, connection, transaction)
                            ' A null ResolvedWarehouseID falls back to warehouse 1, the same id
                            ' the loader computes.
                            insertCmd.Parameters.AddWithValue("@WarehouseID", If(row.IsNull("ResolvedWarehouseID"), DirectCast(1, Object), Convert.ToInt32(row("ResolvedWarehouseID"))))
                            insertCmd.Parameters.AddWithValue("@WarehouseName", (If(row("ResolvedWarehouseName"), "المخزن الرئيسي")).ToString())
                            insertCmd.Parameters.AddWithValue("@ProductID", productId)
                            insertCmd.Parameters.AddWithValue("@DifferenceQty", differenceQty)
                            insertCmd.Parameters.AddWithValue("@MovementType", CInt(StockMovementType.OpeningBalance))
                            insertCmd.Parameters.AddWithValue("@AdjustmentReason", LegacyTempStockReconciliationReason)
                            insertCmd.Parameters.AddWithValue("@MovementDate", movementDate)
                            insertCmd.Parameters.AddWithValue("@ReferenceNo", LegacyTempStockReconciliationReferenceNo)

                            ' The SQL's IF NOT EXISTS checks again inside the transaction, so a
                            ' correction already present gives 0 affected rows and the "already
                            ' exists" text. Otherwise the text gives the sign and magnitude; -3.5
                            ' reads as a negative movement of "3.50".
                            Dim affected As Integer = insertCmd.ExecuteNonQuery()
                            If affected > 0 Then
                                actionDetails = "تمت إضافة حركة افتتاحية " &
                                    (If(differenceQty >= 0D, "موجبة", "سالبة")) &
                                    " بكمية " & Math.Abs(differenceQty).ToString("N2") & " قبل أول حركة لهذا الصنف."
                            Else
                                actionDetails = "لم يتم التعديل لأن التصحيح موجود بالفعل أو لم تعد المشكلة قائمة."
                            End If
                        End Using

                        result.Rows.Add(productId, productCode, productName, differenceQty, actionDetails)
                    Next

                    ' Commits only after every selected issue has been handled.
                    transaction.Commit()
                End Using
            End Using

            Return result
        Catch ex As Exception
            ' Rows added before the failure stay in the returned table.
            MessageBox.Show("تعذر تنفيذ تصحيح الرصيد الافتتاحي للأصناف المحددة." & Environment.NewLine & ex.Message, "تصحيح أرصدة الداتا القديمة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' A cache hit skips the database. Only success is recorded, so a failed attempt is tried again
    ''' on the next call.
    ''' </summary>
    Public Function EnsureStockMovementSchema(connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("StockMovement", connectionString) Then Return True
        Dim ok As Boolean = EnsureStockMovementSchemaCore(connectionString)
        If ok Then SchemaReadyCache.MarkSchemaReady("StockMovement", connectionString)
        Return ok
    End Function

    Private Function EnsureStockMovementSchemaCore(connectionString As String) As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Creates StockMovement and its two indexes when the table is missing, and creates
                ' AccountingStockValue separately. It then adds UserID, EmployeeID and CreatedAt
                ' to older tables. CreatedAt is added as nullable, filled from each row's
                ' MovementDate, made NOT NULL and then given its default, so existing rows carry
                ' their own date rather than the upgrade time. The SaleWithoutStock schema SQL is
                ' appended and runs in the same batch.
                Dim schemaSql As String = "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'StockMovement')" &
                                            " BEGIN" &
                                            " CREATE TABLE dbo.StockMovement (" &
                                            "  MovementID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
                                            "  WarehouseID INT NULL," &
                                            "  WarehouseName NVARCHAR(100) NULL," &
                                            "  ProductID INT NOT NULL," &
                                            "  Barcode NVARCHAR(100) NULL," &
                                            "  Qty DECIMAL(18,4) NOT NULL," &
                                            "  SignedQty DECIMAL(18,4) NOT NULL," &
                                            "  ExpiryDate DATETIME NULL," &
                                            "  BatchNo NVARCHAR(100) NULL," &
                                            "  MovementType INT NOT NULL," &
                                            "  AdjustmentReason NVARCHAR(250) NULL," &
                                            "  MovementDate DATETIME NOT NULL," &
                                            "  ReferenceNo NVARCHAR(100) NULL," &
                                            "  ReferenceID INT NULL," &
                                            "  UserID NVARCHAR(50) NULL," &
                                            "  EmployeeID INT NULL," &
                                            "  CreatedAt DATETIME NOT NULL CONSTRAINT DF_StockMovement_CreatedAt DEFAULT(GETDATE())" &
                                            "  )" &
                                            "  CREATE INDEX IX_StockMovement_ProductDate ON dbo.StockMovement(ProductID, MovementDate)" &
                                            "  CREATE INDEX IX_StockMovement_Reference ON dbo.StockMovement(ReferenceNo, ReferenceID, MovementType)" &
                                            " END" &
                                            " IF OBJECT_ID('dbo.AccountingStockValue','U') IS NULL CREATE TABLE dbo.AccountingStockValue(MovementID int PRIMARY KEY,SignedValue decimal(18,2) NOT NULL,BaseUnitCost decimal(18,6) NOT NULL,ValuedAt datetime NOT NULL DEFAULT(GETDATE()));" &
                                            " IF COL_LENGTH('dbo.StockMovement', 'UserID') IS NULL" &
                                            " ALTER TABLE dbo.StockMovement ADD UserID NVARCHAR(50) NULL;" &
                                            " IF COL_LENGTH('dbo.StockMovement', 'EmployeeID') IS NULL" &
                                            " ALTER TABLE dbo.StockMovement ADD EmployeeID INT NULL;" &
                                            " IF COL_LENGTH('dbo.StockMovement', 'CreatedAt') IS NULL" &
                                            " BEGIN" &
                                            "  ALTER TABLE dbo.StockMovement ADD CreatedAt DATETIME NULL;" &
                                            "  UPDATE dbo.StockMovement SET CreatedAt = ISNULL(MovementDate, GETDATE()) WHERE CreatedAt IS NULL;" &
                                            "  ALTER TABLE dbo.StockMovement ALTER COLUMN CreatedAt DATETIME NOT NULL;" &
                                            "  IF NOT EXISTS (SELECT 1 FROM sys.default_constraints WHERE parent_object_id = OBJECT_ID('dbo.StockMovement') AND name = 'DF_StockMovement_CreatedAt')" &
                                            "  BEGIN" &
                                            "   ALTER TABLE dbo.StockMovement ADD CONSTRAINT DF_StockMovement_CreatedAt DEFAULT(GETDATE()) FOR CreatedAt;" &
                                            "  END" &
                                            " END; " & SaleWithoutStockHelper.SaleWithoutStockSchemaSql
                ' One command runs the whole batch. Any error shows a message box and returns
                ' False, so the ready flag is not set.
                Using schemaCommand As New SqlClient.SqlCommand(schemaSql, connection)
                    schemaCommand.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جدول حركات الأرصدة." & Environment.NewLine & ex.Message, "حركات المخزون", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same cache-then-core pattern as EnsureStockMovementSchema, under its own cache name.
    ''' </summary>
    Public Function EnsureStockAdjustmentSchema(connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("StockAdjustment", connectionString) Then Return True
        Dim ok As Boolean = EnsureStockAdjustmentSchemaCore(connectionString)
        If ok Then SchemaReadyCache.MarkSchemaReady("StockAdjustment", connectionString)
        Return ok
    End Function

    Private Function EnsureStockAdjustmentSchemaCore(connectionString As String) As Boolean
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Creates the adjustment header table and its details table, which has a foreign
                ' key to the header. Each later column is added only when COL_LENGTH says it is
                ' missing, so running the batch again changes nothing.
                Const schemaSql As String = "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'StockAdjustment')" &
                                            " BEGIN" &
                                            " CREATE TABLE dbo.StockAdjustment (" &
                                            "  AdjustmentID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
                                            "  WarehouseID INT NOT NULL," &
                                            "  UserID NVARCHAR(50) NULL," &
                                            "  DeviceName NVARCHAR(128) NULL," &
                                            "  ValueBefore_Purchase DECIMAL(18,2) NULL," &
                                            "  ValueBefore_Sale DECIMAL(18,2) NULL," &
                                            "  ValueAfter_Purchase DECIMAL(18,2) NULL," &
                                            "  ValueAfter_Sale DECIMAL(18,2) NULL," &
                                            "  AdjustmentDate DATETIME NOT NULL," &
                                            "  Notes NVARCHAR(500) NULL" &
                                            "  )" &
                                            " END; " &
                                            "IF NOT EXISTS (SELECT 1 FROM sys.tables WHERE name = 'StockAdjustmentDetails')" &
                                            " BEGIN" &
                                            " CREATE TABLE dbo.StockAdjustmentDetails (" &
                                            "  DetailID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," &
                                            "  AdjustmentID INT NOT NULL FOREIGN KEY REFERENCES StockAdjustment(AdjustmentID)," &
                                            "  ProductID INT NOT NULL," &
                                            "  QtyBefore DECIMAL(18,4) NULL," &
                                            "  QtyAfter DECIMAL(18,4) NULL," &
                                            "  ExpiryBefore DATETIME NULL," &
                                            "  ExpiryAfter DATETIME NULL," &
                                            "  CostPriceBefore DECIMAL(18,2) NULL," &
                                            "  CostPriceAfter DECIMAL(18,2) NULL," &
                                            "  QtyBeforeBase DECIMAL(18,4) NULL," &
                                            "  QtyAfterBase DECIMAL(18,4) NULL," &
                                            "  UnitLevel INT NULL," &
                                            "  UnitName NVARCHAR(50) NULL" &
                                            "  )" &
                                            " END; " &
                                            "IF COL_LENGTH('dbo.StockAdjustmentDetails', 'QtyBeforeBase') IS NULL" &
                                            " ALTER TABLE dbo.StockAdjustmentDetails ADD QtyBeforeBase DECIMAL(18,4) NULL;" &
                                            " IF COL_LENGTH('dbo.StockAdjustmentDetails', 'QtyAfterBase') IS NULL" &
                                            " ALTER TABLE dbo.StockAdjustmentDetails ADD QtyAfterBase DECIMAL(18,4) NULL;" &
                                            " IF COL_LENGTH('dbo.StockAdjustmentDetails', 'UnitLevel') IS NULL" &
                                            " ALTER TABLE dbo.StockAdjustmentDetails ADD UnitLevel INT NULL;" &
                                            " IF COL_LENGTH('dbo.StockAdjustmentDetails', 'UnitName') IS NULL" &
                                            " ALTER TABLE dbo.StockAdjustmentDetails ADD UnitName NVARCHAR(50) NULL;" &
                                            " IF COL_LENGTH('dbo.StockAdjustment', 'DeviceName') IS NULL" &
                                            " ALTER TABLE dbo.StockAdjustment ADD DeviceName NVARCHAR(128) NULL;"
                Using schemaCommand As New SqlClient.SqlCommand(schemaSql, connection)
                    schemaCommand.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تجهيز جداول التسويات المخزنية." & Environment.NewLine & ex.Message, "إعدادات المخزون", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the signed stock of one product: the sum of SignedQty, limited to one warehouse when
    ''' warehouseId &gt; 0 and to one expiry month when expiryDate can be read as a date. Without a
    ''' caller transaction, errors return 0. With a transaction the exception propagates, so the
    ''' caller can roll back.
    ''' </summary>
    Public Function GetStockBalance(connectionString As String,
                                    productId As Integer,
                                    Optional expiryDate As Object = Nothing,
                                    Optional warehouseId As Integer? = Nothing,
                                    Optional connection As SqlClient.SqlConnection = Nothing,
                                    Optional transaction As SqlClient.SqlTransaction = Nothing,
                                    Optional includeTempFallback As Boolean = False) As Decimal
        ' A non-positive id returns 0 without touching the database.
        If productId <= 0 Then Return 0D

        ' إذا مفتوح داخل StockReadScope: نحسب الرصيد من الـ cache إن وُجد
        If connection Is Nothing AndAlso transaction Is Nothing Then
            Dim cached As List(Of StockExpiryBalanceRow) = TryGetScopedExpiryBalances(connectionString, productId, warehouseId)
            If cached IsNot Nothing Then
                Dim normalizedFilter As Object = Nothing
                ' Nothing, DBNull, blank or unparseable filters return the total across all
                ' months. This matches the database path, which drops the expiry condition in the
                ' same cases.
                If Not TryNormalizeExpiryFilterValue(expiryDate, normalizedFilter) Then
                    Return cached.Sum(Function(r) r.Qty)
                End If
                ' A filter on the 17th of a month becomes the 1st of that month, which equals the
                ' month-start keys in the cached rows. Rows with no expiry never match a date
                ' filter.
                Dim filterDate As Date = Convert.ToDateTime(normalizedFilter)
                Dim filterMonth As Date = New Date(filterDate.Year, filterDate.Month, 1)
                Return cached.Where(Function(r) r.ExpiryDate IsNot Nothing AndAlso r.ExpiryDate IsNot DBNull.Value AndAlso
                                                Convert.ToDateTime(r.ExpiryDate) = filterMonth).Sum(Function(r) r.Qty)
            End If
        End If

        Dim useConnection As SqlClient.SqlConnection = connection
        Dim ownsConnection As Boolean = False

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            ' الرصيد من StockMovement المباشر فقط
            Dim movementResult As Object = ExecuteStockBalanceScalar(
                useConnection,
                transaction,
                "dbo.StockMovement",
                "SignedQty",
                productId,
                expiryDate,
                warehouseId,
                warehouseId.HasValue AndAlso warehouseId.Value > 0)

            Return CDec(movementResult)
        Catch ex As Exception When transaction Is Nothing
            Return 0D
        Finally
            ' Only a connection this call opened is closed; a connection passed in stays open.
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns one entry per expiry month with a non-zero balance, months in ascending order and
    ''' the no-expiry bucket last. Without a caller transaction, errors return the list as it
    ''' stands, which is empty on failure.
    ''' </summary>
    Public Function GetStockExpiryBalances(connectionString As String,
                                           productId As Integer,
                                           Optional barcode As String = "",
                                           Optional warehouseId As Integer? = Nothing,
                                           Optional connection As SqlClient.SqlConnection = Nothing,
                                           Optional transaction As SqlClient.SqlTransaction = Nothing,
                                           Optional includeTempFallback As Boolean = False,
                                           Optional filterByBarcode As Boolean = True) As List(Of StockExpiryBalanceRow)
        Dim result As New List(Of StockExpiryBalanceRow)()
        If productId <= 0 Then Return result

        ' إذا مفتوح داخل StockReadScope: نُرجع نسخة من الـ cache إن وُجد
        If connection Is Nothing AndAlso transaction Is Nothing Then
            Dim cached As List(Of StockExpiryBalanceRow) = TryGetScopedExpiryBalances(connectionString, productId, warehouseId)
            If cached IsNot Nothing Then
                ' A copy, so the caller may change the rows freely.
                Return CopyExpiryRows(cached)
            End If
        End If

        Dim useConnection As SqlClient.SqlConnection = connection
        Dim ownsConnection As Boolean = False

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            ' The warehouse filter applies only to ids greater than 0; Nothing or 0 means all
            ' warehouses.
            result = ExecuteExpiryBalancesQuery(useConnection, transaction, "dbo.StockMovement", "SignedQty", productId, warehouseId, warehouseId.HasValue AndAlso warehouseId.Value > 0)

            Return result
        Catch ex As Exception When transaction Is Nothing
            Return result
        Finally
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists one row per product and exact ExpiryDate value with summed quantity, matched by code,
    ''' name or barcode, optionally positive only, capped at maxRows. Unlike the balance functions
    ''' it has no try/catch, so database errors reach the caller.
    ''' </summary>
    Public Function SearchStockRows(connectionString As String,
                                    lookupText As String,
                                    Optional warehouseId As Integer? = Nothing,
                                    Optional positiveOnly As Boolean = True,
                                    Optional includeTempFallback As Boolean = False,
                                    Optional maxRows As Integer = 200) As DataTable
        Dim result As New DataTable()
        Dim lookup As String = (If(lookupText, "")).Trim()

        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()

            ' Groups on the exact expiry value, not the month used elsewhere, so two expiry days
            ' in one month give two rows. Barcode is the MAX of the trimmed barcodes in each
            ' group, so each row shows a single barcode. The INNER JOIN leaves out products with
            ' no movements.
            Dim sql As String =
                "WITH StockRows AS" & vbCrLf &
                "(" & vbCrLf &
                "    SELECT" & vbCrLf &
                "        p.PID AS ProductID," & vbCrLf &
                "        RTRIM(ISNULL(p.ProductCode, '')) AS ProductCode," & vbCrLf &
                "        RTRIM(ISNULL(p.ProductName, '')) AS ProductName," & vbCrLf &
                "        MAX(RTRIM(ISNULL(sm.Barcode, ''))) AS Barcode," & vbCrLf &
                "        sm.ExpiryDate," & vbCrLf &
                "        CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) AS Qty" & vbCrLf &
                "    FROM dbo.Product p" & vbCrLf &
                "    INNER JOIN dbo.StockMovement sm ON sm.ProductID = p.PID" & vbCrLf &
                "    WHERE (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID)" & vbCrLf &
                "    GROUP BY p.PID, RTRIM(ISNULL(p.ProductCode, '')), RTRIM(ISNULL(p.ProductName, '')), sm.ExpiryDate" & vbCrLf &
                ")" & vbCrLf &
                "SELECT TOP (@MaxRows)" & vbCrLf &
                "    ProductID," & vbCrLf &
                "    ProductCode," & vbCrLf &
                "    ProductName," & vbCrLf &
                "    Barcode," & vbCrLf &
                "    ExpiryDate," & vbCrLf &
                "    Qty" & vbCrLf &
                "FROM StockRows" & vbCrLf &
                "WHERE (@Lookup='' OR ProductCode LIKE @LookupLike OR ProductName LIKE @LookupLike OR Barcode LIKE @LookupLike)"

            ' Filters on the aggregated quantity. A group with 10 in and 10 out sums to 0 and is
            ' dropped.
            If positiveOnly Then sql &= " AND Qty > 0"
            ' The CASE sorts rows without an expiry after dated rows for the same product code.
            sql &= " ORDER BY ProductCode, CASE WHEN ExpiryDate IS NULL THEN 1 ELSE 0 END, ExpiryDate, Barcode"

            Using command As New SqlClient.SqlCommand(sql, connection)
                ' Nothing or ids <= 0 pass DBNull, which makes the warehouse condition true for
                ' every row.
                command.Parameters.AddWithValue("@WarehouseID", If(warehouseId.HasValue AndAlso warehouseId.Value > 0, DirectCast(warehouseId.Value, Object), DBNull.Value))
                ' maxRows of 0 or below becomes 1.
                command.Parameters.AddWithValue("@MaxRows", Math.Max(1, maxRows))
                ' An empty lookup disables the text filter; otherwise the LIKE pattern comes from
                ' ProductSearchHelper.
                command.Parameters.AddWithValue("@Lookup", lookup)
                command.Parameters.AddWithValue("@LookupLike", ProductSearchHelper.BuildProductSearchPattern(lookup, True))

                Using adapter As New SqlClient.SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Converts a caller-facing change into one movement row. The sign of qty is ignored: its
    ''' magnitude is rounded to 4 places, and the kind decides the sign. There is no catch, so
    ''' validation errors from SaveStockMovement reach the caller.
    ''' </summary>
    Public Sub ApplyStockChange(connectionString As String,
                                changeType As UnifiedStockChangeType,
                                productId As Integer,
                                qty As Decimal,
                                movementDate As Date,
                                Optional warehouseName As String = "",
                                Optional barcode As String = "",
                                Optional expiryDate As Object = Nothing,
                                Optional batchNo As String = "",
                                Optional adjustmentReason As String = "",
                                Optional referenceNo As String = "",
                                Optional referenceId As Integer? = Nothing,
                                Optional warehouseId As Integer? = Nothing,
                                Optional userId As String = "",
                                Optional employeeId As Integer? = Nothing,
                                Optional connection As SqlClient.SqlConnection = Nothing,
                                Optional transaction As SqlClient.SqlTransaction = Nothing,
                                Optional syncTempStock As Boolean = False,
                                Optional forceExpiryDate As Boolean = False,
                                Optional allowSaleWithoutStock As Boolean = False,
                                Optional allowMissingExpiry As Boolean = False)
        If productId <= 0 Then Return

        Dim useConnection As SqlClient.SqlConnection = connection
        Dim ownsConnection As Boolean = False

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            Dim movementType As StockMovementType = ResolveMovementType(changeType)
            ' Decimal.Round rounds halves to even: 2.00005 becomes 2.0000 and 2.00015 becomes
            ' 2.0002.
            Dim quantity As Decimal = Decimal.Round(Math.Abs(qty), 4)
            Dim movementQty = quantity
            Dim finalReason = NormalizeAdjustmentReason(changeType, adjustmentReason)

            ' These kinds map to Adjustment, where SaveStockMovement takes qty as a signed delta,
            ' so the sign must be set here. Every other kind passes a positive amount, and
            ' GetSignedQty gives the sign from the movement type. InventoryDecrease of 2 therefore
            ' stores SignedQty -2.
            Select Case changeType
                Case UnifiedStockChangeType.StockSettlementDecrease, UnifiedStockChangeType.InventoryDecrease, UnifiedStockChangeType.ExpiredWriteOff
                    movementQty = -quantity
                Case UnifiedStockChangeType.StockSettlementIncrease, UnifiedStockChangeType.InventoryIncrease
                    movementQty = quantity
            End Select

            ' If this call opened the connection, the insert runs without a transaction.
            SaveStockMovement(
                useConnection,
                transaction,
                movementType,
                productId,
                movementQty,
                movementDate,
                warehouseName:=warehouseName,
                barcode:=barcode,
                expiryDate:=expiryDate,
                batchNo:=batchNo,
                adjustmentReason:=finalReason,
                referenceNo:=referenceNo,
                referenceId:=referenceId,
                warehouseId:=warehouseId,
                userId:=userId,
                employeeId:=employeeId,
                forceExpiryDate:=forceExpiryDate,
                allowSaleWithoutStock:=allowSaleWithoutStock,
                allowMissingExpiry:=allowMissingExpiry)

        Finally
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a product's opening balance: deletes its OpeningBalance rows, limited to
    ''' referenceId when one is given, then inserts a new row unless the rounded qty is 0. The two
    ''' steps share the caller's transaction when one is passed; otherwise each commits on its own.
    ''' The insert goes through SaveStockMovement, so type 6 also writes a valuation row.
    ''' </summary>
    Public Sub SaveOrReplaceOpeningBalance(connectionString As String,
                                           productId As Integer,
                                           qty As Decimal,
                                           movementDate As Date,
                                           Optional warehouseName As String = "",
                                           Optional barcode As String = "",
                                           Optional expiryDate As Object = Nothing,
                                           Optional referenceNo As String = "",
                                           Optional referenceId As Integer? = Nothing,
                                           Optional warehouseId As Integer? = Nothing,
                                           Optional connection As SqlClient.SqlConnection = Nothing,
                                           Optional transaction As SqlClient.SqlTransaction = Nothing,
                                           Optional syncTempStock As Boolean = False)
        If productId <= 0 Then Return

        Dim useConnection As SqlClient.SqlConnection = connection
        Dim ownsConnection As Boolean = False

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            ' The connection is already open here, so the helper reuses it and ignores the
            ' connection string.
            UsingOpeningMovementDelete(connectionString, productId, referenceId, useConnection, transaction)

            ' A qty of 0.00004 rounds to 0, so the call only deletes and leaves the product with
            ' no opening row. The magnitude is stored and OpeningBalance is a positive type, so
            ' qty -5 and 5 both record +5.
            If Decimal.Round(qty, 4) <> 0D Then
                SaveStockMovement(
                    useConnection,
                    transaction,
                    StockMovementType.OpeningBalance,
                    productId,
                    Decimal.Round(Math.Abs(qty), 4),
                    movementDate,
                    warehouseName:=warehouseName,
                    barcode:=barcode,
                    expiryDate:=expiryDate,
                    referenceNo:=referenceNo,
                    referenceId:=referenceId,
                    warehouseId:=warehouseId)
            End If
        Finally
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies each non-zero Temp_Stock row into an opening-balance movement for products that have
    ''' no StockMovement rows yet. Returns True when there is no Temp_Stock table, and False after
    ''' showing a message on any failure.
    ''' </summary>
    Public Function EnsureLegacyTempStockOpeningBalancesMigrated(connectionString As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return False
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return False
            If Not EnsureStockMovementSchema(connectionString) Then Return False

            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction()
                    ' Committing the empty transaction ends it cleanly before returning.
                    If Not TableExists(connection, transaction, "Temp_Stock") Then
                        transaction.Commit()
                        Return True
                    End If

                    ' Probes the optional columns so the generated SQL names only columns that
                    ' exist; naming a missing column would make the whole statement fail.
                    Dim hasTempBarcode As Boolean = TableHasColumn(connection, transaction, "Temp_Stock", "Barcode")
                    Dim hasProductBarcode As Boolean = TableHasColumn(connection, transaction, "Product", "Barcode")
                    Dim hasProductExpiry As Boolean = TableHasColumn(connection, transaction, "Product", "ExpiryDate")
                    ' Migrated stock always goes to warehouse 1. The name is that warehouse's
                    ' trimmed name, or the default-name parameter when it is blank or missing.
                    Dim warehouseExpr As String = "1"
                    Dim warehouseNameExpr As String = "COALESCE((SELECT TOP 1 NULLIF(LTRIM(RTRIM(ISNULL(w.WarehouseName, N''))), N'') FROM dbo.Warehouses w WHERE w.WarehouseID = 1), @DefaultWarehouseName)"
                    Dim barcodeExpr As String = "NULL"
                    ' Prefers the Temp_Stock barcode, then the product barcode, and treats blank
                    ' values as NULL.
                    If hasTempBarcode AndAlso hasProductBarcode Then
                        barcodeExpr = "COALESCE(NULLIF(LTRIM(RTRIM(ISNULL(ts.Barcode, N''))), N''), NULLIF(LTRIM(RTRIM(ISNULL(p.Barcode, N''))), N''))"
                    ElseIf hasTempBarcode Then
                        barcodeExpr = "NULLIF(LTRIM(RTRIM(ISNULL(ts.Barcode, N''))), N'')"
                    ElseIf hasProductBarcode Then
                        barcodeExpr = "NULLIF(LTRIM(RTRIM(ISNULL(p.Barcode, N''))), N'')"
                    End If

                    Dim expiryExpr As String = "NULL"
                    If hasProductExpiry Then
                        ' TRY_CONVERT yields NULL for values that cannot be converted, so one bad
                        ' product expiry does not fail the insert.
                        expiryExpr = "TRY_CONVERT(DATETIME, p.ExpiryDate)"
                    End If

                    ' Works per Temp_Stock row, not per product, so a product with two non-zero
                    ' rows gets two movements. The first NOT EXISTS is checked against the table
                    ' as it was before this statement's inserts, so all of a product's rows go in
                    ' together. MovementDate is the time of migration, and ReferenceID holds the
                    ' product id.
                    Dim migrationSql As String = ";WITH SourceRows AS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT" & vbCrLf & _
"        ts.ProductID," & vbCrLf & _
"        CAST(ISNULL(ts.Qty, 0) AS DECIMAL(18,4)) AS SignedQty," & vbCrLf & _
"        " & warehouseExpr & " AS ResolvedWarehouseID," & vbCrLf & _
"        " & warehouseNameExpr & " AS ResolvedWarehouseName," & vbCrLf & _
"        " & barcodeExpr & " AS ResolvedBarcode," & vbCrLf & _
"        " & expiryExpr & " AS ResolvedExpiryDate" & vbCrLf & _
"    FROM dbo.Temp_Stock ts" & vbCrLf & _
"    INNER JOIN dbo.Product p ON p.PID = ts.ProductID" & vbCrLf & _
"    WHERE ISNULL(ts.Qty, 0) <> 0" & vbCrLf & _
")" & vbCrLf & _
"INSERT INTO dbo.StockMovement" & vbCrLf & _
"(" & vbCrLf & _
"    WarehouseID," & vbCrLf & _
"    WarehouseName," & vbCrLf & _
"    ProductID," & vbCrLf & _
"    Barcode," & vbCrLf & _
"    Qty," & vbCrLf & _
"    SignedQty," & vbCrLf & _
"    ExpiryDate," & vbCrLf & _
"    BatchNo," & vbCrLf & _
"    MovementType," & vbCrLf & _
"    AdjustmentReason," & vbCrLf & _
"    MovementDate," & vbCrLf & _
"    ReferenceNo," & vbCrLf & _
"    ReferenceID," & vbCrLf & _
"    UserID," & vbCrLf & _
"    EmployeeID" & vbCrLf & _
")" & vbCrLf & _
"SELECT" & vbCrLf & _
"    s.ResolvedWarehouseID," & vbCrLf & _
"    s.ResolvedWarehouseName," & vbCrLf & _
"    s.ProductID," & vbCrLf & _
"    s.ResolvedBarcode," & vbCrLf & _
"    ABS(s.SignedQty)," & vbCrLf & _
"    s.SignedQty," & vbCrLf & _
"    s.ResolvedExpiryDate," & vbCrLf & _
"    NULL," & vbCrLf & _
"    @MovementType," & vbCrLf & _
"    @AdjustmentReason," & vbCrLf & _
"    GETDATE()," & vbCrLf & _
"    @ReferenceNo," & vbCrLf & _
"    s.ProductID," & vbCrLf & _
"    NULL," & vbCrLf & _
"    NULL" & vbCrLf & _
"FROM SourceRows s" & vbCrLf & _
"WHERE NOT EXISTS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT 1" & vbCrLf & _
"    FROM dbo.StockMovement sm" & vbCrLf & _
"    WHERE sm.ProductID = s.ProductID" & vbCrLf & _
")" & vbCrLf & _
"AND NOT EXISTS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT 1" & vbCrLf & _
"    FROM dbo.StockMovement sm" & vbCrLf & _
"    WHERE sm.ProductID = s.ProductID" & vbCrLf & _
"      AND sm.MovementType = @MovementType" & vbCrLf & _
"      AND LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) = @ReferenceNo" & vbCrLf & _
");"

                    Using migrationCommand As New SqlClient.SqlCommand(migrationSql, connection, transaction)
                        migrationCommand.Parameters.AddWithValue("@DefaultWarehouseName", "المخزن الرئيسي")
                        migrationCommand.Parameters.AddWithValue("@MovementType", CInt(StockMovementType.OpeningBalance))
                        migrationCommand.Parameters.AddWithValue("@AdjustmentReason", LegacyTempStockMigrationReason)
                        migrationCommand.Parameters.AddWithValue("@ReferenceNo", LegacyTempStockMigrationReferenceNo)
                        migrationCommand.ExecuteNonQuery()
                    End Using

                    transaction.Commit()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر نقل أرصدة Temp_Stock إلى StockMovement." & Environment.NewLine & ex.Message, "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For products that already have movements, inserts one opening row equal to the Temp_Stock
    ''' total minus the current movement total, dated one second before the first movement.
    ''' Temp_Stock 50 against movements 42 gives +8; 30 against 42 gives -12. Differences of 0.00005
    ''' or less are treated as zero. Products without movements are left to the migration routine.
    ''' </summary>
    Public Function EnsureLegacyTempStockOpeningBalancesReconciled(connectionString As String) As Boolean
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Return False
            If Not WarehouseHelper.EnsureWarehouseSchema(connectionString) Then Return False
            If Not EnsureStockMovementSchema(connectionString) Then Return False

            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()

                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction()
                    If Not TableExists(connection, transaction, "Temp_Stock") Then
                        transaction.Commit()
                        Return True
                    End If

                    ' Unlike the issue loader, MovementTotals counts every movement, with no
                    ' freeze-time cut-off. The final NOT EXISTS on the reconciliation reference
                    ' makes a second run insert nothing for products already corrected.
                    Dim reconciliationSql As String = ";WITH TempTotals AS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT" & vbCrLf & _
"        ts.ProductID," & vbCrLf & _
"        CAST(SUM(ISNULL(ts.Qty, 0)) AS DECIMAL(18,4)) AS TempQty" & vbCrLf & _
"    FROM dbo.Temp_Stock ts" & vbCrLf & _
"    GROUP BY ts.ProductID" & vbCrLf & _
"    HAVING ABS(SUM(ISNULL(ts.Qty, 0))) > 0.00005" & vbCrLf & _
")," & vbCrLf & _
"MovementTotals AS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT" & vbCrLf & _
"        sm.ProductID," & vbCrLf & _
"        CAST(ISNULL(SUM(ISNULL(sm.SignedQty, 0)), 0) AS DECIMAL(18,4)) AS MovementQty," & vbCrLf & _
"        MIN(sm.MovementDate) AS FirstMovementDate" & vbCrLf & _
"    FROM dbo.StockMovement sm" & vbCrLf & _
"    GROUP BY sm.ProductID" & vbCrLf & _
")," & vbCrLf & _
"SourceRows AS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT" & vbCrLf & _
"        t.ProductID," & vbCrLf & _
"        CAST(t.TempQty - ISNULL(m.MovementQty, 0) AS DECIMAL(18,4)) AS MissingOpeningQty," & vbCrLf & _
"        m.FirstMovementDate," & vbCrLf & _
"        1 AS ResolvedWarehouseID," & vbCrLf & _
"        COALESCE(" & vbCrLf & _
"            (SELECT TOP 1 NULLIF(LTRIM(RTRIM(ISNULL(w.WarehouseName, N''))), N'')" & vbCrLf & _
"             FROM dbo.Warehouses w" & vbCrLf & _
"             WHERE w.WarehouseID = 1)," & vbCrLf & _
"            @DefaultWarehouseName) AS ResolvedWarehouseName" & vbCrLf & _
"    FROM TempTotals t" & vbCrLf & _
"    LEFT OUTER JOIN MovementTotals m ON m.ProductID = t.ProductID" & vbCrLf & _
"    WHERE ABS(t.TempQty - ISNULL(m.MovementQty, 0)) > 0.00005" & vbCrLf & _
")" & vbCrLf & _
"INSERT INTO dbo.StockMovement" & vbCrLf & _
"(" & vbCrLf & _
"    WarehouseID," & vbCrLf & _
"    WarehouseName," & vbCrLf & _
"    ProductID," & vbCrLf & _
"    Barcode," & vbCrLf & _
"    Qty," & vbCrLf & _
"    SignedQty," & vbCrLf & _
"    ExpiryDate," & vbCrLf & _
"    BatchNo," & vbCrLf & _
"    MovementType," & vbCrLf & _
"    AdjustmentReason," & vbCrLf & _
"    MovementDate," & vbCrLf & _
"    ReferenceNo," & vbCrLf & _
"    ReferenceID," & vbCrLf & _
"    UserID," & vbCrLf & _
"    EmployeeID" & vbCrLf & _
")" & vbCrLf & _
"SELECT" & vbCrLf & _
"    s.ResolvedWarehouseID," & vbCrLf & _
"    s.ResolvedWarehouseName," & vbCrLf & _
"    s.ProductID," & vbCrLf & _
"    NULL," & vbCrLf & _
"    ABS(s.MissingOpeningQty)," & vbCrLf & _
"    s.MissingOpeningQty," & vbCrLf & _
"    NULL," & vbCrLf & _
"    NULL," & vbCrLf & _
"    @MovementType," & vbCrLf & _
"    @AdjustmentReason," & vbCrLf & _
"    DATEADD(SECOND, -1, ISNULL(s.FirstMovementDate, GETDATE()))," & vbCrLf & _
"    @ReferenceNo," & vbCrLf & _
"    s.ProductID," & vbCrLf & _
"    NULL," & vbCrLf & _
"    NULL" & vbCrLf & _
"FROM SourceRows s" & vbCrLf & _
"WHERE EXISTS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT 1" & vbCrLf & _
"    FROM dbo.StockMovement sm" & vbCrLf & _
"    WHERE sm.ProductID = s.ProductID" & vbCrLf & _
")" & vbCrLf & _
"AND NOT EXISTS" & vbCrLf & _
"(" & vbCrLf & _
"    SELECT 1" & vbCrLf & _
"    FROM dbo.StockMovement sm" & vbCrLf & _
"    WHERE sm.ProductID = s.ProductID" & vbCrLf & _
"      AND sm.MovementType = @MovementType" & vbCrLf & _
"      AND LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) = @ReferenceNo" & vbCrLf & _
");"

                    Using reconcileCommand As New SqlClient.SqlCommand(reconciliationSql, connection, transaction)
                        reconcileCommand.Parameters.AddWithValue("@DefaultWarehouseName", "المخزن الرئيسي")
                        reconcileCommand.Parameters.AddWithValue("@MovementType", CInt(StockMovementType.OpeningBalance))
                        reconcileCommand.Parameters.AddWithValue("@AdjustmentReason", LegacyTempStockReconciliationReason)
                        reconcileCommand.Parameters.AddWithValue("@ReferenceNo", LegacyTempStockReconciliationReferenceNo)
                        reconcileCommand.ExecuteNonQuery()
                    End Using

                    transaction.Commit()
                End Using
            End Using

            Return True
        Catch ex As Exception
            MessageBox.Show("تعذر تصحيح رصيد البداية للداتا القديمة." & Environment.NewLine & ex.Message, "ترقية قاعدة البيانات", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the issue list shown to the user and used by
    ''' ApplyLegacyTempStockOpeningBalanceReconciliation. When SchemaVersionHistory is missing or
    ''' has no version 24 row, the freeze time is NULL, TempTotals is empty and the table has no
    ''' rows. Movements count only when created at or before the freeze time, or when they carry the
    ''' migration reference. With Temp_Stock 20, pre-freeze movements 15 and a later sale of -3,
    ''' DifferenceQty is 5, because the later sale is ignored.
    ''' </summary>
    Private Function LoadLegacyTempStockOpeningBalanceReconciliationIssues(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction) As DataTable
        Dim result As New DataTable()

        If connection Is Nothing Then Return result
        If transaction IsNot Nothing Then
            If Not TableExists(connection, transaction, "Temp_Stock") Then Return result
        Else
            If Not TableExists(connection, Nothing, "Temp_Stock") Then Return result
        End If

        ' لا تظهر أي أصناف قبل تسجيل الترحيل رقم 24 في SchemaVersionHistory (تاريخ تجميد Temp_Stock).
        Const reconciliationSql As String =
";DECLARE @TempStockFrozenAt DATETIME = NULL;
IF OBJECT_ID(N'dbo.SchemaVersionHistory', N'U') IS NOT NULL
    SELECT @TempStockFrozenAt = AppliedAt FROM dbo.SchemaVersionHistory WHERE VersionNo = 24;
WITH TempTotals AS
(
    SELECT
        ts.ProductID,
        CAST(SUM(ISNULL(ts.Qty, 0)) AS DECIMAL(18,4)) AS TempQty
    FROM dbo.Temp_Stock ts
    WHERE @TempStockFrozenAt IS NOT NULL
    GROUP BY ts.ProductID
    HAVING ABS(SUM(ISNULL(ts.Qty, 0))) > 0.00005
),
MovementTotals AS
(
    SELECT
        sm.ProductID,
        CAST(ISNULL(SUM(ISNULL(sm.SignedQty, 0)), 0) AS DECIMAL(18,4)) AS MovementQty,
        MIN(sm.MovementDate) AS FirstMovementDate
    FROM dbo.StockMovement sm
    WHERE sm.CreatedAt <= @TempStockFrozenAt
       OR LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) = N'LEGACY-TEMP-STOCK'
    GROUP BY sm.ProductID
),
SourceRows AS
(
    SELECT
        t.ProductID,
        RTRIM(ISNULL(p.ProductCode, N'')) AS ProductCode,
        RTRIM(ISNULL(p.ProductName, N'')) AS ProductName,
        RTRIM(ISNULL(p.Barcode, N'')) AS Barcode,
        CAST(t.TempQty AS DECIMAL(18,4)) AS TempQty,
        CAST(ISNULL(m.MovementQty, 0) AS DECIMAL(18,4)) AS MovementQty,
        CAST(t.TempQty - ISNULL(m.MovementQty, 0) AS DECIMAL(18,4)) AS DifferenceQty,
        m.FirstMovementDate,
        1 AS ResolvedWarehouseID,
        COALESCE(
            (SELECT TOP 1 NULLIF(LTRIM(RTRIM(ISNULL(w.WarehouseName, N''))), N'')
             FROM dbo.Warehouses w
             WHERE w.WarehouseID = 1),
            @DefaultWarehouseName) AS ResolvedWarehouseName
    FROM TempTotals t
    LEFT OUTER JOIN MovementTotals m ON m.ProductID = t.ProductID
    LEFT OUTER JOIN dbo.Product p ON p.PID = t.ProductID
    WHERE ABS(t.TempQty - ISNULL(m.MovementQty, 0)) > 0.00005
      AND EXISTS
      (
          SELECT 1
          FROM dbo.StockMovement sm
          WHERE sm.ProductID = t.ProductID
      )
)
SELECT
    s.ProductID,
    s.ProductCode,
    s.ProductName,
    s.Barcode,
    s.TempQty,
    s.MovementQty,
    s.DifferenceQty,
    s.FirstMovementDate,
    CASE
        WHEN s.FirstMovementDate IS NULL THEN N''
        ELSE CONVERT(NVARCHAR(19), s.FirstMovementDate, 120)
    END AS FirstMovementDateText,
    s.ResolvedWarehouseID,
    s.ResolvedWarehouseName,
    N'جاهز للتصحيح' AS IssueStateText,
    CASE
        WHEN s.DifferenceQty > 0 THEN N'سيتم إضافة حركة افتتاحية موجبة لتعويض الفرق.'
        ELSE N'سيتم إضافة حركة افتتاحية سالبة لتخفيض الفرق.'
    END AS SuggestedAction
FROM SourceRows s
WHERE NOT EXISTS
(
    SELECT 1
    FROM dbo.StockMovement sm
    WHERE sm.ProductID = s.ProductID
      AND sm.MovementType = @MovementType
      AND LTRIM(RTRIM(ISNULL(sm.ReferenceNo, N''))) = @ReferenceNo
)
ORDER BY s.ProductCode, s.Barcode, s.ProductName;"

        ' Products listed must have at least one movement of any date and no existing
        ' reconciliation row. FirstMovementDate comes only from counted movements, so it is NULL
        ' when all of a product's movements came after the freeze. The literal 'LEGACY-TEMP-STOCK'
        ' in the SQL must match LegacyTempStockMigrationReferenceNo.
        Using reconcileCommand As New SqlClient.SqlCommand(reconciliationSql, connection)
            ' ADO.NET requires commands on a connection with a pending local transaction to be
            ' enlisted in it, so the apply path passes its transaction.
            If transaction IsNot Nothing Then
                reconcileCommand.Transaction = transaction
            End If
            reconcileCommand.Parameters.AddWithValue("@DefaultWarehouseName", "المخزن الرئيسي")
            reconcileCommand.Parameters.AddWithValue("@MovementType", CInt(StockMovementType.OpeningBalance))
            reconcileCommand.Parameters.AddWithValue("@ReferenceNo", LegacyTempStockReconciliationReferenceNo)

            Using adapter As New SqlClient.SqlDataAdapter(reconcileCommand)
                adapter.Fill(result)
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Sets the new barcode on this product's movement rows whose barcode is blank or equals the
    ''' old one; rows with any other barcode are left alone. With old "111" and new "222", rows
    ''' holding "111", NULL or spaces become "222" and "333" stays. Only the right side of the
    ''' stored value is trimmed before comparing.
    ''' </summary>
    Public Sub SyncProductBarcodeInStock(connectionString As String,
                                         productId As Integer,
                                         oldBarcode As String,
                                         newBarcode As String,
                                         Optional connection As SqlClient.SqlConnection = Nothing,
                                         Optional transaction As SqlClient.SqlTransaction = Nothing,
                                         Optional syncTempStock As Boolean = False)
        If productId <= 0 Then Return

        Dim useConnection As SqlClient.SqlConnection = connection
        Dim ownsConnection As Boolean = False

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            Using command As New SqlClient.SqlCommand("UPDATE dbo.StockMovement SET Barcode=@NewBarcode WHERE ProductID=@ProductID AND (RTRIM(ISNULL(Barcode,''))='' OR RTRIM(ISNULL(Barcode,''))=@OldBarcode)", useConnection)
                If transaction IsNot Nothing Then command.Transaction = transaction
                command.Parameters.AddWithValue("@ProductID", productId)
                command.Parameters.AddWithValue("@OldBarcode", (If(oldBarcode, "")).Trim())
                command.Parameters.AddWithValue("@NewBarcode", (If(newBarcode, "")).Trim())
                command.ExecuteNonQuery()
            End Using
        Finally
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Sub

    Public Sub RebuildTempStockForProduct(connectionString As String,
                                          productId As Integer,
                                          Optional connection As SqlClient.SqlConnection = Nothing,
                                          Optional transaction As SqlClient.SqlTransaction = Nothing)
        If productId <= 0 Then Return
        ' لم يعد هناك جدول تجميعي للتيمب. الرصيد محسوب مباشرةً من StockMovement.
    End Sub

    ''' <summary>
    ''' Sale movements with a referenceId are not deleted but reversed with compensating rows: by
    ''' ReferenceNo when it is non-blank, otherwise through InvoiceLifecycle. Every other case
    ''' deletes rows of the given type that match whichever of referenceNo and referenceId is
    ''' supplied. A Sale call without referenceId takes the delete path.
    ''' </summary>
    Public Sub DeleteStockMovementsByReference(connection As SqlClient.SqlConnection,
                                               transaction As SqlClient.SqlTransaction,
                                               referenceNo As String,
                                               movementType As StockMovementType,
                                               Optional referenceId As Integer? = Nothing)
        Dim safeReferenceNo As String = (If(referenceNo, String.Empty)).Trim()

        If movementType = StockMovementType.Sale AndAlso referenceId.HasValue Then
            If safeReferenceNo <> String.Empty Then
                ReverseSalesByReference(connection, transaction, safeReferenceNo, referenceId.Value, "عكس حركة بيع بسبب تعديل أو حذف الفاتورة")
            Else
                InvoiceLifecycle.ReverseInvoiceSales(connection, transaction, referenceId.Value, "عكس حركة بيع بسبب تعديل أو حذف الفاتورة", "")
            End If
            Return
        End If

        ' With neither a reference number nor an id there is nothing to match, so nothing is
        ' deleted instead of every row of that type.
        If safeReferenceNo = String.Empty AndAlso Not referenceId.HasValue Then Return

        Dim sql As String = "DELETE FROM StockMovement WHERE MovementType=@MovementType"
        ' Compares with the trimmed input; rows written through SaveStockMovement store
        ' ReferenceNo trimmed by NullIfEmpty. A Purchase call with a blank number and id 12
        ' removes every Purchase row with ReferenceID 12, whatever its ReferenceNo.
        If safeReferenceNo <> String.Empty Then sql &= " AND ReferenceNo=@ReferenceNo"
        If referenceId.HasValue Then sql &= " AND ReferenceID=@ReferenceID"

        Using cmd As New SqlClient.SqlCommand(sql, connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@MovementType", CInt(movementType))
            If safeReferenceNo <> String.Empty Then cmd.Parameters.AddWithValue("@ReferenceNo", safeReferenceNo)
            If referenceId.HasValue Then cmd.Parameters.AddWithValue("@ReferenceID", referenceId.Value)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns each product id once; DISTINCT without ORDER BY gives no set order.
    ''' </summary>
    Public Function GetMovementProductIds(connection As SqlClient.SqlConnection,
                                          transaction As SqlClient.SqlTransaction,
                                          movementType As StockMovementType,
                                          referenceId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)()

        Using cmd As New SqlClient.SqlCommand("SELECT DISTINCT ProductID FROM dbo.StockMovement WHERE MovementType=@MovementType AND ReferenceID=@ReferenceID", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@MovementType", CInt(movementType))
            cmd.Parameters.AddWithValue("@ReferenceID", referenceId)
            Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                Do While reader.Read()
                    result.Add(Convert.ToInt32(reader(0)))
                Loop
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Throws InvalidOperationException naming one product, warehouse and quantity when a (product,
    ''' warehouse, expiry month) group fails the rule stated below. Ids are reduced to distinct
    ''' positive values, and an empty set skips the query.
    ''' </summary>
    Public Sub EnsureNoNegativeStock(connection As SqlClient.SqlConnection,
                                     transaction As SqlClient.SqlTransaction,
                                     productIds As IEnumerable(Of Integer),
                                     operationText As String)
        Dim ids = productIds.Where(Function(id) id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return

        ' The integer ids are joined as text into both IN lists.
        Dim idsList As String = String.Join(",", ids)

        ' ── الفحص يأخذ في الاعتبار الكميات المعلقة لأصناف مباعة بدون رصيد ──
        ' القاعدة: الرصيد الحقيقي مضافاً إليه الكمية المعلقة في التسوية لا يجب أن يكون سالباً
        Using cmd As New SqlClient.SqlCommand(
            "SELECT TOP 1 " &
            "RTRIM(ISNULL(p.ProductName, N'')), " &
            "b.WarehouseName, " &
            "b.Qty " &
            "FROM (" &
            "SELECT sm.ProductID, sm.WarehouseID, " &
            "DATEADD(month, DATEDIFF(month, 0, sm.ExpiryDate), 0) AS ExpiryMonth, " &
            "      ISNULL(MAX(sm.WarehouseName), N'') AS WarehouseName, " &
            "      SUM(sm.SignedQty) AS Qty " &
            "      FROM dbo.StockMovement sm " &
            "      WHERE sm.ProductID IN (" & idsList & ") " &
            "      GROUP BY sm.ProductID, sm.WarehouseID, DATEADD(month, DATEDIFF(month, 0, sm.ExpiryDate), 0)" &
            ") b " &
            "LEFT JOIN (" &
            "SELECT w.ProductID, w.WarehouseID, " &
            "DATEADD(month, DATEDIFF(month, 0, w.ExpiryDate), 0) AS ExpiryMonth, " &
            "      SUM(w.RemainingBaseQty) AS PendingQty " &
            "      FROM dbo.SaleWithoutStock w " &
            "      WHERE w.ProductID IN (" & idsList & ") AND w.Status IN (0,1) " &
            "      GROUP BY w.ProductID, w.WarehouseID, DATEADD(month, DATEDIFF(month, 0, w.ExpiryDate), 0)" &
            ") s " &
            "  ON s.ProductID = b.ProductID AND ISNULL(s.WarehouseID, 0) = ISNULL(b.WarehouseID, 0) " &
            " AND ISNULL(s.ExpiryMonth, '19000101') = ISNULL(b.ExpiryMonth, '19000101') " &
            "LEFT JOIN dbo.Product p ON p.PID = b.ProductID " &
            "WHERE b.Qty + ISNULL(s.PendingQty, 0) < -0.0001", connection)
            ' Pending rows count only with Status 0 or 1. NULL warehouses are matched as 0 and
            ' NULL expiry months as 19000101. Movements summing -4 with 3 pending give -1, which
            ' is below -0.0001 and throws; 5 pending gives +1 and passes. TOP 1 without ORDER BY
            ' means any one failing group may be reported. Both strings are wrapped in ISNULL, so
            ' GetString never meets DBNull.
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            Using reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                If reader.Read() Then
                    Throw New InvalidOperationException(
                        "لا يمكن " & operationText & " لأن رصيد الصنف سيصبح بالسالب (تم بيع أو صرف جزء من الكمية)." & Environment.NewLine &
                        "الصنف: " & reader.GetString(0) & Environment.NewLine &
                        "المخزن: " & reader.GetString(1) & Environment.NewLine &
                        "الرصيد بعد العملية بالصغرى: " & Convert.ToDecimal(reader(2)).ToString("0.####"))
                End If
            End Using
        End Using
    End Sub

    ''' <summary>يعكس جميع حركات البيع المرتبطة بفاتورة محددة إذا لم يتم عكسها مسبقاً.</summary>
    Private Sub ReverseSalesByReference(connection As SqlClient.SqlConnection,
                                        transaction As SqlClient.SqlTransaction,
                                        referenceNo As String,
                                        referenceId As Integer,
                                        reason As String)
        ' Copies each type 1 row of the invoice as a type 5 row with the sign flipped, so -3
        ' becomes SignedQty +3 and Qty 3. ReversesMovementID points at the original, and the NOT
        ' EXISTS on it makes repeated calls add nothing. UPDLOCK and HOLDLOCK keep the originals
        ' locked until the transaction ends, so a concurrent reversal of the same invoice waits.
        ' This insert bypasses SaveStockMovement, so it writes no AccountingStockValue row.
        Using cmd As New SqlClient.SqlCommand(
            vbCrLf &
            "INSERT dbo.StockMovement(WarehouseID,WarehouseName,ProductID,Barcode,Qty,SignedQty,ExpiryDate,BatchNo," & vbCrLf &
            " MovementType,AdjustmentReason,MovementDate,ReferenceNo,ReferenceID,UserID,EmployeeID,ReversesMovementID,AuditPC)" & vbCrLf &
            "SELECT m.WarehouseID,m.WarehouseName,m.ProductID,m.Barcode,ABS(m.SignedQty),-m.SignedQty,m.ExpiryDate,m.BatchNo," & vbCrLf &
            " 5,@Reason + N' | الحركة الأصلية: ' + CONVERT(nvarchar(20),m.MovementID),GETDATE(),m.ReferenceNo,m.ReferenceID,NULL,NULL,m.MovementID,HOST_NAME()" & vbCrLf &
            "FROM dbo.StockMovement m WITH(UPDLOCK,HOLDLOCK)" & vbCrLf &
            "WHERE m.ReferenceID=@ReferenceID AND m.ReferenceNo=@ReferenceNo AND m.MovementType=1" & vbCrLf &
            "AND NOT EXISTS(SELECT 1 FROM dbo.StockMovement r WHERE r.ReversesMovementID=m.MovementID);", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@ReferenceID", referenceId)
            cmd.Parameters.AddWithValue("@ReferenceNo", referenceNo)
            cmd.Parameters.AddWithValue("@Reason", reason)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The one place that writes a movement row. The order is: expiry-tracking check, signed
    ''' quantity, warehouse id from name, expiry resolution, sale stock check, then insert. The
    ''' stock check uses the resolved expiry and warehouse, so it must come after both.
    ''' </summary>
    Public Sub SaveStockMovement(connection As SqlClient.SqlConnection,
                                 transaction As SqlClient.SqlTransaction,
                                 movementType As StockMovementType,
                                 productId As Integer,
                                 qty As Decimal,
                                 movementDate As Date,
                                 Optional warehouseName As String = "",
                                 Optional barcode As String = "",
                                 Optional expiryDate As Object = Nothing,
                                 Optional batchNo As String = "",
                                 Optional adjustmentReason As String = "",
                                 Optional referenceNo As String = "",
                                 Optional referenceId As Integer? = Nothing,
                                 Optional warehouseId As Integer? = Nothing,
                                 Optional userId As String = "",
                                 Optional employeeId As Integer? = Nothing,
                                 Optional forceExpiryDate As Boolean = False,
                                 Optional allowSaleWithoutStock As Boolean = False,
                                 Optional allowMissingExpiry As Boolean = False)
        Dim absoluteQty As Decimal = Math.Abs(qty)
        ' البيع بدون رصيد أو السماح بغياب الصلاحية: لا يلزم تاريخ صلاحية ما لم يُمرَّر تاريخ
        Dim isUnmanagedSale As Boolean = allowSaleWithoutStock AndAlso movementType = StockMovementType.Sale
        ' Runs unless the call is an unmanaged sale or allows missing expiry and also passes no
        ' expiry. When an expiry is given, the check returns at once, so in practice it only
        ' throws for products that track expiry and got none.
        If Not (isUnmanagedSale OrElse allowMissingExpiry) OrElse
           Not NormalizeDbValue(expiryDate) Is DBNull.Value Then
            EnsureTrackedProductHasExpiryDate(connection, transaction, productId, expiryDate)
        End If
        ' في وضعية Adjustment تكون الكمية فرقاً مباشراً بقيمة موجبة أو سالبة
        Dim signedQty As Decimal
        ' Adjustment -2 stores Qty 2 and SignedQty -2. A Sale of 2 or -2 stores SignedQty -2
        ' through GetSignedQty.
        If movementType = StockMovementType.Adjustment Then
            signedQty = qty ' Direct delta: positive adds, negative subtracts
        Else
            signedQty = GetSignedQty(movementType, absoluteQty)
        End If

        Dim finalWarehouseId As Integer? = warehouseId
        ' The name is looked up only when no id was given and a name was supplied.
        If Not finalWarehouseId.HasValue AndAlso connection IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(warehouseName) Then
            finalWarehouseId = WarehouseHelper.GetWarehouseIdByName(warehouseName, connection, transaction)
        End If

        Dim finalExpiryDate As Object
        ' forceExpiryDate keeps the expiry as given even for products that do not track expiry.
        ' Otherwise such products get NULL. The value is stored as given, and balance queries
        ' later group it by month.
        If forceExpiryDate Then
            finalExpiryDate = NormalizeDbValue(expiryDate)
        Else
            finalExpiryDate = ResolveExpiryDateForProduct(connection, transaction, productId, expiryDate)
        End If
        ' البيع العادي يتطلب رصيداً كافياً؛ البيع بدون رصيد معفى من الفحص
        If movementType = StockMovementType.Sale AndAlso Not allowSaleWithoutStock Then
            ' For a product whose expiry was resolved to NULL, the filter cannot be parsed, so the
            ' check runs against the product's total stock.
            EnsureEnoughStockForSale(connection, transaction, productId, absoluteQty, finalExpiryDate, finalWarehouseId)
        End If

        ' After the insert, SCOPE_IDENTITY gives the new MovementID. For types 5 and 6 the row's
        ' value is SignedQty × base cost, rounded to 2 places. Base cost is CostFinalPrice, or
        ' CostPrice when that is 0 or NULL, divided by the purchase-unit factor. Price 120, unit
        ' 'Large', SmallUnitQty 24 and LargeUnitQty 2 give factor 12, cost 10, and a SignedValue
        ' of -30 for -3. A NULL or non-positive cost writes no row.
        Const sql As String = "INSERT INTO StockMovement (WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate, BatchNo, MovementType, AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, EmployeeID, AuditPC) VALUES (@WarehouseID, @WarehouseName, @ProductID, @Barcode, @Qty, @SignedQty, @ExpiryDate, @BatchNo, @MovementType, @AdjustmentReason, @MovementDate, @ReferenceNo, @ReferenceID, @UserID, @EmployeeID, HOST_NAME()); DECLARE @movement int=CONVERT(int,SCOPE_IDENTITY()); IF @MovementType IN(5,6) AND OBJECT_ID('dbo.AccountingStockValue','U') IS NOT NULL INSERT dbo.AccountingStockValue(MovementID,SignedValue,BaseUnitCost) SELECT @movement,ROUND(@SignedQty*v.BaseCost,2),v.BaseCost FROM (SELECT COALESCE(NULLIF(CostFinalPrice,0),CostPrice) / NULLIF(CASE DefaultPurchaseUnit WHEN 'Small' THEN 1.0 WHEN 'Medium' THEN SmallUnitQty/NULLIF(MediumUnitQty,0) WHEN 'Large' THEN SmallUnitQty/NULLIF(LargeUnitQty,0) END,0) BaseCost FROM dbo.Product WHERE PID=@ProductID) v WHERE v.BaseCost>0;"
        Using saveCommand As New SqlClient.SqlCommand(sql, connection)
            If transaction IsNot Nothing Then
                saveCommand.Transaction = transaction
            End If

            saveCommand.Parameters.AddWithValue("@WarehouseID", If(finalWarehouseId.HasValue, DirectCast(finalWarehouseId.Value, Object), DBNull.Value))
            saveCommand.Parameters.AddWithValue("@WarehouseName", NullIfEmpty(warehouseName))
            saveCommand.Parameters.AddWithValue("@ProductID", productId)
            saveCommand.Parameters.AddWithValue("@Barcode", NullIfEmpty(barcode))
            saveCommand.Parameters.AddWithValue("@Qty", absoluteQty)
            saveCommand.Parameters.AddWithValue("@SignedQty", signedQty)
            saveCommand.Parameters.AddWithValue("@ExpiryDate", finalExpiryDate)
            saveCommand.Parameters.AddWithValue("@BatchNo", NullIfEmpty(batchNo))
            saveCommand.Parameters.AddWithValue("@MovementType", CInt(movementType))
            saveCommand.Parameters.AddWithValue("@AdjustmentReason", NullIfEmpty(adjustmentReason))
            saveCommand.Parameters.AddWithValue("@MovementDate", movementDate)
            saveCommand.Parameters.AddWithValue("@ReferenceNo", NullIfEmpty(referenceNo))
            saveCommand.Parameters.AddWithValue("@ReferenceID", If(referenceId.HasValue, DirectCast(referenceId.Value, Object), DBNull.Value))
            saveCommand.Parameters.AddWithValue("@UserID", NullIfEmpty(userId))
            ' Employee ids of 0 or less are stored as NULL.
            saveCommand.Parameters.AddWithValue("@EmployeeID", If(employeeId.HasValue AndAlso employeeId.Value > 0, DirectCast(employeeId.Value, Object), DBNull.Value))
            saveCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Throws when the sale would exceed stock in the resolved expiry month and warehouse, with a
    ''' tolerance of 0.0001. If the month covers the sale but some sale-without-stock quantity is
    ''' pending, the total across all months must cover it too. Month stock 5 for a request of 4
    ''' passes the first test; with 2 pending, a total of 3 throws and a total of 6 passes. The
    ''' pending amount is only tested for being above 0, not subtracted.
    ''' </summary>
    Private Sub EnsureEnoughStockForSale(connection As SqlClient.SqlConnection,
                                         transaction As SqlClient.SqlTransaction,
                                         productId As Integer,
                                         requestedQty As Decimal,
                                         expiryDate As Object,
                                         warehouseId As Integer?)
        ' Nothing to check for an invalid product or a non-positive quantity.
        If productId <= 0 OrElse requestedQty <= 0D Then Return

        ' فحص الرصيد الفعلي (بدون SaleWithoutStock) — يجب أن يغطي الكمية المطلوبة
        Dim actualStock As Decimal = ExecuteStockBalanceScalar(
            connection,
            transaction,
            "dbo.StockMovement",
            "SignedQty",
            productId,
            expiryDate,
            warehouseId,
            warehouseId.HasValue AndAlso warehouseId.Value > 0)

        ' Stock 2.99995 against a request of 3 gives 3.00005 >= 3, so the sale passes.
        If (actualStock + 0.0001D) >= requestedQty Then
            Dim salePendingQty As Decimal = SaleWithoutStockHelper.GetPendingSaleWithoutStockQty(connection, transaction, productId, warehouseId)
            If salePendingQty > 0D Then
                Dim actualAllBatches As Decimal = ExecuteStockBalanceScalar(
                    connection, transaction, "dbo.StockMovement", "SignedQty",
                    productId, Nothing, warehouseId,
                    warehouseId.HasValue AndAlso warehouseId.Value > 0)
                If (actualAllBatches + 0.0001D) >= requestedQty Then Return
                Throw New InvalidOperationException(
                    "لا يمكن حفظ البيع لأن جزءًا من رصيد الصنف محجوز " &
                    "لتسوية أصناف مباعة بدون رصيد." & Environment.NewLine &
                    "الرصيد الفعلي للصنف في المخزن: " & actualAllBatches.ToString("0.####"))
            End If
            Return
        End If

        Throw New InvalidOperationException("لا يمكن حفظ البيع لأن الكمية المطلوبة أكبر من الرصيد الصافي المتاح لهذا الصنف.")
    End Sub

    ''' <summary>
    ''' Throws when no expiry was passed for a product that tracks expiry. If product_has_expire
    ''' exists, its value decides tracking; otherwise a non-blank Product.ExpiryDate means tracking.
    ''' A product id with no Product row counts as not tracking and passes.
    ''' </summary>
    Private Sub EnsureTrackedProductHasExpiryDate(connection As SqlClient.SqlConnection,
                                                  transaction As SqlClient.SqlTransaction,
                                                  productId As Integer,
                                                  expiryDate As Object)
        If productId <= 0 Then Return
        If Not NormalizeDbValue(expiryDate) Is DBNull.Value Then Return

        Dim productCode As String = ""
        Dim productName As String = ""
        Dim hasExpiryTracking As Boolean = False

        ' The product_has_expire branch is added only after TableHasColumn confirms the column
        ' exists, so the query still compiles on older schemas. When it is added, its COL_LENGTH
        ' test is true and a NULL flag counts as 0.
        Using command As New SqlClient.SqlCommand("SELECT TOP 1 RTRIM(ISNULL(ProductCode, N'')) AS ProductCode, RTRIM(ISNULL(ProductName, N'')) AS ProductName, CASE " & _
            If(TableHasColumn(connection, transaction, "Product", "product_has_expire"), "    WHEN COL_LENGTH('dbo.Product','product_has_expire') IS NOT NULL THEN ISNULL(product_has_expire, 0) ", "") & _
            "    WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), ExpiryDate), ''))), '') IS NULL THEN 0 " & _
            "    ELSE 1 END AS HasExpiryTracking FROM dbo.Product WHERE PID=@ProductID", connection)
            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If

            command.Parameters.AddWithValue("@ProductID", productId)

            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                If reader.Read() Then
                    productCode = (If(reader("ProductCode"), "")).ToString().Trim()
                    productName = (If(reader("ProductName"), "")).ToString().Trim()
                    hasExpiryTracking = Convert.ToInt32(Val(reader("HasExpiryTracking").ToString())) > 0
                End If
            End Using
        End Using

        If Not hasExpiryTracking Then Return

        ' Name "Milk" with code "A1" shows as "Milk (A1)"; only a code shows the code; neither
        ' shows the generic text.
        Dim displayName As String = productName
        If displayName = "" Then
            displayName = productCode
        ElseIf productCode <> "" Then
            displayName = displayName & " (" & productCode & ")"
        End If

        If displayName = "" Then displayName = "هذا الصنف"
        Throw New InvalidOperationException(displayName & " محدد له تاريخ صلاحية في كارت الصنف، ولا يمكن حفظ الحركة بدون تاريخ صلاحية.")
    End Sub

    ''' <summary>
    ''' Returns DBNull when no expiry was given, or when the product does not track expiry or has no
    ''' Product row. Otherwise it returns the given value unchanged. Tracking is decided by the same
    ''' test as EnsureTrackedProductHasExpiryDate.
    ''' </summary>
    Private Function ResolveExpiryDateForProduct(connection As SqlClient.SqlConnection,
                                                 transaction As SqlClient.SqlTransaction,
                                                 productId As Integer,
                                                 expiryDate As Object) As Object
        Dim normalizedExpiryDate As Object = NormalizeDbValue(expiryDate)
        If normalizedExpiryDate Is DBNull.Value OrElse productId <= 0 Then
            Return normalizedExpiryDate
        End If

        Dim sql As String = "SELECT TOP 1 CASE " &
                              If(TableHasColumn(connection, transaction, "Product", "product_has_expire"), "    WHEN COL_LENGTH('dbo.Product','product_has_expire') IS NOT NULL THEN ISNULL(product_has_expire, 0) ", "") &
                              "    WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), ExpiryDate), ''))), '') IS NULL THEN 0 " &
                              "    ELSE 1 END " &
                              "FROM dbo.Product WHERE PID=@ProductID"

        Using command As New SqlClient.SqlCommand(sql, connection)
            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If

            command.Parameters.AddWithValue("@ProductID", productId)
            Dim hasExpiryTrackingValue As Object = command.ExecuteScalar()

            If hasExpiryTrackingValue Is Nothing OrElse hasExpiryTrackingValue Is DBNull.Value OrElse
               Convert.ToInt32(Val(hasExpiryTrackingValue.ToString())) <= 0 Then
                Return DBNull.Value
            End If

            Return normalizedExpiryDate
        End Using
    End Function

    ''' <summary>
    ''' Builds and runs a SUM over qtyColumn for one product. Inside a transaction, UPDLOCK and
    ''' HOLDLOCK keep the summed rows and their range locked until commit, so a concurrent sale of
    ''' the same product waits between check and insert. The expiry condition is added only when the
    ''' table has ExpiryDate and the filter parses.
    ''' </summary>
    Private Function ExecuteStockBalanceScalar(connection As SqlClient.SqlConnection,
                                               transaction As SqlClient.SqlTransaction,
                                               tableName As String,
                                               qtyColumn As String,
                                               productId As Integer,
                                               expiryDate As Object,
                                               warehouseId As Integer?,
                                               useWarehouseFilter As Boolean) As Decimal
        Dim tableHasExpiryColumn As Boolean = False
        Dim normalizedExpiry As Object = DBNull.Value

        ' The "dbo." prefix is removed because INFORMATION_SCHEMA stores bare table names.
        If TableHasColumn(connection, transaction, tableName.Replace("dbo.", ""), "ExpiryDate") Then
            tableHasExpiryColumn = TryNormalizeExpiryFilterValue(expiryDate, normalizedExpiry)
        End If

        Dim sql = "SELECT ISNULL(SUM(" & qtyColumn & "),0) FROM " & tableName &
                  If(transaction IsNot Nothing, " WITH(UPDLOCK,HOLDLOCK) ", " ") &
                  "WHERE ProductID=@ProductID "

        If useWarehouseFilter Then
            sql &= " AND WarehouseID=@WarehouseID"
        End If

        If tableHasExpiryColumn Then
            sql &= " AND ((ExpiryDate>=@ExpiryMonth AND ExpiryDate<@ExpiryNextMonth) OR (ExpiryDate IS NULL AND @ExpiryMonth IS NULL))"
        End If

        Using balanceCommand As New SqlClient.SqlCommand(sql, connection)
            If transaction IsNot Nothing Then
                balanceCommand.Transaction = transaction
            End If

            balanceCommand.Parameters.AddWithValue("@ProductID", productId)
            If useWarehouseFilter Then
                balanceCommand.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
            End If
            If tableHasExpiryColumn Then
                Dim expiryMonth As Object = DBNull.Value
                Dim expiryNextMonth As Object = DBNull.Value
                ' A filter on the 17th gives the range from the 1st of that month up to, but not
                ' including, the 1st of the next, so an expiry on the 31st is counted.
                If Not normalizedExpiry Is DBNull.Value Then
                    Dim parsedDate As Date = Convert.ToDateTime(normalizedExpiry)
                    expiryMonth = New Date(parsedDate.Year, parsedDate.Month, 1)
                    expiryNextMonth = CDate(expiryMonth).AddMonths(1)
                End If
                balanceCommand.Parameters.Add("@ExpiryMonth", SqlDbType.DateTime).Value = expiryMonth
                balanceCommand.Parameters.Add("@ExpiryNextMonth", SqlDbType.DateTime).Value = expiryNextMonth
            End If

            Return CDec(Val(balanceCommand.ExecuteScalar()))
        End Using
    End Function

    ''' <summary>
    ''' Returns non-zero balances by expiry month, ordered by month with the NULL-expiry bucket
    ''' last. Rows +10 and -4 on two days of one month plus +3 with no expiry give [month start: 6,
    ''' NULL: 3]. Unlike the scalar query, it takes no update locks.
    ''' </summary>
    Private Function ExecuteExpiryBalancesQuery(connection As SqlClient.SqlConnection,
                                                transaction As SqlClient.SqlTransaction,
                                                tableName As String,
                                                qtyColumn As String,
                                                productId As Integer,
                                                warehouseId As Integer?,
                                                useWarehouseFilter As Boolean) As List(Of StockExpiryBalanceRow)
        Dim result As New List(Of StockExpiryBalanceRow)()
        Dim tableHasExpiryColumn As Boolean = TableHasColumn(connection, transaction, tableName.Replace("dbo.", ""), "ExpiryDate")

        ' Without an expiry column everything falls into one NULL bucket, left out when the total
        ' is 0.
        If Not tableHasExpiryColumn Then
            Dim totalBalance = ExecuteStockBalanceScalar(connection, transaction, tableName, qtyColumn, productId, DBNull.Value, warehouseId, useWarehouseFilter)
            If totalBalance <> 0D Then
                result.Add(New StockExpiryBalanceRow With {
                           .ExpiryDate = DBNull.Value,
                           .Qty = totalBalance})
            End If
            Return result
        End If

        Dim monthExpr As String = "DATEADD(month,DATEDIFF(month,0,ExpiryDate),0)"
        Dim sql As String = "SELECT " & monthExpr & " AS ExpiryDate, CAST(ISNULL(SUM(" & qtyColumn & "),0) AS DECIMAL(18,4)) AS Qty" &
                            " FROM " & tableName &
                            " WHERE ProductID=@ProductID "

        If useWarehouseFilter Then
            sql &= " AND WarehouseID=@WarehouseID"
        End If

        ' HAVING drops months that net to 0.
        sql &= " GROUP BY " & monthExpr & " HAVING ISNULL(SUM(" & qtyColumn & "),0) <> 0" &
               " ORDER BY CASE WHEN " & monthExpr & " IS NULL THEN 1 ELSE 0 END, " & monthExpr

        Using command As New SqlClient.SqlCommand(sql, connection)
            If transaction IsNot Nothing Then
                command.Transaction = transaction
            End If

            command.Parameters.AddWithValue("@ProductID", productId)
            If useWarehouseFilter Then
                command.Parameters.AddWithValue("@WarehouseID", warehouseId.Value)
            End If

            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    result.Add(New StockExpiryBalanceRow With {
                        .ExpiryDate = If(reader("ExpiryDate") Is DBNull.Value, DBNull.Value, reader("ExpiryDate")),
                        .Qty = CDec(Val(reader("Qty")))})
                Loop
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Case Else catches every settlement, inventory and write-off kind, and any undefined value,
    ''' as Adjustment. The branch-transfer and sale-without-stock types are never produced here.
    ''' </summary>
    Private Function ResolveMovementType(changeType As UnifiedStockChangeType) As StockMovementType
        Select Case changeType
            Case UnifiedStockChangeType.Purchase
                Return StockMovementType.Purchase
            Case UnifiedStockChangeType.Sale
                Return StockMovementType.Sale
            Case UnifiedStockChangeType.PurchaseReturn
                Return StockMovementType.PurchaseReturn
            Case UnifiedStockChangeType.SalesReturn
                Return StockMovementType.SalesReturn
            Case UnifiedStockChangeType.OpeningBalance
                Return StockMovementType.OpeningBalance
            Case UnifiedStockChangeType.TransferIn
                Return StockMovementType.TransferToWarehouse
            Case UnifiedStockChangeType.TransferOut
                Return StockMovementType.TransferFromWarehouse
            Case Else
                Return StockMovementType.Adjustment
        End Select
    End Function

    ''' <summary>
    ''' Adjustment kinds get a fixed English prefix. InventoryDecrease with " broken " becomes
    ''' "Inventory count decrease - broken", and a blank reason leaves only the prefix. Other kinds
    ''' return the trimmed reason, which SaveStockMovement stores as NULL when blank.
    ''' </summary>
    Private Function NormalizeAdjustmentReason(changeType As UnifiedStockChangeType, adjustmentReason As String) As String
        Dim cleanReason As String = (If(adjustmentReason, "")).Trim()

        Select Case changeType
            Case UnifiedStockChangeType.StockSettlementIncrease
                Return PrefixReason("Stock settlement increase", cleanReason)
            Case UnifiedStockChangeType.StockSettlementDecrease
                Return PrefixReason("Stock settlement decrease", cleanReason)
            Case UnifiedStockChangeType.InventoryIncrease
                Return PrefixReason("Inventory count increase", cleanReason)
            Case UnifiedStockChangeType.InventoryDecrease
                Return PrefixReason("Inventory count decrease", cleanReason)
            Case UnifiedStockChangeType.ExpiredWriteOff
                Return PrefixReason("Expired stock write-off", cleanReason)
            Case Else
                Return cleanReason
        End Select
    End Function

    Private Function PrefixReason(prefix As String, reason As String) As String
        ' A blank reason yields the prefix alone, with no trailing " - ".
        If String.IsNullOrWhiteSpace(reason) Then Return prefix
        Return prefix & " - " & reason.Trim()
    End Function

    ''' <summary>
    ''' Deletes the product's OpeningBalance rows, limited to referenceId when given. Without it,
    ''' every opening row of the product goes, including rows from the legacy migration and
    ''' reconciliation. Opens its own connection only when none is passed.
    ''' </summary>
    Private Sub UsingOpeningMovementDelete(connectionString As String, productId As Integer, referenceId As Integer?, connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction)
        Dim ownsConnection As Boolean = False
        Dim useConnection As SqlClient.SqlConnection = connection

        Try
            If useConnection Is Nothing Then
                useConnection = New SqlClient.SqlConnection(connectionString)
                useConnection.Open()
                ownsConnection = True
            End If

            Dim sql As String = "DELETE FROM dbo.StockMovement WHERE ProductID=@ProductID AND MovementType=@MovementType"
            If referenceId.HasValue Then
                sql &= " AND ReferenceID=@ReferenceID"
            End If

            Using command As New SqlClient.SqlCommand(sql, useConnection)
                If transaction IsNot Nothing Then command.Transaction = transaction
                command.Parameters.AddWithValue("@ProductID", productId)
                command.Parameters.AddWithValue("@MovementType", CInt(StockMovementType.OpeningBalance))
                If referenceId.HasValue Then
                    command.Parameters.AddWithValue("@ReferenceID", referenceId.Value)
                End If
                command.ExecuteNonQuery()
            End Using
        Finally
            If ownsConnection AndAlso useConnection IsNot Nothing Then
                useConnection.Close()
                useConnection.Dispose()
            End If
        End Try
    End Sub

    Private Function TableHasColumn(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, columnName As String) As Boolean
        ' Including server and database in the key keeps databases on different servers from
        ' sharing entries.
        Dim cacheKey As String = connection.DataSource & "|" & connection.Database & "|" & tableName & "|" & columnName
        SyncLock _knownColumns
            If _knownColumns.Contains(cacheKey) Then Return True
        End SyncLock

        ' Filters by table name only, not schema, so a same-named table in another schema also
        ' counts.
        Using columnCommand As New SqlClient.SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName", connection)
            If transaction IsNot Nothing Then columnCommand.Transaction = transaction
            columnCommand.Parameters.AddWithValue("@TableName", tableName)
            columnCommand.Parameters.AddWithValue("@ColumnName", columnName)
            Dim exists As Boolean = Convert.ToInt32(columnCommand.ExecuteScalar()) > 0
            If exists Then
                ' The lock is not held during the query, so two threads may both query; at worst
                ' both add the same key, which HashSet ignores.
                SyncLock _knownColumns
                    _knownColumns.Add(cacheKey)
                End SyncLock
            End If
            Return exists
        End Using
    End Function

    ''' <summary>
    ''' Checks the dbo schema only and is not cached, so it queries on every call.
    ''' </summary>
    Private Function TableExists(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String) As Boolean
        Using tableCommand As New SqlClient.SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME=@TableName", connection)
            If transaction IsNot Nothing Then tableCommand.Transaction = transaction
            tableCommand.Parameters.AddWithValue("@TableName", tableName)
            Return Convert.ToInt32(tableCommand.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Outbound types return a negative amount: Sale 3 gives -3, BranchTransferIn 3 gives +3.
    ''' Adjustment falls under Case Else, but SaveStockMovement does not call this for Adjustment.
    ''' </summary>
    Private Function GetSignedQty(movementType As StockMovementType, qty As Decimal) As Decimal
        Select Case movementType
            Case StockMovementType.Sale, StockMovementType.PurchaseReturn, StockMovementType.TransferFromWarehouse, StockMovementType.BranchTransferOut
                Return -Math.Abs(qty)
            Case Else
                Return Math.Abs(qty)
        End Select
    End Function

    ''' <summary>
    ''' Blank or whitespace becomes DBNull so the column stores NULL; other text is trimmed, so "
    ''' A12 " is stored as "A12".
    ''' </summary>
    Private Function NullIfEmpty(value As String) As Object
        If String.IsNullOrWhiteSpace(value) Then
            Return DBNull.Value
        End If

        Return value.Trim()
    End Function

    ''' <summary>
    ''' Returns True with a midnight date when value is a date, a month/year string, or text that
    ''' parses as a date in the invariant or current culture. Month/year text such as "7/" followed
    ''' by a year gives the 1st of July of that year. Nothing, DBNull, blank or unparseable input
    ''' returns False and leaves DBNull.
    ''' </summary>
    Private Function TryNormalizeExpiryFilterValue(value As Object, ByRef normalizedValue As Object) As Boolean
        normalizedValue = DBNull.Value

        If value Is Nothing OrElse value Is DBNull.Value Then
            Return False
        End If

        If TypeOf value Is Date OrElse TypeOf value Is DateTime Then
            normalizedValue = DirectCast(value, DateTime).Date
            Return True
        End If

        Dim trimmedValue As String = value.ToString().Trim()
        If trimmedValue = "" Then Return False

        Dim result As DateTime
        If DateTime.TryParseExact(trimmedValue, {"MM/yyyy", "M/yyyy"}, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result) Then
            normalizedValue = New DateTime(result.Year, result.Month, 1)
            Return True
        End If

        If DateTime.TryParse(trimmedValue, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, result) OrElse
           DateTime.TryParse(trimmedValue, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.DateTimeStyles.None, result) Then
            normalizedValue = result.Date
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Nothing and DBNull both become DBNull; every other value passes through unconverted.
    ''' </summary>
    Private Function NormalizeDbValue(value As Object) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then
            Return DBNull.Value
        End If

        Return value
    End Function

    ''' <summary>
    ''' Typed form of one SearchStockRows row; ExpiryDate defaults to DBNull, the same marker the
    ''' queries use for no expiry.
    ''' </summary>
    Public Class StockSearchRow
        Public Property ProductID As Integer
        Public Property ProductCode As String = ""
        Public Property ProductName As String = ""
        Public Property Barcode As String = ""
        Public Property ExpiryDate As Object = DBNull.Value
        Public Property Qty As Decimal
    End Class

    ''' <summary>
    ''' One month bucket: ExpiryDate is a first-of-month date, or DBNull for stock without expiry.
    ''' Qty is the signed sum, and the queries never return it as 0.
    ''' </summary>
    Public Class StockExpiryBalanceRow
        Public Property ExpiryDate As Object = DBNull.Value
        Public Property Qty As Decimal
    End Class
End Module
