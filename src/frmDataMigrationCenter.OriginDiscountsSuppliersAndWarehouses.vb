' Copies customer opening balances, customer origin discounts, suppliers and warehouses from a
' source database into the target's dbo.Customer, dbo.LedgerBook and dbo.Supplier tables, and
' hands warehouses to their own stage upsert. Each migration loads source rows into a list and
' turns them into a DataTable. It then opens one target connection and transaction, creates a
' session temp stage table, bulk copies into it, and runs one batched SQL command that matches
' stage rows to target rows by code and updates or inserts, returning counts. The temp table, bulk
' copy and upsert must share that connection and transaction, because a #table exists only in its
' own session. Code matching works because the SQL trims, removes spaces, tabs, LF and CR, and
' uppercases the target code, then compares it with the stage key built by NormalizeLookupKey.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

#Region "Current Balances Stage"

    ''' <summary>
    ''' Creates the session temp table read by ExecuteCustomerCurrentBalanceStageUpsert; it must
    ''' exist on the same connection before rows are bulk copied into it.
    ''' </summary>
    Private Sub CreateCustomerCurrentBalanceStageTable(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction)

        ' OpeningBalance uses DECIMAL(18,4), so a magnitude up to 99999999999999.9999 with at most
        ' four decimals fits. TargetID stays NULL until the upsert matches a customer.
        ExecuteSqlNonQuery(
            connection,
            transaction,
            "CREATE TABLE #MigrationCustomerCurrentBalanceStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    CustomerCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    CustomerID NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    CustomerName NVARCHAR(200) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    OpeningBalance DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    OpeningBalanceType NVARCHAR(20) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    TargetID INT NULL" & vbCrLf &
            ");")

    End Sub

    ''' <summary>
    ''' Returns (matched customers, unmatched stage rows, ledger rows written) from one batch. The
    ''' order of its steps matters: matching fills TargetID, then balances are copied, old opening
    ''' entries are deleted, new ones are inserted, and the final SELECT supplies the counts.
    ''' </summary>
    Private Function ExecuteCustomerCurrentBalanceStageUpsert(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As (Integer, Integer, Integer)

        ' The target code is normalized in SQL, so " c 01" on dbo.Customer becomes "C01" and
        ' matches a stage key of "C01". The DELETE removes earlier opening entries for the same
        ' party before the INSERT, which lets a rerun replace rows instead of duplicating them. It
        ' deletes a row when Manual_Inv carries this migration's reference or when the ledger name
        ' equals the customer name cut to 50 characters. Balances below 0.00005 in magnitude, such
        ' as 0.00003, get no ledger row. The type compared against the Debit CASE fills Debit, the
        ' other fills Credit, and both store the rounded absolute value.
        Dim sql As String =
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = c.ID" & vbCrLf &
            "FROM #MigrationCustomerCurrentBalanceStage s" & vbCrLf &
            "INNER JOIN dbo.Customer c" & vbCrLf &
            "    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(c.CustomerID, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.CustomerCodeKey;" & vbCrLf &
            vbCrLf &
            "UPDATE c" & vbCrLf &
            "SET c.OpeningBalance = s.OpeningBalance," & vbCrLf &
            "    c.OpeningBalanceType = s.OpeningBalanceType" & vbCrLf &
            "FROM dbo.Customer c" & vbCrLf &
            "INNER JOIN #MigrationCustomerCurrentBalanceStage s ON s.TargetID = c.ID;" & vbCrLf &
            vbCrLf &
            "DELETE lb" & vbCrLf &
            "FROM dbo.LedgerBook lb" & vbCrLf &
            "INNER JOIN #MigrationCustomerCurrentBalanceStage s" & vbCrLf &
            "    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(lb.PartyID, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.CustomerCodeKey" & vbCrLf &
            "WHERE LTRIM(RTRIM(ISNULL(lb.Label, N''))) = @OpeningLabel" & vbCrLf &
            "  AND (lb.Manual_Inv = @ManualReference OR EXISTS" & vbCrLf &
            "      (SELECT 1 FROM dbo.Customer c WHERE c.ID = s.TargetID" & vbCrLf &
            "       AND LTRIM(RTRIM(lb.Name)) = LEFT(LTRIM(RTRIM(c.Name)), 50)));" & vbCrLf &
            vbCrLf &
            "INSERT INTO dbo.LedgerBook([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID, Manual_Inv)" & vbCrLf &
            "SELECT" & vbCrLf &
            "    @PostingDate," & vbCrLf &
            "    LEFT(LTRIM(RTRIM(COALESCE(NULLIF(c.[Name], N''), NULLIF(s.CustomerName, N''), NULLIF(s.CustomerID, N''), N''))), 50)," & vbCrLf &
            "    LEFT(LTRIM(RTRIM(ISNULL(s.CustomerID, N''))), 50)," & vbCrLf &
            "    @OpeningLabel," & vbCrLf &
            "    CASE WHEN LTRIM(RTRIM(ISNULL(s.OpeningBalanceType, N''))) = N'مدين' THEN ROUND(ABS(ISNULL(s.OpeningBalance, 0)), 2) ELSE 0 END," & vbCrLf &
            "    CASE WHEN LTRIM(RTRIM(ISNULL(s.OpeningBalanceType, N''))) = N'دائن' THEN ROUND(ABS(ISNULL(s.OpeningBalance, 0)), 2) ELSE 0 END," & vbCrLf &
            "    LEFT(LTRIM(RTRIM(ISNULL(s.CustomerID, N''))), 50)," & vbCrLf &
            "    @ManualReference" & vbCrLf &
            "FROM #MigrationCustomerCurrentBalanceStage s" & vbCrLf &
            "INNER JOIN dbo.Customer c ON c.ID = s.TargetID" & vbCrLf &
            "WHERE s.TargetID IS NOT NULL" & vbCrLf &
            "  AND ABS(ISNULL(s.OpeningBalance, 0)) >= 0.00005;" & vbCrLf &
            vbCrLf &
            "SELECT" & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerCurrentBalanceStage WHERE TargetID IS NOT NULL) AS UpdatedCount," & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerCurrentBalanceStage WHERE TargetID IS NULL) AS SkippedCount," & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerCurrentBalanceStage WHERE TargetID IS NOT NULL AND ABS(ISNULL(OpeningBalance, 0)) >= 0.00005) AS LedgerRowsCount;"

        Using cmd As New SqlCommand(sql, connection, transaction)
            ' A timeout of 0 lets the batch run without a time limit, which matters for large
            ' stage tables.
            cmd.CommandTimeout = 0
            ' The same label drives both the DELETE filter and the inserted rows, so previously
            ' migrated entries are recognized on a rerun.
            cmd.Parameters.AddWithValue("@OpeningLabel", CustomerOpeningBalanceLedgerLabel)
            cmd.Parameters.AddWithValue("@ManualReference", MigrationCustomerCurrentBalanceManualReference)
            ' Every ledger row from one run shares this single local timestamp.
            cmd.Parameters.AddWithValue("@PostingDate", Date.Now)

            Using reader As SqlDataReader = cmd.ExecuteReader()
                ' Only the last SELECT of the batch produces a result set, so the first row read
                ' holds all three counts.
                If reader.Read() Then
                    ' DBNull checks fall back to 0, although COUNT normally returns a number.
                    Return (
                        Convert.ToInt32(If(reader("UpdatedCount") Is DBNull.Value, 0, reader("UpdatedCount"))),
                        Convert.ToInt32(If(reader("SkippedCount") Is DBNull.Value, 0, reader("SkippedCount"))),
                        Convert.ToInt32(If(reader("LedgerRowsCount") Is DBNull.Value, 0, reader("LedgerRowsCount"))))
                End If
            End Using
        End Using

        ' Reached only if the batch returns no row.
        Return (0, 0, 0)
    End Function
#End Region

#Region "Customer Origin Discounts"

    ''' <summary>
    ''' rows is optional so a caller that already loaded customers can pass them; otherwise they are
    ''' loaded from the source here.
    ''' </summary>
    Private Sub ExecuteCustomerOriginDiscountMigration(Optional ByVal rows As List(Of SourceCustomerMigrationRow) = Nothing)
        ' Stops with a log entry and no database work when IsProgram2Selected is true.
        If IsProgram2Selected Then
            AppendLog("خصومات العملاء حسب المنشأ: تم التخطي في Program2 لأنها مفعلة حاليًا لـ Program1 فقط.", False)
            Return
        End If

        ' An empty list passed in is not reloaded; only Nothing triggers LoadSourceCustomers.
        If rows Is Nothing Then
            rows = LoadSourceCustomers()
        End If

        ' With no rows, no connection or transaction is opened.
        If rows.Count = 0 Then
            AppendLog("خصومات العملاء حسب المنشأ: لا توجد بيانات عملاء صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        ' Runs on its own connection before the migration transaction, so columns added here are
        ' not rolled back if the migration later fails.
        If Not DatabaseUpgradeHelper.EnsureCustomerSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز أعمدة خصومات العملاء قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()

            ' Stage creation, bulk copy and upsert share this transaction, so a failure at any
            ' step leaves dbo.Customer unchanged.
            Using targetTransaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    CreateCustomerOriginDiscountStageTable(targetConnection, targetTransaction)
                    ' The stage DataTable is built from rows here and copied into the temp table
                    ' created just above.
                    BulkCopyTable(
                        targetConnection,
                        targetTransaction,
                        "#MigrationCustomerOriginDiscountStage",
                        BuildCustomerOriginDiscountStageTable(rows))

                    ' Item1 counts updated customers and Item2 counts stage rows with no matching
                    ' target customer.
                    Dim result As (Integer, Integer) = ExecuteCustomerOriginDiscountStageUpsert(targetConnection, targetTransaction)
                    ' The log line is written only after a successful commit, so it never reports
                    ' counts that were rolled back.
                    targetTransaction.Commit()

                    AppendLog("خصومات العملاء حسب المنشأ: تم تحديث " &
                              result.Item1.ToString("N0", CultureInfo.InvariantCulture) & " عميل، وتخطي " &
                              result.Item2.ToString("N0", CultureInfo.InvariantCulture) & " لعدم وجود مطابقة في قاعدة الاستقبال.", False)
                Catch
                    ' A failing Rollback is swallowed so that Throw below rethrows the original
                    ' exception rather than the rollback error.
                    Try
                        targetTransaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rows that are Nothing or have an empty CustomerCode are dropped. Duplicate codes are not
    ''' removed here, so two source rows with the same key both reach the stage table.
    ''' </summary>
    Private Function BuildCustomerOriginDiscountStageTable(ByVal rows As IEnumerable(Of SourceCustomerMigrationRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("CustomerCodeKey", GetType(String))
        table.Columns.Add("CustomerID", GetType(String))
        table.Columns.Add("LocalOriginDiscount", GetType(Decimal))
        table.Columns.Add("ImportedOriginDiscount", GetType(Decimal))
        table.Columns.Add("OtherOriginDiscount", GetType(Decimal))

        For Each row As SourceCustomerMigrationRow In rows
            If row Is Nothing OrElse row.CustomerCode = "" Then Continue For

            Dim dataRow As DataRow = table.NewRow()
            ' This key must equal the normalized target code built in the upsert SQL, or the
            ' customer is counted as skipped.
            dataRow("CustomerCodeKey") = NormalizeLookupKey(row.CustomerCode)
            ' Cut to 50 characters to fit the stage column NVARCHAR(50).
            dataRow("CustomerID") = TrimToLength(row.CustomerCode, 50)
            dataRow("LocalOriginDiscount") = row.LocalOriginDiscount
            dataRow("ImportedOriginDiscount") = row.ImportedOriginDiscount
            dataRow("OtherOriginDiscount") = row.OtherOriginDiscount

            table.Rows.Add(dataRow)
        Next

        Return table
    End Function

    ''' <summary>
    ''' The stage table for origin discounts; IsExisting defaults to 0 and is set to 1 only for rows
    ''' the upsert matches.
    ''' </summary>
    Private Sub CreateCustomerOriginDiscountStageTable(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction)

        ' The three discount columns hold DECIMAL(18,2), two decimal places.
        ExecuteSqlNonQuery(
            connection,
            transaction,
            "CREATE TABLE #MigrationCustomerOriginDiscountStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    CustomerCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    CustomerID NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    LocalOriginDiscount DECIMAL(18,2) NOT NULL," & vbCrLf &
            "    ImportedOriginDiscount DECIMAL(18,2) NOT NULL," & vbCrLf &
            "    OtherOriginDiscount DECIMAL(18,2) NOT NULL," & vbCrLf &
            "    IsExisting BIT NOT NULL CONSTRAINT DF_MigrationCustomerOriginDiscountStage_IsExisting DEFAULT(0)," & vbCrLf &
            "    TargetID INT NULL" & vbCrLf &
            ");")

    End Sub

    ''' <summary>
    ''' Returns (updated, skipped). Only existing customers are updated, and unmatched stage rows
    ''' are counted but never inserted.
    ''' </summary>
    Private Function ExecuteCustomerOriginDiscountStageUpsert(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As (Integer, Integer)

        ' The first UPDATE marks matches, the second copies all three discounts onto matched
        ' customers, and the final SELECT counts IsExisting 1 against 0.
        Dim sql As String =
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = c.ID," & vbCrLf &
            "    s.IsExisting = 1" & vbCrLf &
            "FROM #MigrationCustomerOriginDiscountStage s" & vbCrLf &
            "INNER JOIN dbo.Customer c" & vbCrLf &
            "    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(c.CustomerID, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.CustomerCodeKey;" & vbCrLf &
            vbCrLf &
            "UPDATE c" & vbCrLf &
            "SET c.LocalOriginDiscount = s.LocalOriginDiscount," & vbCrLf &
            "    c.ImportedOriginDiscount = s.ImportedOriginDiscount," & vbCrLf &
            "    c.OtherOriginDiscount = s.OtherOriginDiscount" & vbCrLf &
            "FROM dbo.Customer c" & vbCrLf &
            "INNER JOIN #MigrationCustomerOriginDiscountStage s ON s.TargetID = c.ID" & vbCrLf &
            "WHERE s.IsExisting = 1;" & vbCrLf &
            vbCrLf &
            "SELECT" & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerOriginDiscountStage WHERE IsExisting = 1) AS UpdatedCount," & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationCustomerOriginDiscountStage WHERE IsExisting = 0) AS SkippedCount;"

        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 0

            Using reader As SqlDataReader = cmd.ExecuteReader()
                If reader.Read() Then
                    ' No DBNull guard is used here, unlike the current-balance reader.
                    Return (Convert.ToInt32(reader("UpdatedCount")), Convert.ToInt32(reader("SkippedCount")))
                End If
            End Using
        End Using

        ' Reached only if the batch returns no row.
        Return (0, 0)
    End Function

#End Region

#Region "Suppliers"

    ''' <summary>
    ''' includeBalances decides whether opening balances are loaded, written to existing suppliers,
    ''' and passed on to SyncMigratedOpeningBalances.
    ''' </summary>
    Private Sub ExecuteSuppliersMigration(ByVal includeBalances As Boolean)
        Dim rows As List(Of SourceSupplierMigrationRow) = LoadSourceSuppliers(includeBalances)
        ' With no rows, no connection or transaction is opened.
        If rows.Count = 0 Then
            AppendLog("الموردين: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        ' LoadSourceSuppliers already zeroes balances when includeBalances is False, but the
        ' IsRxSelected path calls RxLoadSuppliers without that flag. This loop forces 0 with the
        ' credit type on every row either way.
        If Not includeBalances Then
            For Each supplierRow As SourceSupplierMigrationRow In rows
                supplierRow.OpeningBalance = 0D
                supplierRow.OpeningBalanceType = "دائن"
            Next
            AppendLog("الموردين: نقل الأسماء والبيانات فقط بدون أرصدة (رصيد صفر).", False)
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        ' Runs on its own connection before the migration transaction, so schema changes are not
        ' undone by a later rollback.
        If Not FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(targetConnectionString) Then
            Throw New InvalidOperationException("تعذر تجهيز قيود الأرصدة الافتتاحية قبل التحويل.")
        End If

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()

            Using targetTransaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    ' The temp table must exist on this connection and transaction before
                    ' BulkCopyTable writes to it.
                    CreateSupplierMigrationStageTable(targetConnection, targetTransaction)
                    BulkCopyTable(
                        targetConnection,
                        targetTransaction,
                        "#MigrationSupplierStage",
                        BuildSupplierMigrationStageTable(rows))

                    ' Item1 is inserted suppliers and Item2 is updated suppliers, matching the
                    ' order of the log text below.
                    Dim result As (Integer, Integer) = ExecuteSupplierStageUpsert(targetConnection, targetTransaction, includeBalances)
                    ' The sync runs inside the same transaction, so its changes commit or roll
                    ' back together with the supplier upsert.
                    If includeBalances Then
                        PartyLedgerBalanceHelper.SyncMigratedOpeningBalances(targetConnection,
                                                                             targetTransaction,
                                                                             True)
                    End If

                    targetTransaction.Commit()
                    AppendLog("الموردين: إضافة " & result.Item1.ToString("N0", CultureInfo.InvariantCulture) & " وتحديث " & result.Item2.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
                Catch
                    ' Rollback errors are swallowed so that Throw rethrows the original failure.
                    Try
                        targetTransaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns at most one row per normalized code; the first source row wins and later duplicates
    ''' are skipped.
    ''' </summary>
    Private Function LoadSourceSuppliers(Optional ByVal includeBalances As Boolean = True) As List(Of SourceSupplierMigrationRow)
        ' The IsRxSelected path returns whatever RxLoadSuppliers yields and ignores
        ' includeBalances.
        If IsRxSelected Then
            Return RxLoadSuppliers()
        End If

        Dim rows As New List(Of SourceSupplierMigrationRow)
        Dim tableName As String = GetActiveSourceVendorsTableName()

        Using sourceConnection As New SqlConnection(BuildSourceConnectionString())
            sourceConnection.Open()

            ' A missing vendor table gives an empty list, which the caller logs as nothing to
            ' import.
            If Not TableExists(sourceConnection, tableName) Then
                Return rows
            End If

            ' Each FindFirstExistingColumn call takes the first candidate present in columns. For
            ' example, if only "vendor_id" exists, the code column becomes "vendor_id".
            Dim columns As HashSet(Of String) = GetTableColumns(sourceConnection, tableName)
            Dim codeColumn As String
            Dim nameColumn As String
            If IsProgram2Selected Then
                ' Program2 — Vendor: vendor_code, vendor_name_ar, mobile, address, ven_notes, vendor_start_money.
                codeColumn = FindFirstExistingColumn(columns, "vendor_code", "vendor_id")
                nameColumn = FindFirstExistingColumn(columns, "vendor_name_ar", "vendor_name_en")
            Else
                ' GeniusProgram — Vendor: ven_code, ven_name_ar, ven_tel, ven_address, ven_notes, ven_current_credit.
                codeColumn = FindFirstExistingColumn(columns, "ven_code", "vendorid", "ven_id", "code")
                nameColumn = FindFirstExistingColumn(columns, "ven_name_ar", "ven_name", "name_ar", "name")
            End If

            ' Without both a code and a name column no row can be keyed or named, so the method
            ' logs and returns an empty list.
            If codeColumn = "" OrElse nameColumn = "" Then
                AppendLog("الموردين: تعذر تحديد أعمدة الكود أو الاسم في جدول المصدر.", False)
                Return rows
            End If

            Dim mobileColumn As String = If(
                IsProgram2Selected,
                FindFirstExistingColumn(columns, "mobile", "tel"),
                FindFirstExistingColumn(columns, "ven_tel", "ven_mobile", "ven_phone", "mobile", "phone", "tel"))
            Dim addressColumn As String = If(
                IsProgram2Selected,
                FindFirstExistingColumn(columns, "address"),
                FindFirstExistingColumn(columns, "ven_address", "address"))
            Dim notesColumn As String = If(
                IsProgram2Selected,
                FindFirstExistingColumn(columns, "ven_notes"),
                FindFirstExistingColumn(columns, "ven_notes", "notes", "remarks"))
            ' Only IsProgram2Selected reads a start-money column, and only the other branch reads
            ' a current-credit column; each sets the other to "".
            Dim startMoneyColumn As String = If(
                IsProgram2Selected,
                FindFirstExistingColumn(columns, "vendor_start_money"),
                "")
            Dim currentBalanceColumn As String = If(
                IsProgram2Selected,
                "",
                FindFirstExistingColumn(columns, "ven_current_credit"))

            ' In the non-Program2 path a missing balance column is fatal when balances are
            ' requested, instead of importing suppliers at zero.
            If includeBalances AndAlso Not IsProgram2Selected AndAlso currentBalanceColumn = "" Then
                Throw New InvalidOperationException("حقل ven_current_credit غير موجود في Vendor؛ لا يمكن نقل الرصيد الحالي للموردين.")
            End If

            ' All columns are read because the columns actually used vary with the branch chosen
            ' above.
            Using sourceCommand As New SqlCommand("SELECT * FROM " & tableName, sourceConnection)
                sourceCommand.CommandTimeout = 0
                Using reader As SqlDataReader = sourceCommand.ExecuteReader()
                    ' The comparer ignores case, and keys are normalized first, so "v 01" and
                    ' "V01" count as the same supplier.
                    Dim codes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    While reader.Read()
                        Dim supplierCode As String = NormalizeCode(reader(codeColumn))
                        Dim supplierName As String = NormalizeCode(reader(nameColumn))

                        ' Rows missing either code or name are skipped silently.
                        If supplierCode = "" OrElse supplierName = "" Then
                            Continue While
                        End If

                        Dim supplierCodeKey As String = NormalizeLookupKey(supplierCode)
                        If Not codes.Add(supplierCodeKey) Then
                            Continue While
                        End If

                        Dim openingBalance As Decimal
                        Dim balanceType As String
                        ' Three balance modes: forced zero with the credit type, flexible parsing
                        ' that defaults to 0 under IsProgram2Selected, or strict reading from the
                        ' current-credit column.
                        If Not includeBalances Then
                            openingBalance = 0D
                            balanceType = "دائن"
                        ElseIf IsProgram2Selected Then
                            ' A negative source value becomes the type written to Debit. For
                            ' example, -150.5 gives OpeningBalance 150.5 with the debit type, and
                            ' 150.5 gives the credit type.
                            Dim signedBalance As Decimal = ParseFlexibleDecimal(GetOptionalReaderText(reader, startMoneyColumn), 0D)
                            openingBalance = Math.Abs(signedBalance)
                            balanceType = If(signedBalance < 0D, "مدين", "دائن")
                        Else
                            ' A NULL balance aborts the whole load instead of being treated as
                            ' zero.
                            If reader.IsDBNull(reader.GetOrdinal(currentBalanceColumn)) Then
                                Throw New InvalidOperationException("رصيد المورد غير محدد: " & supplierCode)
                            End If

                            Dim signedBalance As Decimal = Convert.ToDecimal(reader(currentBalanceColumn), CultureInfo.InvariantCulture)
                            ' The limit is the largest magnitude that DECIMAL(18,4) in the stage
                            ' table can hold.
                            If Math.Abs(signedBalance) > 99999999999999.9999D Then
                                Throw New InvalidOperationException("رصيد المورد خارج النطاق: " & supplierCode)
                            End If
                            ' Rejects values with more than four decimals; for example 12.34567
                            ' rounds to 12.3457, which differs, so the load throws.
                            If Decimal.Round(signedBalance, 4) <> signedBalance Then
                                Throw New InvalidOperationException("رصيد المورد خارج النطاق: " & supplierCode)
                            End If

                            openingBalance = Math.Abs(signedBalance)
                            balanceType = If(signedBalance < 0D, "مدين", "دائن")
                        End If

                        ' Code and name are cut to the stage column widths of 50 and 200; address
                        ' and remarks are kept at full length.
                        rows.Add(New SourceSupplierMigrationRow() With {
                            .SupplierCode = TrimToLength(supplierCode, 50),
                            .SupplierName = TrimToLength(supplierName, 200),
                            .ContactNo = TrimToLength(GetOptionalReaderText(reader, mobileColumn), 50),
                            .Address = GetOptionalReaderText(reader, addressColumn),
                            .Remarks = GetOptionalReaderText(reader, notesColumn),
                            .OpeningBalance = openingBalance,
                            .OpeningBalanceType = balanceType
                        })
                    End While
                End Using
            End Using
        End Using

        Return rows
    End Function

    ''' <summary>
    ''' Column names must match the #MigrationSupplierStage columns that BulkCopyTable fills.
    ''' </summary>
    Private Function BuildSupplierMigrationStageTable(ByVal rows As IEnumerable(Of SourceSupplierMigrationRow)) As DataTable
        Dim table As New DataTable()
        table.Columns.Add("SupplierCodeKey", GetType(String))
        table.Columns.Add("SupplierID", GetType(String))
        table.Columns.Add("SupplierName", GetType(String))
        table.Columns.Add("ContactNo", GetType(String))
        table.Columns.Add("Address", GetType(String))
        table.Columns.Add("Remarks", GetType(String))
        table.Columns.Add("OpeningBalance", GetType(Decimal))
        table.Columns.Add("OpeningBalanceType", GetType(String))

        For Each row As SourceSupplierMigrationRow In rows
            ' A row without a code or name is dropped, which also filters rows built by
            ' RxLoadSuppliers.
            If row Is Nothing OrElse row.SupplierCode = "" OrElse row.SupplierName = "" Then Continue For
            Dim dataRow As DataRow = table.NewRow()
            dataRow("SupplierCodeKey") = NormalizeLookupKey(row.SupplierCode)
            dataRow("SupplierID") = TrimToLength(row.SupplierCode, 50)
            dataRow("SupplierName") = TrimToLength(row.SupplierName, 200)
            ' An empty contact number is stored as NULL, not as an empty string.
            dataRow("ContactNo") = If(row.ContactNo <> "", CType(row.ContactNo, Object), DBNull.Value)
            dataRow("Address") = DbStringOrNull(row.Address, -1)
            dataRow("Remarks") = DbStringOrNull(row.Remarks, -1)
            dataRow("OpeningBalance") = row.OpeningBalance
            ' The length of 20 matches the stage column NVARCHAR(20).
            dataRow("OpeningBalanceType") = DbStringOrNull(row.OpeningBalanceType, 20)
            table.Rows.Add(dataRow)
        Next

        Return table
    End Function

    ''' <summary>
    ''' IsExisting defaults to 0, so every row counts as new until the upsert matches it.
    ''' </summary>
    Private Sub CreateSupplierMigrationStageTable(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        ExecuteSqlNonQuery(
            connection,
            transaction,
            "CREATE TABLE #MigrationSupplierStage" & vbCrLf &
            "(" & vbCrLf &
            "    StageRowID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "    SupplierCodeKey NVARCHAR(100) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    SupplierID NVARCHAR(50) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    SupplierName NVARCHAR(200) COLLATE DATABASE_DEFAULT NOT NULL," & vbCrLf &
            "    ContactNo NVARCHAR(50) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    Address NVARCHAR(MAX) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    Remarks NVARCHAR(MAX) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    OpeningBalance DECIMAL(18,4) NOT NULL," & vbCrLf &
            "    OpeningBalanceType NVARCHAR(20) COLLATE DATABASE_DEFAULT NULL," & vbCrLf &
            "    IsExisting BIT NOT NULL CONSTRAINT DF_MigrationSupplierStage_IsExisting DEFAULT(0)," & vbCrLf &
            "    TargetID INT NULL" & vbCrLf &
            ");")
    End Sub

    Private Function ExecuteSupplierStageUpsert(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal includeBalances As Boolean) As (Integer, Integer)
        ' When includeBalances is False this text is empty, so existing suppliers keep their
        ' current opening balances while other fields are overwritten.
        Dim balanceUpdate As String = If(includeBalances,
            "," & vbCrLf &
            "    sup.OpeningBalance = s.OpeningBalance," & vbCrLf &
            "    sup.OpeningBalanceType = s.OpeningBalanceType",
            "")
        ' New suppliers get explicit IDs after the current maximum in StageRowID order. For
        ' example, with MAX(ID) 40 and three unmatched rows they receive 41, 42 and 43, and with
        ' an empty table they start at 1. @UpdatedCount is captured right after matching. Inserted
        ' rows fill every other listed column with empty strings.
        Dim sql As String =
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = sup.ID," & vbCrLf &
            "    s.IsExisting = 1" & vbCrLf &
            "FROM #MigrationSupplierStage s" & vbCrLf &
            "INNER JOIN dbo.Supplier sup" & vbCrLf &
            "    ON UPPER(REPLACE(REPLACE(REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(sup.SupplierID, N''))), N' ', N''), CHAR(9), N''), CHAR(10), N''), CHAR(13), N'')) = s.SupplierCodeKey;" & vbCrLf &
            vbCrLf &
            "DECLARE @UpdatedCount INT = (SELECT COUNT(1) FROM #MigrationSupplierStage WHERE IsExisting = 1);" & vbCrLf &
            "DECLARE @MaxID INT = ISNULL((SELECT MAX(ID) FROM dbo.Supplier), 0);" & vbCrLf &
            vbCrLf &
            ";WITH NewRows AS" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT StageRowID," & vbCrLf &
            "           ROW_NUMBER() OVER (ORDER BY StageRowID) AS RowNo" & vbCrLf &
            "    FROM #MigrationSupplierStage" & vbCrLf &
            "    WHERE IsExisting = 0" & vbCrLf &
            ")" & vbCrLf &
            "UPDATE s" & vbCrLf &
            "SET s.TargetID = @MaxID + n.RowNo" & vbCrLf &
            "FROM #MigrationSupplierStage s" & vbCrLf &
            "INNER JOIN NewRows n ON n.StageRowID = s.StageRowID;" & vbCrLf &
            vbCrLf &
            "UPDATE sup" & vbCrLf &
            "SET sup.SupplierID = s.SupplierID," & vbCrLf &
            "    sup.[Name] = s.SupplierName," & vbCrLf &
            "    sup.ContactNo = s.ContactNo," & vbCrLf &
            "    sup.Address = s.Address," & vbCrLf &
            "    sup.Remarks = s.Remarks" & balanceUpdate & vbCrLf &
            "FROM dbo.Supplier sup" & vbCrLf &
            "INNER JOIN #MigrationSupplierStage s ON s.TargetID = sup.ID" & vbCrLf &
            "WHERE s.IsExisting = 1;" & vbCrLf &
            vbCrLf &
            "INSERT INTO dbo.Supplier" & vbCrLf &
            "(" & vbCrLf &
            "    ID, SupplierID, [Name], Address, City, ContactNo, EmailID, Remarks, State, ZipCode, TIN, STNo, CST, PAN, AccountName, AccountNumber, Bank, Branch, IFSCCode, OpeningBalance, OpeningBalanceType" & vbCrLf &
            ")" & vbCrLf &
            "SELECT" & vbCrLf &
            "    s.TargetID, s.SupplierID, s.SupplierName, s.Address, N'', s.ContactNo, N'', s.Remarks, N'', N'', N'', N'', N'', N'', N'', N'', N'', N'', N'', s.OpeningBalance, s.OpeningBalanceType" & vbCrLf &
            "FROM #MigrationSupplierStage s" & vbCrLf &
            "WHERE s.IsExisting = 0;" & vbCrLf &
            vbCrLf &
            "SELECT" & vbCrLf &
            "    (SELECT COUNT(1) FROM #MigrationSupplierStage WHERE IsExisting = 0) AS InsertedCount," & vbCrLf &
            "    @UpdatedCount AS UpdatedCount;"

        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 0

            Using reader As SqlDataReader = cmd.ExecuteReader()
                ' Only the final SELECT returns a result set, so its first row holds both counts.
                If reader.Read() Then
                    Return (Convert.ToInt32(reader("InsertedCount")), Convert.ToInt32(reader("UpdatedCount")))
                End If
            End Using
        End Using

        ' Reached only if the batch returns no row.
        Return (0, 0)
    End Function

#End Region

#Region "Warehouses"

    Private Sub ExecuteWarehousesMigration()
        ' With no rows the method logs and returns before touching the target.
        Dim rows As List(Of SourceWarehouseMigrationRow) = LoadSourceWarehouses()
        If rows.Count = 0 Then
            AppendLog("المخازن: لا توجد بيانات صالحة للاستيراد.", False)
            Return
        End If

        Dim targetConnectionString As String = GetTargetConnectionString()
        ' Runs before the transaction opens; its return value is not checked here.
        WarehouseHelper.EnsureWarehouseSchema(targetConnectionString)

        Using targetConnection As New SqlConnection(targetConnectionString)
            targetConnection.Open()

            Using targetTransaction As SqlTransaction = targetConnection.BeginTransaction()
                Try
                    ' Creating the stage table, bulk copy and upsert share this transaction, so a
                    ' failure rolls back all warehouse changes.
                    CreateWarehouseMigrationStageTable(targetConnection, targetTransaction)
                    BulkCopyTable(
                        targetConnection,
                        targetTransaction,
                        "#MigrationWarehouseStage",
                        BuildWarehouseMigrationStageTable(rows))

                    ' Only the number of new warehouses comes back; the log reports rows.Count as
                    ' the total synced.
                    Dim insertedCount As Integer = ExecuteWarehouseStageUpsert(targetConnection, targetTransaction)

                    targetTransaction.Commit()
                    ' Written only after commit; a failure goes to the Catch, which rolls back,
                    ' swallows any rollback error and rethrows the original one.
                    AppendLog("المخازن: تمت مزامنة " & rows.Count.ToString("N0", CultureInfo.InvariantCulture) & " مخزن، والجديد " & insertedCount.ToString("N0", CultureInfo.InvariantCulture) & ".", False)
                Catch
                    Try
                        targetTransaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

#End Region

End Class
