' Moves migrated opening stock from the temp table #MigrationOpeningStockStage into stock
' movements and posts a matching debit and credit pair to LedgerBook. It also provides schema
' probes and the routine that clears the target database before migration.
' ExecuteOpeningStockStageUpsert fills ProductID on the stage rows, and
' RebuildOpeningStockLedgerEntries reads that column, so the ledger step runs after the upsert on
' the same connection and transaction. The reset path finds which listed tables exist and refuses
' to start when outside tables referencing them hold rows. It then disables constraints, clears
' transactional tables before master tables, and re-enables constraints in a Finally block. Most
' probes return an empty set, False or zero for a null connection or blank name instead of
' querying.
Imports System.Data.SqlClient

Partial Public Class frmDataMigrationCenter
    Inherits Form

    ''' <summary>
    ''' Runs as one batch and returns how many staged rows were inserted and how many were skipped.
    ''' Product and warehouse names in the database are upper-cased and stripped of spaces, tabs,
    ''' line feeds and carriage returns, then compared with ProductCodeKey and WarehouseNameKey. The
    ''' stage keys must be built the same way: a warehouse named " Main Store" only matches the key
    ''' "MAINSTORE".
    ''' </summary>
    Private Function ExecuteOpeningStockStageUpsert(connection As SqlConnection, transaction As SqlTransaction) As (InsertedCount As Integer, SkippedCount As Integer)
        ' Error 50001 is raised before anything is deleted if a nonzero row's warehouse key is
        ' empty or matches zero or several warehouses; the message names the first such warehouse.
        ' Because of that check, the inner warehouse join gives a WarehouseID to every inserted
        ' row. Error 50002 blocks a rerun when earlier rows with this reference exist and any
        ' movement of another type exists. Rows whose product code matches nothing are counted as
        ' skipped. Zero-quantity rows are neither inserted nor counted. A Qty of -5 is stored as
        ' Qty 5 and SignedQty -5.
        Dim sql As String =
"
DECLARE @BadWarehouse nvarchar(100);
SELECT TOP(1) @BadWarehouse=COALESCE(NULLIF(s.WarehouseName,N''),N'(بدون اسم)')
FROM #MigrationOpeningStockStage s
WHERE s.Qty<>0 AND (s.WarehouseNameKey=N'' OR
 (SELECT COUNT(*) FROM dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK)
 WHERE UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(w.WarehouseName,N''))),N' ',N''),CHAR(9),N''),CHAR(10),N''),CHAR(13),N''))=s.WarehouseNameKey)<>1);
IF @BadWarehouse IS NOT NULL
BEGIN
 DECLARE @WarehouseError nvarchar(2048)=N'لم يتم نقل أرصدة الأصناف: المخزن غير موجود أو اسمه متكرر في قاعدة الاستقبال: '+@BadWarehouse+N'. انقل المخازن وطابق أسماءها أولًا.';
 THROW 50001,@WarehouseError,1;
END;

-- Re-running the migration replaces the old opening rows with the source's balances. Once the new
-- program has recorded other movements, those balances would bring back stock that was already sold.
IF EXISTS (SELECT 1 FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) WHERE MovementType = @MovementType AND ISNULL(ReferenceNo, N'') = @ReferenceNo)
   AND EXISTS (SELECT 1 FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) WHERE MovementType <> @MovementType)
BEGIN
 THROW 50002, N'لم يتم إعادة نقل أرصدة الأصناف: البرنامج الجديد فيه حركات بيع أو شراء أو تسوية بعد التحويل السابق، وإعادة النقل هترجّع رصيد اتباع بالفعل. استخدم الجرد أو التسوية بدلًا من إعادة التحويل.', 1;
END;

DELETE FROM dbo.StockMovement
WHERE MovementType = @MovementType
  AND ISNULL(ReferenceNo, N'') = @ReferenceNo;

UPDATE s
SET s.ProductID = p.PID,
    s.Barcode = LTRIM(RTRIM(ISNULL(p.Barcode, N'')))
FROM #MigrationOpeningStockStage s
INNER JOIN dbo.Product p
    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(p.ProductCode, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.ProductCodeKey;

UPDATE s
SET s.WarehouseID = w.WarehouseID,
    s.ResolvedWarehouseName = LTRIM(RTRIM(w.WarehouseName))
FROM #MigrationOpeningStockStage s
INNER JOIN dbo.Warehouses w WITH(UPDLOCK,HOLDLOCK)
    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(w.WarehouseName, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.WarehouseNameKey;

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
SELECT
    s.WarehouseID,
    NULLIF(s.ResolvedWarehouseName, N''),
    s.ProductID,
    NULLIF(LTRIM(RTRIM(ISNULL(s.Barcode, N''))), N''),
    ABS(s.Qty),
    s.Qty,
    s.ExpiryDate,
    NULL,
    @MovementType,
    @AdjustmentReason,
    s.MovementDate,
    @ReferenceNo,
    NULL,
    N'Admin',
    NULL
FROM #MigrationOpeningStockStage s
WHERE s.ProductID IS NOT NULL
  AND s.Qty <> 0;

SELECT
    (SELECT COUNT(1) FROM #MigrationOpeningStockStage WHERE ProductID IS NOT NULL AND Qty <> 0) AS InsertedCount,
    (SELECT COUNT(1) FROM #MigrationOpeningStockStage WHERE ProductID IS NULL AND Qty <> 0) AS SkippedCount;"

        Using cmd As New SqlCommand(sql, connection, transaction)
            ' A timeout of zero removes the time limit, because the batch scans the whole stage
            ' table several times.
            cmd.CommandTimeout = 0
            ' One parameter drives the rerun guard, the delete filter and the inserted rows.
            ' Changing the value changes which existing rows count as earlier opening stock and
            ' get replaced.
            cmd.Parameters.AddWithValue("@MovementType", 6)
            ' The same reference number is the LedgerNo that RebuildOpeningStockLedgerEntries
            ' deletes and reposts, which ties the stock rows to their ledger pair.
            cmd.Parameters.AddWithValue("@ReferenceNo", MigrationOpeningStockReferenceNo)
            cmd.Parameters.AddWithValue("@AdjustmentReason", MigrationOpeningStockReason)
            ' The DELETE, UPDATE and INSERT statements produce no result set, so the first Read
            ' lands on the final counts row. A THROW in the batch surfaces here as a SqlException,
            ' and rollback is left to whoever owns the transaction.
            Using reader As SqlDataReader = cmd.ExecuteReader()
                If reader.Read() Then
                    Return (
                        Convert.ToInt32(If(reader("InsertedCount") Is DBNull.Value, 0, reader("InsertedCount"))),
                        Convert.ToInt32(If(reader("SkippedCount") Is DBNull.Value, 0, reader("SkippedCount")))
                    )
                End If
            End Using
        End Using

        ' Reached only if the batch returned no row.
        Return (0, 0)
    End Function

    ''' <summary>
    ''' Replaces the ledger pair for the opening stock with one debit row and one credit row of
    ''' equal amount. The value is each staged quantity times CostFinalPrice, or CostPrice when that
    ''' is zero or null, excluding service products. For example, 10 units at CostPrice 2.5
    ''' (CostFinalPrice 0) plus -2 units at CostFinalPrice 4 gives 25 - 8 = 17.00.
    ''' </summary>
    Private Sub RebuildOpeningStockLedgerEntries(connection As SqlConnection, transaction As SqlTransaction)
        ' Without a connection, neither the old rows are removed nor new ones written.
        If connection Is Nothing Then Return

        ' The delete runs before the value is computed. On a rerun the old pair is therefore
        ' removed even when the new value turns out zero or negative and nothing replaces it.
        Using deleteCmd As New SqlCommand(
            "DELETE FROM dbo.LedgerBook WHERE LTRIM(RTRIM(ISNULL(LedgerNo, N'')))=@LedgerNo",
            connection,
            transaction
        )
            deleteCmd.Parameters.AddWithValue("@LedgerNo", MigrationOpeningStockReferenceNo)
            deleteCmd.ExecuteNonQuery()
        End Using

        Dim openingStockValue As Decimal = 0D
        Using stockValueCmd As New SqlCommand(
            "SELECT
    ISNULL(SUM(ISNULL(s.Qty, 0) * ISNULL(COALESCE(NULLIF(p.CostFinalPrice, 0), p.CostPrice, 0), 0)), 0)
FROM #MigrationOpeningStockStage s
INNER JOIN dbo.Product p ON p.PID = s.ProductID
WHERE s.ProductID IS NOT NULL
  AND ISNULL(s.Qty, 0) <> 0
  AND ISNULL(p.IsServiceProduct, 0) = 0",
            connection,
            transaction
        )
            Dim scalarValue = stockValueCmd.ExecuteScalar()
            If scalarValue IsNot Nothing AndAlso scalarValue IsNot DBNull.Value Then
                ' Rounding to two places happens before the positivity check, so a total such as
                ' 0.004 becomes 0 and posts nothing.
                openingStockValue = Math.Round(Convert.ToDecimal(scalarValue), 2)
            End If
        End Using

        ' A net value of zero or below, for example when negative quantities outweigh positive
        ' ones, leaves LedgerBook with no opening-stock rows.
        If openingStockValue <= 0D Then Return

        ' Both rows share one timestamp, so the pair carries the same Date.
        Dim movementDate As DateTime = DateTime.Now
        InsertOpeningStockLedgerRow(connection, transaction, movementDate, MigrationOpeningStockDebitName, MigrationOpeningStockReferenceNo, MigrationOpeningStockLedgerLabel, openingStockValue, 0D, MigrationOpeningStockReason)
        InsertOpeningStockLedgerRow(connection, transaction, movementDate, MigrationOpeningStockCreditName, MigrationOpeningStockReferenceNo, MigrationOpeningStockLedgerLabel, 0D, openingStockValue, MigrationOpeningStockReason)
    End Sub

    ''' <summary>
    ''' Writes a single LedgerBook row. Null text arguments become empty strings and all text is
    ''' trimmed, amounts are rounded to two places, and PartyID is stored as NULL.
    ''' </summary>
    Private Sub InsertOpeningStockLedgerRow(connection As SqlConnection, transaction As SqlTransaction,
                                            movementDate As DateTime, entryName As String, ledgerNo As String,
                                            ledgerLabel As String, debitValue As Decimal, creditValue As Decimal,
                                            manualReference As String)
        Using cmd As New SqlCommand(
            "INSERT INTO dbo.LedgerBook([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID, Manual_Inv)
VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, @Credit, @PartyID, @ManualInv)",
            connection,
            transaction
        )
            cmd.Parameters.AddWithValue("@Date", movementDate)
            cmd.Parameters.AddWithValue("@Name", If(entryName, "").Trim())
            cmd.Parameters.AddWithValue("@LedgerNo", If(ledgerNo, "").Trim())
            cmd.Parameters.AddWithValue("@Label", If(ledgerLabel, "").Trim())
            cmd.Parameters.AddWithValue("@Debit", Math.Round(debitValue, 2))
            cmd.Parameters.AddWithValue("@Credit", Math.Round(creditValue, 2))
            cmd.Parameters.AddWithValue("@PartyID", DBNull.Value)
            cmd.Parameters.AddWithValue("@ManualInv", If(manualReference, "").Trim())
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Copies a DataTable into destinationTableName inside the caller's transaction, so the rows
    ''' roll back with it. Each source column maps to a destination column of the same name, so the
    ''' destination must have every column the DataTable has. A null or empty table does nothing.
    ''' </summary>
    Private Sub BulkCopyTable(connection As SqlConnection, transaction As SqlTransaction, destinationTableName As String, stageTable As DataTable)
        If stageTable Is Nothing OrElse stageTable.Rows.Count = 0 Then Return

        Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.Default, transaction)
            bulkCopy.DestinationTableName = destinationTableName
            ' The batch size is the row count capped at 2000. For example, 500 rows go in one
            ' batch, and 4500 rows go in batches of 2000, 2000 and 500.
            bulkCopy.BatchSize = Math.Max(1, Math.Min(stageTable.Rows.Count, 2000))
            bulkCopy.BulkCopyTimeout = 0

            For Each dataColumn As DataColumn In stageTable.Columns
                bulkCopy.ColumnMappings.Add(dataColumn.ColumnName, dataColumn.ColumnName)
            Next

            bulkCopy.WriteToServer(stageTable)
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as an Integer. No row or a NULL value gives 0.
    ''' </summary>
    Private Function ExecuteSqlScalarInt(connection As SqlConnection, transaction As SqlTransaction, commandText As String) As Integer
        Using cmd As New SqlCommand(commandText, connection, transaction)
            cmd.CommandTimeout = 0
            Dim scalarResult = cmd.ExecuteScalar()
            If scalarResult Is Nothing OrElse scalarResult Is DBNull.Value Then Return 0
            Return Convert.ToInt32(scalarResult)
        End Using
    End Function

    ''' <summary>
    ''' This overload has no transaction parameter, so it serves connections without a pending local
    ''' transaction. SqlClient rejects a command that omits the transaction while one is open. The
    ''' catalog query matches TABLE_NAME in any schema, and names are stored case-insensitively
    ''' after NormalizeCode.
    ''' </summary>
    Private Function GetTableColumns(connection As SqlConnection, tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return result

        If Not TableExists(connection, tableName) Then Return result

        Using cmd As New SqlCommand(
"
SELECT COLUMN_NAME
FROM INFORMATION_SCHEMA.COLUMNS
WHERE TABLE_NAME=@TableName", connection)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim columnName = NormalizeCode(rd("COLUMN_NAME"))
                    If columnName <> "" Then result.Add(columnName)
                End While
            End Using
        End Using

        ' When the catalog view lists no columns for an object that TableExists accepted, the
        ' column names are read from a schema-only query instead.
        If result.Count = 0 Then
            For Each columnName In GetColumnsBySchemaOnlyQuery(connection, tableName)
                result.Add(columnName)
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' This is the transaction-aware counterpart of the overload above. It is limited to the dbo
    ''' schema and has no schema-only fallback, so an object missing from INFORMATION_SCHEMA.COLUMNS
    ''' yields an empty set.
    ''' </summary>
    Private Function GetTableColumns(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return result

        If Not TableExists(connection, transaction, tableName) Then Return result

        Using cmd As New SqlCommand(
"
SELECT COLUMN_NAME
FROM INFORMATION_SCHEMA.COLUMNS
WHERE TABLE_SCHEMA='dbo'
  AND TABLE_NAME=@TableName", connection, transaction)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    Dim columnName = NormalizeCode(rd("COLUMN_NAME"))
                    If columnName <> "" Then result.Add(columnName)
                End While
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Candidate order sets the priority, and the match ignores case. The candidate is returned as
    ''' written, not in the column's own casing. For example, columns {"barcode"} with candidates
    ''' ("Code", "Barcode") give "Barcode". If no candidate matches, the result is an empty string.
    ''' </summary>
    Private Function FindFirstExistingColumn(columns As IEnumerable(Of String), ParamArray candidates As String()) As String
        If columns Is Nothing OrElse candidates Is Nothing Then Return ""

        Dim columnLookup As New HashSet(Of String)(columns, StringComparer.OrdinalIgnoreCase)
        For Each candidate In candidates
            If candidate IsNot Nothing AndAlso columnLookup.Contains(candidate) Then
                Return candidate
            End If
        Next

        Return ""
    End Function

    Private Function GetOptionalReaderText(reader As SqlDataReader, columnName As String) As String
        ' A blank column name returns "" without touching the reader. An empty result from
        ' FindFirstExistingColumn can therefore be passed straight in for optional columns.
        If reader Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then Return ""
        Return GetReaderText(reader, columnName)
    End Function

    ''' <summary>
    ''' Nets debit against credit into a non-negative amount plus a label. For example, debit 150
    ''' and credit 40 give (110, "مدين"), and debit 40 and credit 150 give (110, "دائن"). When the
    ''' two are equal, the amount is zero and isCustomer picks the label.
    ''' </summary>
    Private Function BuildOpeningBalanceInfo(debitValue As Decimal, creditValue As Decimal, isCustomer As Boolean) As (OpeningBalance As Decimal, OpeningBalanceType As String)
        If debitValue > creditValue Then
            Return (debitValue - creditValue, If(isCustomer, "مدين", "مدين"))
        ElseIf creditValue > debitValue Then
            Return (creditValue - debitValue, "دائن")
        End If

        Return (0D, If(isCustomer, "مدين", "دائن"))
    End Function

    ''' <summary>
    ''' Checks sys.identity_columns for the named column on a dbo table. Missing tables or columns
    ''' give a count of zero and so False.
    ''' </summary>
    Private Function TableColumnIsIdentity(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(columnName) Then Return False

        Using cmd As New SqlCommand(
"
SELECT COUNT(1)
FROM sys.identity_columns ic
INNER JOIN sys.tables t ON ic.object_id = t.object_id
WHERE SCHEMA_NAME(t.schema_id)='dbo'
  AND t.name=@TableName
  AND ic.name=@ColumnName", connection, transaction)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            cmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' INFORMATION_SCHEMA.TABLES covers base tables and views in any schema. When that count is
    ''' zero, a probe that tries to read the object's shape gets the final say.
    ''' </summary>
    Private Function TableExists(connection As SqlConnection, tableName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return False

        Using cmd As New SqlCommand(
"
SELECT COUNT(1)
FROM INFORMATION_SCHEMA.TABLES
WHERE TABLE_NAME=@TableName", connection)
            cmd.Parameters.AddWithValue("@TableName", tableName)
            If Convert.ToInt32(cmd.ExecuteScalar()) > 0 Then Return True
        End Using

        Return ObjectExistsBySchemaOnlyQuery(connection, tableName)
    End Function

    ''' <summary>
    ''' SELECT TOP 0 with CommandBehavior.SchemaOnly returns only metadata, so no rows are read. Any
    ''' error, such as a missing object or denied access, becomes False. The name passes through
    ''' EscapeSqlIdentifier because identifiers cannot be sent as parameters.
    ''' </summary>
    Private Function ObjectExistsBySchemaOnlyQuery(connection As SqlConnection, objectName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(objectName) Then Return False

        Try
            Using cmd As New SqlCommand("SELECT TOP 0 * FROM " & EscapeSqlIdentifier(objectName), connection)
                Using rd As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                    Return rd IsNot Nothing
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False for the legacy SQL 2000 source, when IsProgram2Selected is off, and for server
    ''' major versions 1 to 8, since sys.synonyms arrived with version 9. An unknown version of 0
    ''' still tries the catalog query, and any error there counts as False.
    ''' </summary>
    Private Function SourceSupportsSynonymCatalog(connection As SqlConnection) As Boolean
        If connection Is Nothing OrElse IsLegacySourceSql2000Selected Then Return False
        If Not IsProgram2Selected Then Return False

        Dim majorVersion = GetSqlServerMajorVersion(connection)
        If majorVersion > 0 AndAlso majorVersion < 9 Then Return False

        Try
            Using cmd As New SqlCommand("SELECT COUNT(1) FROM sys.objects WHERE object_id = OBJECT_ID(N'sys.synonyms')", connection)
                Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes the text before the first dot of ServerVersion; for example, "15.00.4153" gives 15.
    ''' Empty or non-numeric text gives 0. Reading ServerVersion requires an open connection.
    ''' </summary>
    Private Function GetSqlServerMajorVersion(connection As SqlConnection) As Integer
        If connection Is Nothing Then Return 0

        Dim versionText = NormalizeCode(connection.ServerVersion)
        If versionText = "" Then Return 0

        Dim versionParts = versionText.Split("."c)
        Dim majorValue As Integer
        If versionParts.Length > 0 AndAlso Integer.TryParse(versionParts(0), majorValue) Then
            Return majorValue
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Opens its own connection to the target and logs each stage. Dependency validation runs
    ''' before any change, so a failed check leaves the data untouched.
    ''' </summary>
    Private Sub PrepareTargetDatabaseForMigration(targetConnectionString As String)
        Dim allTables = GetAllTablesForMigrationReset()

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Dim existingTables As New List(Of String)()
            AppendLog("فحص الجداول المطلوب تجهيزها...", False)
            For Each tableName In allTables
                ' No transaction is open on this connection yet, so Nothing is passed.
                If TableExists(connection, Nothing, tableName) Then
                    existingTables.Add(tableName)
                Else
                    AppendLog("تخطي: الجدول غير موجود - " & tableName, False)
                End If
            Next

            ValidateMigrationResetDependencies(connection, existingTables)
            AppendLog("بدء تعطيل القيود على الجداول الموجودة...", False)
            ' The Finally block re-enables constraints on the same existing tables even when a
            ' delete or the admin reset throws.
            Try
                ToggleConstraintsWithLogging(connection, existingTables, False)
                AppendLog("بدء تنظيف جداول الحركات...", False)
                ' Deletion follows list order, and both lists put detail tables ahead of their
                ' headers, such as AccountingJournalLine before AccountingJournal.
                DeleteTablesWithLogging(connection, GetTransactionalTablesForReset())
                AppendLog("بدء تنظيف الجداول الأساسية...", False)
                DeleteTablesWithLogging(connection, GetMasterTablesForReset())

                AppendLog("إعادة ضبط مستخدم الأدمن الافتراضي...", False)
                ' Registration and SyncClientProfile are part of existingTables for the constraint
                ' toggle and dependency check, but neither delete list names them. Registration is
                ' handled here instead.
                ResetRegistrationToSingleAdminWithScopedTransaction(connection)
            Finally
                AppendLog("إعادة تفعيل القيود على الجداول...", False)
                ToggleConstraintsWithLogging(connection, existingTables, True)
            End Try
            AppendLog("اكتمل تنظيف البيانات الأساسية والحركات.", False)

            AppendLog("مسح ربط واتساب لمّة...", False)
            ' The returned flag only selects which message is logged; both outcomes continue with
            ' the reset.
            If LammaClient.ResetForNewPharmacy(connection) Then
                AppendLog("تم مسح ربط لمّة وعمل هوية صيدلية جديدة — الحساب القديم على لمّة لم يُحذف.", False)
            Else
                AppendLog("مفيش ربط لمّة على القاعدة؛ تم عمل هوية صيدلية جديدة.", False)
            End If
            CustomerRequestHelper.ResetCustomerRequestSchemaCache()
            WhatsAppGuard.ResetGuardSchemaCache()
            CustomerRequestDepositHelper.ResetDepositSchemaCache()
            ' Errors from this reset step are swallowed, so the default reference data below still
            ' gets created.
            Try
                LammaCatalogSync.ResetForNewPharmacy(connection)
            Catch
            End Try
        End Using

        AppendLog("بدء تجهيز البيانات المرجعية الافتراضية...", False)
        ' Runs after the first connection has been disposed and receives the connection string,
        ' not that connection.
        EnsureMinimumResetReferenceData(targetConnectionString)
        AppendLog("اكتملت تهيئة قاعدة الاستقبال بنجاح.", False)
    End Sub

    ''' <summary>
    ''' Scans every foreign key in the database for a dbo table in the reset set that is referenced
    ''' from a table outside the set or outside dbo. Such outside tables are probed for rows. For
    ''' example, if an unlisted dbo.X references dbo.Customer and holds one row, the reset stops
    ''' with an error naming [dbo].[X]. Empty outside tables do not block it.
    ''' </summary>
    Private Sub ValidateMigrationResetDependencies(connection As SqlConnection, tableNames As IEnumerable(Of String))
        Dim resetableTables As New HashSet(Of String)(tableNames, StringComparer.OrdinalIgnoreCase)
        Dim unresolvedChildTables As New List(Of String)()
        Using fkCmd As New SqlCommand(
"SELECT DISTINCT OBJECT_SCHEMA_NAME(f.parent_object_id),OBJECT_NAME(f.parent_object_id),OBJECT_SCHEMA_NAME(f.referenced_object_id),OBJECT_NAME(f.referenced_object_id) FROM sys.foreign_keys f", connection)
            Using fkReader = fkCmd.ExecuteReader()
                Do While fkReader.Read()
                    If fkReader.GetString(2) = "dbo" AndAlso
                       resetableTables.Contains(fkReader.GetString(3)) AndAlso
                       (fkReader.GetString(0) <> "dbo" OrElse Not resetableTables.Contains(fkReader.GetString(1))) Then
                        ' The names are escaped because they are concatenated into the row probe
                        ' below.
                        unresolvedChildTables.Add(EscapeSqlIdentifier(fkReader.GetString(0)) & "." & EscapeSqlIdentifier(fkReader.GetString(1)))
                    End If
                Loop
            End Using
        End Using

        Dim unexpectedRows As New List(Of String)()
        ' Distinct is needed because the query deduplicates on four columns. A child table
        ' referencing two reset tables therefore appears twice.
        For Each tableName In unresolvedChildTables.Distinct()
            Using rowCmd As New SqlCommand("SELECT TOP(1) 1 FROM " & tableName, connection)
                If rowCmd.ExecuteScalar() IsNot Nothing Then unexpectedRows.Add(tableName)
            End Using
        Next

        If unexpectedRows.Count > 0 Then
            Throw New InvalidOperationException("لم تبدأ التهيئة: توجد جداول مرتبطة بها بيانات وخارج قائمة التنظيف: " & String.Join("، ", unexpectedRows) & ". يلزم مراجعة علاقتها قبل المسح.")
        End If
    End Sub

    ''' <summary>
    ''' Deletion order follows this list, with details, logs and audit tables ahead of the headers
    ''' they belong to. For example, Invoice_Product comes before InvoiceInfo and
    ''' Voucher_OtherDetails before Voucher. New tables should be inserted with that order in mind.
    ''' </summary>
    Private Function GetTransactionalTablesForReset() As List(Of String)
        Return New List(Of String) From {
            "AccountingPartyRoleAlias",
            "AccountingPartyAccount",
            "AccountingAutoAttempt",
            "AccountingAutoPosting",
            "AccountingClientStartDraft",
            "AccountingCutoverAudit",
            "AccountingFinanceMap",
            "AccountingOpening",
            "AccountingProvisionalOpening",
            "AccountingCountOpening",
            "AccountingPurchaseTax",
            "AccountingReturnCorrectionReversal",
            "AccountingReturnCorrection",
            "AccountingReturnReversal",
            "AccountingReturnPosting",
            "AccountingSaleFamily",
            "AccountingSalesBasis",
            "AccountingSalesCorrectionReversal",
            "AccountingSalesCorrection",
            "AccountingSalesMapAudit",
            "AccountingSalesMap",
            "AccountingSalesReversal",
            "AccountingSalesPosting",
            "AccountingShiftAttempt",
            "AccountingSourcePosting",
            "AccountingStockValue",
            "AccountingTransferAttempt",
            "AccountingTransferWorkerAudit",
            "AccountingJournalLine",
            "AccountingJournal",
            "AccountingCutover",
            "AccountingAutomation",
            "AccountingTransferWorker",
            "IncomingCallLog",
            "AppPriceChangeLog",
            "ProductPriceChangeLog",
            "InvoiceAppPriceEdits",
            "InvoiceLifecycleAudit",
            "SalesItemAuditLog",
            "SalesReturnAudit",
            "CashTransit",
            "CashDifferenceSettlement",
            "CashMovementReview",
            "PurchaseInvoiceAdjustmentDetail",
            "PurchaseInvoiceAdjustmentLog",
            "PeriodicInventoryDetails",
            "PeriodicInventoryHeader",
            "EmployeeAttendance",
            "EmployeePayrollSettlement",
            "ZkPunchAudit",
            "ZkPunchCorrection",
            "ZkAttendancePunch",
            "DeliveryFleetLog",
            "DeliveryFleetTracking",
            "LocalSmsOutbox",
            "OnlinePurchaseOrderHistory",
            "WhatsAppPurchaseOrderHistory",
            "OperatingExpense",
            "Logs",
            "SyncOutbox",
            "SyncInbox",
            "SyncDispatchLog",
            "MasterChangeLog",
            "BranchProductBalanceLog",
            "BranchProductBalance",
            "FinanceMovement",
            "ShortageNotebook",
            "SaleWithoutStock",
            "WhatsAppSendLog",
            "WhatsAppOptOut",
            "LammaCatalogSyncState",
            "LammaCustomerSyncState",
            "LammaOrderStage",
            "WhatsAppOrderLine",
            "WhatsAppOrder",
            "CustomerRequestDeposit",
            "CustomerRequestLog",
            "CustomerRequestNotification",
            "CustomerRequest",
            "RepSalesDetail",
            "RepSalesHeader",
            "RepPurchaseDetail",
            "RepPurchaseHeader",
            "RepPosShiftDetail",
            "RepPosShiftHeader",
            "Voucher_OtherDetails",
            "Voucher",
            "WarehouseTransferDetails",
            "WarehouseTransfer",
            "StockAdjustmentDetails",
            "StockAdjustment",
            "SalesReturn_Join",
            "SalesReturn",
            "PurchaseReturn_Join",
            "PurchaseReturn",
            "Invoice_Payment",
            "Invoice_Product",
            "InvoiceInfo",
            "Invoice1_Product",
            "InvoiceInfo1",
            "Service",
            "Quotation_Join",
            "Quotation",
            "Stock_Product",
            "Stock",
            "SupplierLedgerBook",
            "LedgerBook",
            "Payment_3",
            "Payment_2",
            "Payment",
            "StockMovement",
            "PosShift",
            "Temp_Stock",
            "DeliveryStatusLog",
            "DeliveryOrder",
            "Salesman_Commission",
            "FenvizoAumetOrderItems",
            "FenvizoPlatformReceipt"
        }
    End Function

    ''' <summary>
    ''' Cleared after the transactional tables. One entry comes from
    ''' SourceProgram2ProductDescriptionTableName rather than a literal name.
    ''' </summary>
    Private Function GetMasterTablesForReset() As List(Of String)
        Return New List(Of String) From {
            "AccountingAccount",
            "Product_active_ingredients",
            "Product_usage_causes",
            "DeliveryArea",
            "Company_Contacts",
            "Product_Join",
            "EmployeeRelative",
            "EmployeeSalaryHistory",
            "Employee",
            "SecurityRole",
            "Salesman",
            "DeliveryDriver",
            "CustomerAddress",
            "Customer",
            "Supplier",
            "Product",
            "FinanceAccount",
            "Warehouses",
            "UnitMaster",
            "Product_groups",
            SourceProgram2ProductDescriptionTableName,
            "SubCategory",
            "Category",
            "Companies_Vendor",
            "Controls",
            "FenvizoAumetProductMap",
            "FenvizoSupplierPlatformLink"
        }
    End Function

    ''' <summary>
    ''' Combines both reset lists with Registration and SyncClientProfile. Duplicates are removed
    ''' case-insensitively, and the first position of each name is kept.
    ''' </summary>
    Private Function GetAllTablesForMigrationReset() As List(Of String)
        Dim allTables As New List(Of String)()
        allTables.AddRange(GetTransactionalTablesForReset())
        allTables.AddRange(GetMasterTablesForReset())
        allTables.Add("Registration")
        allTables.Add("SyncClientProfile")
        Return (
            allTables.Distinct(StringComparer.OrdinalIgnoreCase)
        ).ToList()
    End Function

    ''' <summary>
    ''' Tables that do not exist are skipped without a log line. Each remaining table goes to
    ''' ResetSingleTableWithScopedTransaction one at a time, so an exception stops the loop after
    ''' the tables already processed.
    ''' </summary>
    Private Sub DeleteTablesWithLogging(connection As SqlConnection, tableNames As IEnumerable(Of String))
        If tableNames Is Nothing Then Return

        For Each tableName In tableNames.Distinct(StringComparer.OrdinalIgnoreCase)
            If Not TableExists(connection, Nothing, tableName) Then Continue For

            AppendLog("جاري تنظيف: " & tableName, False)
            ResetSingleTableWithScopedTransaction(connection, tableName)
        Next
    End Sub
End Class
