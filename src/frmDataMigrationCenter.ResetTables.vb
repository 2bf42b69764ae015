' Empties database tables for a reset, restores a minimal set of reference rows, and supplies the
' schema checks and diagnostics that the migration form relies on. A table is cleared by trying
' TRUNCATE first and otherwise deleting in batches through ExecuteMigrationResetNonQuery, which
' adds a lock timeout and turns lock and timeout errors into messages naming the step. Identity
' counters are reseeded only after batched deletes. Registration is reduced to one admin row, or a
' default admin is inserted, inside one transaction. EnsureMinimumResetReferenceData then
' recreates accounting, role, warehouse, cash-customer and unit data and refreshes caches, and
' ExecuteSqlNonQueryWithWatchdog runs a long command on a worker task while logging the session's
' server-side state.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports ClosedXML.Excel
Imports Newtonsoft.Json
Imports Sales_and_Inventory_System.ConnectionStringSettings
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Smo.Agent
Imports Microsoft.SqlServer.Management.Common

Partial Public Class frmDataMigrationCenter
    Inherits System.Windows.Forms.Form

#Region "Snapshot Reset"
    ''' <summary>
    ''' Clears one dbo table on the given connection without an explicit transaction. It logs either
    ''' that the table was truncated or how many rows were deleted, then reseeds the identity only
    ''' on the delete path, because TRUNCATE already resets the identity counter in SQL Server.
    ''' </summary>
    Private Sub ResetSingleTableWithScopedTransaction(connection As SqlConnection, tableName As String)
        Dim resetMode = ResetTableRowsWithProgress(connection, tableName)
        If resetMode.Item2 Then
            AppendLog("اكتمل تنظيف: " & tableName & " => تم تفريغه سريعًا عبر TRUNCATE", False)
        Else
            AppendLog("اكتمل تنظيف: " & tableName & " => " & resetMode.Item1.ToString("N0", CultureInfo.InvariantCulture) & " صف", False)
        End If

        ' The last_value IS NOT NULL guard skips identities that never issued a value. RESEED 0 on
        ' such a table would make the first new row get 0 instead of 1. After rows existed, RESEED
        ' 0 with an increment of 1 makes the next insert get 1.
        If Not resetMode.Item2 AndAlso TableHasIdentityColumn(connection, Nothing, tableName) Then
            ' The name is embedded inside N'...' string literals, so single quotes are doubled to
            ' keep it inside the literal.
            Dim safeTableName = ("dbo." & tableName).Replace("'", "''")
            ExecuteMigrationResetNonQuery(connection,
                                          "IF EXISTS (" &
                                          "SELECT 1 FROM sys.identity_columns " &
                                          "WHERE object_id = OBJECT_ID(N'" & safeTableName & "') " &
                                          "AND last_value IS NOT NULL) " &
                                          "DBCC CHECKIDENT ('" & safeTableName & "', RESEED, 0) WITH NO_INFOMSGS",
                                          "إعادة ضبط العداد للجدول " & tableName)
        End If
    End Sub

    ''' <summary>
    ''' Returns (0, True) when TryTruncateTableForReset succeeds. Otherwise it deletes
    ''' MigrationResetDeleteBatchSize rows at a time until a batch removes nothing and returns
    ''' (total, False). Small batches keep each statement's lock and log footprint bounded, and each
    ''' statement is subject to the lock timeout separately.
    ''' </summary>
    Private Function ResetTableRowsWithProgress(connection As SqlConnection, tableName As String) As (DeletedRows As Integer, WasTruncated As Boolean)
        If TryTruncateTableForReset(connection, tableName) Then
            Return (0, True)
        End If
        Dim deletedRows As Integer = 0
        Dim lastReportedRows As Integer = 0
        Do
            Dim deletedNow = ExecuteMigrationResetNonQuery(connection,
                                                          "DELETE TOP (" & MigrationResetDeleteBatchSize.ToString(CultureInfo.InvariantCulture) & ") FROM dbo." & EscapeSqlIdentifier(tableName),
                                                          "تنظيف الجدول " & tableName)
            ' ExecuteNonQuery gives 0 once the table is empty, and -1 if row counts are suppressed
            ' on the session; both end the loop.
            If deletedNow <= 0 Then Exit Do
            deletedRows += deletedNow
            ' Progress is logged whenever at least one batch size of rows has accumulated since
            ' the last log line. With a batch size of 5000 and 12,300 rows, lines appear at 5,000
            ' and 10,000, the final 2,300 are not logged, and a fourth batch returning 0 exits
            ' with (12300, False).
            If deletedRows - lastReportedRows >= MigrationResetDeleteBatchSize Then
                AppendLog("  " & tableName & ": تم حذف " & deletedRows.ToString("N0", CultureInfo.InvariantCulture) & " صف حتى الآن", False)
                lastReportedRows = deletedRows
            End If
        Loop
        Return (deletedRows, False)
    End Function

    ''' <summary>
    ''' Same truncate-then-batch logic, but the truncate attempt and every DELETE batch are enlisted
    ''' in the caller's transaction. The whole clean-up therefore commits or rolls back with it.
    ''' </summary>
    Private Function ResetTableRowsWithProgress(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                tableName As String) As (DeletedRows As Integer, WasTruncated As Boolean)
        If TryTruncateTableForReset(connection, transaction, tableName) Then
            Return (0, True)
        End If
        Dim deletedRows As Integer = 0
        Dim lastReportedRows As Integer = 0
        Do
            Dim deletedNow = ExecuteMigrationResetNonQuery(connection,
                                                          transaction,
                                                          "DELETE TOP (" & MigrationResetDeleteBatchSize.ToString(CultureInfo.InvariantCulture) & ") FROM dbo." & EscapeSqlIdentifier(tableName),
                                                          "تنظيف الجدول " & tableName)
            If deletedNow <= 0 Then Exit Do
            deletedRows += deletedNow
            If deletedRows - lastReportedRows >= MigrationResetDeleteBatchSize Then
                AppendLog("  " & tableName & ": تم حذف " & deletedRows.ToString("N0", CultureInfo.InvariantCulture) & " صف حتى الآن", False)
                lastReportedRows = deletedRows
            End If
        Loop
        Return (deletedRows, False)
    End Function

    ''' <summary>
    ''' Prefixes the statement with SET LOCK_TIMEOUT, so a blocked statement fails with error 1222
    ''' after that many milliseconds instead of waiting indefinitely. CommandTimeout separately
    ''' bounds the whole batch on the client side. The SET stays in effect on the session for later
    ''' commands on the same connection.
    ''' </summary>
    Private Function ExecuteMigrationResetNonQuery(connection As SqlConnection,
                                                  transaction As SqlTransaction,
                                                  commandText As String,
                                                  actionDescription As String) As Integer
        Dim wrappedCommandText = "SET LOCK_TIMEOUT " & MigrationResetLockTimeoutMilliseconds.ToString(CultureInfo.InvariantCulture) & ";" & vbCrLf &
                                 commandText

        Using command As New SqlCommand(wrappedCommandText, connection, transaction)
            command.CommandTimeout = MigrationResetCommandTimeoutSeconds
            Try
                Return command.ExecuteNonQuery()
            Catch sqlLockEx As SqlException When sqlLockEx.Number = 1222
                Throw New InvalidOperationException(
                    "تعذر الحصول على قفل أثناء " & actionDescription & "." & vbCrLf &
                    "أغلق أي شاشة أخرى أو خدمة مرتبطة بنفس قاعدة البيانات ثم أعد المحاولة.",
                    sqlLockEx)
            Catch sqlTimeoutEx As SqlException When sqlTimeoutEx.Number = -2
                Throw New TimeoutException(
                    "استغرقت العملية وقتًا أطول من المسموح أثناء " & actionDescription & "." & vbCrLf &
                    "آخر خطوة كانت على قاعدة البيانات الحالية، ويمكننا الآن معرفة الجدول الذي تعطل عنده من السجل.",
                    sqlTimeoutEx)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Transaction-less twin of the wrapper above, used for identity reseeding and for seeding
    ''' reference rows on a fresh connection.
    ''' </summary>
    Private Function ExecuteMigrationResetNonQuery(connection As SqlConnection,
                                                  commandText As String,
                                                  actionDescription As String) As Integer
        Dim wrappedCommandText = "SET LOCK_TIMEOUT " & MigrationResetLockTimeoutMilliseconds.ToString(CultureInfo.InvariantCulture) & ";" & vbCrLf &
                                 commandText

        Using command As New SqlCommand(wrappedCommandText, connection)
            command.CommandTimeout = MigrationResetCommandTimeoutSeconds
            Try
                Return command.ExecuteNonQuery()
            Catch sqlLockEx As SqlException When sqlLockEx.Number = 1222
                Throw New InvalidOperationException(
                    "تعذر الحصول على قفل أثناء " & actionDescription & "." & vbCrLf &
                    "أغلق أي شاشة أخرى أو خدمة مرتبطة بنفس قاعدة البيانات ثم أعد المحاولة.",
                    sqlLockEx)
            Catch sqlTimeoutEx As SqlException When sqlTimeoutEx.Number = -2
                Throw New TimeoutException(
                    "استغرقت العملية وقتًا أطول من المسموح أثناء " & actionDescription & "." & vbCrLf &
                    "آخر خطوة كانت على قاعدة البيانات الحالية، ويمكننا الآن معرفة الجدول الذي تعطل عنده من السجل.",
                    sqlTimeoutEx)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Does nothing when dbo.Registration is absent. With existing rows it keeps exactly one and
    ''' promotes it to an active admin. With no rows it inserts the default admin. Every statement
    ''' uses the caller's transaction.
    ''' </summary>
    Private Sub ResetRegistrationToSingleAdmin(connection As SqlConnection, transaction As SqlTransaction)
        If Not TableExists(connection, transaction, "Registration") Then
            Exit Sub
        End If

        Dim userCount As Integer
        Using countCmd As New SqlCommand("SELECT COUNT(1) FROM dbo.Registration", connection, transaction)
            userCount = Convert.ToInt32(countCmd.ExecuteScalar())
        End Using

        If userCount > 0 Then
            ' Ranks every row and deletes all but the first through the CTE, which removes the
            ' underlying table rows. Order of preference: UserType Admin, then UserID admin (both
            ' trimmed, compared under the column collation), then non-null IDs before null ones,
            ' lowest ID first, then trimmed UserID. Example: (ID 5, Cashier, admin), (ID 3, Admin,
            ' boss) and (ID 1, Admin, admin) keep only ID 1.
            Dim dedupeSql =
";WITH RankedUsers AS" & vbCrLf &
"(" & vbCrLf &
"    SELECT *," & vbCrLf &
"           ROW_NUMBER() OVER" & vbCrLf &
"           (" & vbCrLf &
"               ORDER BY" & vbCrLf &
"                   CASE WHEN LTRIM(RTRIM(ISNULL(UserType, N''))) = N'Admin' THEN 0 ELSE 1 END," & vbCrLf &
"                   CASE WHEN LTRIM(RTRIM(ISNULL(UserID, N''))) = N'admin' THEN 0 ELSE 1 END," & vbCrLf &
"                   CASE WHEN ID IS NULL THEN 1 ELSE 0 END," & vbCrLf &
"                   ISNULL(ID, 2147483647)," & vbCrLf &
"                   LTRIM(RTRIM(ISNULL(UserID, N'')))" & vbCrLf &
"           ) AS RowNo" & vbCrLf &
"    FROM dbo.Registration" & vbCrLf &
")" & vbCrLf &
"DELETE FROM RankedUsers" & vbCrLf &
"WHERE RowNo > 1;"
            ExecuteSqlNonQuery(connection, transaction, dedupeSql)

            ' With one row left, TOP (1) always hits the survivor. It becomes an active Admin, and
            ' a blank UserID or Name is filled with admin or Administrator, while the password
            ' column is left as it was.
            Dim adminSql =
"UPDATE TOP (1) dbo.Registration" & vbCrLf &
"SET UserType = N'Admin'," & vbCrLf &
"    Active = N'Yes'," & vbCrLf &
"    UserID = CASE WHEN LTRIM(RTRIM(ISNULL(UserID, N''))) = N'' THEN N'admin' ELSE LTRIM(RTRIM(UserID)) END," & vbCrLf &
"    Name = CASE WHEN LTRIM(RTRIM(ISNULL(Name, N''))) = N'' THEN N'Administrator' ELSE Name END;"
            ExecuteSqlNonQuery(connection, transaction, adminSql)

            AppendLog("تنظيف: Registration => تم الإبقاء على مستخدم أدمن واحد فقط", False)
        Else
            ' The empty-table branch seeds the default admin, whose credentials are the ones
            ' written to the log below.
            InsertDefaultAdminRegistration(connection, transaction)
            AppendLog("تنظيف: Registration => تم إنشاء مستخدم الأدمن الافتراضي (admin / 1234)", False)
        End If
    End Sub

    ''' <summary>
    ''' Runs the Registration reset in its own transaction on an already open connection and returns
    ''' quietly for a null connection. A failed rollback is swallowed so that Throw rethrows the
    ''' original error with its stack intact.
    ''' </summary>
    Private Sub ResetRegistrationToSingleAdminWithScopedTransaction(connection As SqlConnection)
        If connection Is Nothing Then Exit Sub

        Using transaction As SqlTransaction = connection.BeginTransaction()
            Try
                ResetRegistrationToSingleAdmin(connection, transaction)
                transaction.Commit()
            Catch
                Try
                    transaction.Rollback()
                Catch
                End Try
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Inserts the default admin row with an encrypted password inside the caller's transaction. ID
    ''' is left to the server when it is an identity, and computed otherwise.
    ''' </summary>
    Private Sub InsertDefaultAdminRegistration(connection As SqlConnection, transaction As SqlTransaction)
        Dim encryptedPassword = Encrypt("1234")
        Dim hasIdentityId = RegistrationIdIsIdentity(connection, transaction)

        ' The identity path omits ID. RegistrationIdIsIdentity also reports True when the table
        ' has no ID column, so that case takes this path too.
        If hasIdentityId Then
            Using insertCmd As New SqlCommand(
"
INSERT INTO dbo.Registration(UserID, UserType, Password, Name, ContactNo, EmailID, JoiningDate, Active)
VALUES(@UserID, @UserType, @Password, @Name, @ContactNo, @EmailID, @JoiningDate, @Active)", connection, transaction)
                insertCmd.Parameters.AddWithValue("@UserID", "admin")
                insertCmd.Parameters.AddWithValue("@UserType", "Admin")
                insertCmd.Parameters.AddWithValue("@Password", encryptedPassword)
                insertCmd.Parameters.AddWithValue("@Name", "Administrator")
                insertCmd.Parameters.AddWithValue("@ContactNo", "")
                insertCmd.Parameters.AddWithValue("@EmailID", "")
                insertCmd.Parameters.AddWithValue("@JoiningDate", Date.Now)
                insertCmd.Parameters.AddWithValue("@Active", "Yes")
                insertCmd.ExecuteNonQuery()
            End Using
        Else
            ' Without an identity, the next ID is MAX(ID) + 1, which gives 1 for an empty table.
            ' It is read in the same transaction as the insert.
            Dim nextId As Integer
            Using idCmd As New SqlCommand("SELECT ISNULL(MAX(ID), 0) + 1 FROM dbo.Registration", connection, transaction)
                nextId = Convert.ToInt32(idCmd.ExecuteScalar())
            End Using

            Using insertCmd As New SqlCommand(
"
INSERT INTO dbo.Registration(ID, UserID, UserType, Password, Name, ContactNo, EmailID, JoiningDate, Active)
VALUES(@ID, @UserID, @UserType, @Password, @Name, @ContactNo, @EmailID, @JoiningDate, @Active)", connection, transaction)
                insertCmd.Parameters.AddWithValue("@ID", nextId)
                insertCmd.Parameters.AddWithValue("@UserID", "admin")
                insertCmd.Parameters.AddWithValue("@UserType", "Admin")
                insertCmd.Parameters.AddWithValue("@Password", encryptedPassword)
                insertCmd.Parameters.AddWithValue("@Name", "Administrator")
                insertCmd.Parameters.AddWithValue("@ContactNo", "")
                insertCmd.Parameters.AddWithValue("@EmailID", "")
                insertCmd.Parameters.AddWithValue("@JoiningDate", Date.Now)
                insertCmd.Parameters.AddWithValue("@Active", "Yes")
                insertCmd.ExecuteNonQuery()
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the minimum reference data after a reset, in a fixed order. The journal schema is
    ''' ensured before the accounting flags are seeded. The warehouse schema is ensured before the
    ''' default warehouse is seeded, because that seed queries dbo.Warehouses without checking the
    ''' table exists. Each cache is reset before its data is ensured, so the helpers reread the
    ''' database.
    ''' </summary>
    Private Sub EnsureMinimumResetReferenceData(targetConnectionString As String)
        AppendLog("المرجعيات: إعادة شجرة الحسابات وإيقاف الترحيل التلقائي...", False)
        AccountingAutomationHelper.ForgetAccountingSetup()
        AccountingJournalHelper.EnsureJournalSchema(targetConnectionString)
        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()
            ' Seeds row ID 1 with automation disabled only when it is missing. An existing row
            ' keeps its current flags. The transfer worker row below follows the same rule.
            If TableExists(connection, Nothing, "AccountingAutomation") Then
                ExecuteMigrationResetNonQuery(connection,
                                              "IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAutomation WHERE ID=1) INSERT dbo.AccountingAutomation(ID,Enabled,ZeroOpening) VALUES(1,0,0);",
                                              "تهيئة المحاسبة")
            End If
            If TableExists(connection, Nothing, "AccountingTransferWorker") Then
                ExecuteMigrationResetNonQuery(connection,
                                              "IF NOT EXISTS(SELECT 1 FROM dbo.AccountingTransferWorker WHERE ID=1) INSERT dbo.AccountingTransferWorker(ID,Enabled) VALUES(1,0);",
                                              "تهيئة الترحيل")
            End If
        End Using
        AppendLog("المرجعيات: تجهيز الأدوار الافتراضية...", False)
        EmployeeHelper.EnsureDefaultSecurityRolesCatalog(targetConnectionString)
        AppendLog("المرجعيات: تجهيز الحسابات المالية...", False)
        FinanceAccountHelper.EnsureFinanceAccountSchema(targetConnectionString)
        AppendLog("المرجعيات: تجهيز المخازن...", False)
        WarehouseHelper.EnsureWarehouseSchema(targetConnectionString)
        AppendLog("المرجعيات: إضافة المخزن الافتراضي عند الحاجة...", False)
        EnsureDefaultWarehouseSeed(targetConnectionString)
        AppendLog("المرجعيات: إضافة عميل النقدي (كود 0 في البيع)...", False)
        ' Clears the cached cash customer before EnsureCashCustomer, then refreshes the POS
        ' default-customer cache so open sales screens see the recreated row.
        CashCustomerHelper.ResetCashCustomerCache()
        CashCustomerHelper.EnsureCashCustomer(targetConnectionString)
        frmPOS.RefreshDefaultCustomerSelectionCache()
        AppendLog("المرجعيات: تحديث كاش الوحدات...", False)
        ProductUnitHelper.InvalidateProductUnitCaches(0)
        AppendLog("المرجعيات: تجهيز هيكل وحدات الأصناف...", False)
        ProductUnitHelper.EnsureProductUnitSchema()
        AppendLog("المرجعيات: اكتمل التجهيز المرجعي.", False)
    End Sub

    ''' <summary>
    ''' Inserts one active internal Main warehouse, flagged as default for purchase, sale and
    ''' transfer with replication off. It skips blank connection strings and any database that
    ''' already has at least one warehouse.
    ''' </summary>
    Private Sub EnsureDefaultWarehouseSeed(targetConnectionString As String)
        If String.IsNullOrWhiteSpace(targetConnectionString) Then
            Exit Sub
        End If

        Using connection As New SqlConnection(targetConnectionString)
            connection.Open()

            Using countCmd As New SqlCommand("SELECT COUNT(1) FROM dbo.Warehouses", connection)
                Dim warehouseCount As Integer = Convert.ToInt32(countCmd.ExecuteScalar())
                ' Exiting inside the Using blocks still disposes the command and closes the
                ' connection.
                If warehouseCount > 0 Then
                    Exit Sub
                End If
            End Using

            Using insertCmd As New SqlCommand(
"
INSERT INTO dbo.Warehouses
(
    WarehouseName,
    WarehouseScope,
    WarehouseKind,
    ServerAddress,
    IsReplicationEnabled,
    IsActive,
    IsDefaultPurchase,
    IsDefaultSale,
    IsDefaultTransfer,
    CreatedAt
)
VALUES
(
    @WarehouseName,
    @WarehouseScope,
    @WarehouseKind,
    NULL,
    0,
    1,
    1,
    1,
    1,
    GETDATE()
)", connection)
                insertCmd.Parameters.AddWithValue("@WarehouseName", "المخزن الرئيسي")
                insertCmd.Parameters.AddWithValue("@WarehouseScope", "Internal")
                insertCmd.Parameters.AddWithValue("@WarehouseKind", "Main")
                insertCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Reports whether Registration.ID is an identity column. A missing ID column yields True so
    ''' callers omit ID from the insert. A missing sys.columns row becomes 0, which yields False.
    ''' </summary>
    Private Function RegistrationIdIsIdentity(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not TableHasColumn(connection, transaction, "Registration", "ID") Then
            Return True
        End If

        Using identityCmd As New SqlCommand(
"
SELECT TOP 1 ISNULL(c.is_identity, 0)
FROM sys.columns c
WHERE c.object_id = OBJECT_ID(N'dbo.Registration')
  AND c.name = N'ID'", connection, transaction)
            Dim result = identityCmd.ExecuteScalar()
            Return Convert.ToInt32(If(result, 0)) > 0
        End Using
    End Function
    ''' <summary>
    ''' Checks for the table in the dbo schema only, with the name passed as a parameter. A null
    ''' connection or blank name yields False without querying.
    ''' </summary>
    Private Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return False

        Using existsCmd As New SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME=@TableName", connection, transaction)
            existsCmd.Parameters.AddWithValue("@TableName", tableName)
            Return Convert.ToInt32(existsCmd.ExecuteScalar()) > 0
        End Using
    End Function
    ''' <summary>
    ''' True when the named dbo table has an identity column. SQL Server allows at most one per
    ''' table, so the count is 0 or 1.
    ''' </summary>
    Private Function TableHasIdentityColumn(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return False

        Using existsCmd As New SqlCommand(
"
SELECT COUNT(1)
FROM sys.identity_columns ic
INNER JOIN sys.tables t ON ic.object_id = t.object_id
WHERE SCHEMA_NAME(t.schema_id)='dbo' AND t.name=@TableName", connection, transaction)
            existsCmd.Parameters.AddWithValue("@TableName", tableName)
            Return Convert.ToInt32(existsCmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Parameterized dbo-only column check, returning False for a null connection or a blank table
    ''' or column name.
    ''' </summary>
    Private Function TableHasColumn(connection As SqlConnection,
                                    transaction As SqlTransaction,
                                    tableName As String,
                                    columnName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(columnName) Then Return False

        Using existsCmd As New SqlCommand(
"
SELECT COUNT(1)
FROM INFORMATION_SCHEMA.COLUMNS
WHERE TABLE_SCHEMA='dbo'
  AND TABLE_NAME=@TableName
  AND COLUMN_NAME=@ColumnName", connection, transaction)
            existsCmd.Parameters.AddWithValue("@TableName", tableName)
            existsCmd.Parameters.AddWithValue("@ColumnName", columnName)
            Return Convert.ToInt32(existsCmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' CommandTimeout 0 means no client timeout and no lock timeout prefix, unlike
    ''' ExecuteMigrationResetNonQuery, so this path can wait indefinitely on locks.
    ''' </summary>
    Private Function ExecuteSqlNonQuery(connection As SqlConnection,
                                        transaction As SqlTransaction,
                                        commandText As String) As Integer
        Using command As New SqlCommand(commandText, connection, transaction)
            command.CommandTimeout = 0
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Runs a long statement on a thread-pool task over the caller's connection and transaction,
    ''' while the calling thread waits in 300 ms slices and pumps UI messages. The session id is
    ''' read first, because the connection stays busy until the command finishes and the diagnostics
    ''' must use a second connection.
    ''' </summary>
    Private Function ExecuteSqlNonQueryWithWatchdog(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    commandText As String) As Integer
        Dim sqlSessionId As Integer
        Using identityCommand As New SqlCommand("SELECT @@SPID", connection, transaction)
            sqlSessionId = Convert.ToInt32(identityCommand.ExecuteScalar())
        End Using

        Dim commandTask As Task(Of Integer) = Task.Run(Function()
                                                           Using command As New SqlCommand(commandText, connection, transaction)
                                                               command.CommandTimeout = 0
                                                               Return command.ExecuteNonQuery()
                                                           End Using
                                                       End Function)
        Dim startedAt = DateTime.Now
        Dim nextDiagAt = startedAt.AddSeconds(15)
        Dim sysdmAvailable As Boolean = True

        ' Roughly every 15 seconds a progress line is logged with the whole seconds elapsed, for
        ' example 15, 30 and 45 plus up to one 300 ms slice of drift each.
        Do While Not commandTask.Wait(300)
            Application.DoEvents()
            If DateTime.Now < nextDiagAt Then Continue Do

            nextDiagAt = DateTime.Now.AddSeconds(15)
            Dim elapsedText = CInt(DateTime.Now.Subtract(startedAt).TotalSeconds).ToString(CultureInfo.InvariantCulture) & " ث"

            ' After the first failed diagnostic query, for example when the login cannot read the
            ' DMVs, later lines show only the elapsed time instead of retrying.
            If Not sysdmAvailable Then
                AppendLog("    ... لسه شغال (" & elapsedText & ")", False)
                Continue Do
            End If

            Try
                Dim activity = DescribeSqlSessionActivity(sqlSessionId)
                AppendLog("    ... لسه شغال (" & elapsedText & ") | " & activity, False)
            Catch diagEx As Exception
                sysdmAvailable = False
                AppendLog("    ... لسه شغال (" & elapsedText & ") | تعذر قراءة حالة SQL: " & diagEx.Message, False)
            End Try
        Loop

        ' GetAwaiter().GetResult() returns the row count or rethrows the command's own exception
        ' rather than wrapping it in an AggregateException.
        Return commandTask.GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Opens a separate connection to the target database and describes the session's current
    ''' request. The description covers status and command, wait type and time, the blocking session
    ''' with its program and host, the containing object, and the running statement. It returns a
    ''' fixed message when no request is active.
    ''' </summary>
    Private Function DescribeSqlSessionActivity(sessionId As Integer) As String
        Using diagConn As New SqlConnection(GetTargetConnectionString())
            diagConn.Open()

            ' Statement offsets are byte positions in Unicode text, so they are halved to get
            ' characters. An end offset of -1 means the statement runs to the end, taken here as
            ' 400 characters. Line breaks become spaces and the text is cut to 200 characters.
            Using command As New SqlCommand(
"SELECT TOP (1)
    r.status, r.command, ISNULL(r.wait_type, N'-') AS wait_type, r.wait_time, r.blocking_session_id,
    ISNULL(OBJECT_NAME(t.objectid, t.dbid), N'') AS object_name,
    LEFT(REPLACE(REPLACE(SUBSTRING(t.text, r.statement_start_offset / 2 + 1,
        CASE WHEN r.statement_end_offset = -1 THEN 400 ELSE (r.statement_end_offset - r.statement_start_offset) / 2 + 1 END), CHAR(13), N' '), CHAR(10), N' '), 200) AS stmt,
    ISNULL(bs.program_name, N'') AS blocker_program, ISNULL(bs.host_name, N'') AS blocker_host
FROM sys.dm_exec_requests r
OUTER APPLY sys.dm_exec_sql_text(r.sql_handle) t
LEFT JOIN sys.dm_exec_sessions bs ON bs.session_id = r.blocking_session_id
WHERE r.session_id = @SessionID;", diagConn)
                command.CommandTimeout = 10
                command.Parameters.AddWithValue("@SessionID", sessionId)

                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then
                        Return "لا يوجد طلب نشط"
                    End If

                    Dim parts As New StringBuilder()
                    parts.Append(reader("status").ToString()).Append(" ").Append(reader("command").ToString())
                    parts.Append(" | wait=").Append(reader("wait_type").ToString()).Append(" ").Append(reader("wait_time").ToString()).Append("ms")

                    ' A blocking_session_id of 0 means the request is not blocked, so blocker
                    ' details are added only for positive ids.
                    Dim blockingSession As Integer = Convert.ToInt32(reader("blocking_session_id"))
                    If blockingSession > 0 Then
                        parts.Append(" | مقفول بواسطة جلسة ").Append(blockingSession).Append(" (").Append(reader("blocker_program").ToString()).Append(" / ").Append(reader("blocker_host").ToString()).Append(")")
                    End If

                    If reader("object_name").ToString() <> "" Then
                        parts.Append(" | داخل: ").Append(reader("object_name").ToString())
                    End If

                    parts.Append(" | ").Append(reader("stmt").ToString().Trim())
                    Return parts.ToString()
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Wraps a single name in brackets and doubles any closing bracket, so Order]Items becomes
    ''' [Order]]Items]. Null becomes []. A dotted name is treated as one identifier.
    ''' </summary>
    Private Function EscapeSqlIdentifier(identifier As String) As String
        Return "[" & (If(identifier, "")).Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' The INFORMATION_SCHEMA lookup is not limited to dbo, so a same-named table in another schema
    ''' can also match. When it finds nothing, the schema-only query is tried.
    ''' </summary>
    Private Function ColumnExists(connection As SqlConnection, tableName As String, columnName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(columnName) Then
            Return False
        End If

        If Not TableExists(connection, tableName) Then
            Return False
        End If

        Using existsCmd As New SqlCommand(
            "SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@TableName AND COLUMN_NAME=@ColumnName",
            connection)
            existsCmd.Parameters.AddWithValue("@TableName", tableName)
            existsCmd.Parameters.AddWithValue("@ColumnName", columnName)
            Dim exists = Convert.ToInt32(existsCmd.ExecuteScalar()) > 0
            If exists Then Return True
        End Using

        ' Fall back to the columns reported by an empty SELECT.
        Dim actualColumns = GetColumnsBySchemaOnlyQuery(connection, tableName)
        Return actualColumns.Contains(columnName)
    End Function

    ''' <summary>
    ''' Returns a case-insensitive set of the column names that SELECT TOP 0 reports through a
    ''' schema-only reader, so no rows are read. Names that NormalizeCode turns blank are skipped.
    ''' Any error, such as a missing table, yields the set gathered so far, usually empty.
    ''' </summary>
    Private Function GetColumnsBySchemaOnlyQuery(connection As SqlConnection,
                                                 tableName As String) As HashSet(Of String)
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) Then Return columns

        Try
            Using cmd As New SqlCommand("SELECT TOP 0 * FROM " & EscapeSqlIdentifier(tableName), connection)
                Using rdr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.SchemaOnly)
                    Dim schemaTable As DataTable = rdr.GetSchemaTable()
                    If schemaTable Is Nothing Then Return columns
                    For Each row As DataRow In schemaTable.Rows
                        Dim columnName = NormalizeCode(row("ColumnName"))
                        If columnName <> "" Then
                            columns.Add(columnName)
                        End If
                    Next
                End Using
            End Using
        Catch
        End Try

        Return columns
    End Function

    ''' <summary>
    ''' Logs the connected source database and server, then up to 30 similarly named objects. Any
    ''' failure is written to the log instead of being thrown, so this diagnostic never interrupts
    ''' the caller.
    ''' </summary>
    Private Sub AppendProgram2DiscoveryHints()
        Try
            Using sourceConn As New SqlConnection(BuildSourceConnectionString())
                sourceConn.Open()
                AppendLog("- قاعدة المصدر المتصلة: " & sourceConn.Database, False)
                AppendLog("- الخادم: " & sourceConn.DataSource, False)

                Dim candidates = DiscoverSimilarSourceObjects(sourceConn)
                If candidates.Count = 0 Then
                    AppendLog("- لم يتم العثور على كائنات مشابهة لأسماء ES المتوقعة داخل قاعدة المصدر.", False)
                    Exit Sub
                End If

                AppendLog("- كائنات مشابهة موجودة في قاعدة المصدر:", False)
                For Each objectName In candidates
                    AppendLog("  * " & objectName, False)
                Next
            End Using
        Catch ex As Exception
            AppendLog("- تعذر استخراج تشخيص إضافي للجداول: " & ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Lists up to 30 table or view names whose names contain any of the listed keywords, ordered
    ''' by name. When SourceSupportsSynonymCatalog allows it, synonyms are added through UNION,
    ''' which also removes duplicate names.
    ''' </summary>
    Private Function DiscoverSimilarSourceObjects(connection As SqlConnection) As List(Of String)
        Dim names As New List(Of String)()
        If connection Is Nothing Then Return names

        Dim sql As New StringBuilder(
            "SELECT TOP 30 name" & vbCrLf &
            "FROM" & vbCrLf &
            "(" & vbCrLf &
            "    SELECT t.TABLE_NAME AS name" & vbCrLf &
            "    FROM INFORMATION_SCHEMA.TABLES t" & vbCrLf &
            "    WHERE t.TABLE_NAME LIKE '%Product%'" & vbCrLf &
            "       OR t.TABLE_NAME LIKE '%Store%'" & vbCrLf &
            "       OR t.TABLE_NAME LIKE '%Vendor%'" & vbCrLf &
            "       OR t.TABLE_NAME LIKE '%Customer%'" & vbCrLf &
            "       OR t.TABLE_NAME LIKE '%Unit%'" & vbCrLf &
            "       OR t.TABLE_NAME LIKE '%Company%'")

        If SourceSupportsSynonymCatalog(connection) Then
            sql.AppendLine()
            sql.AppendLine()
            sql.AppendLine("    UNION")
            sql.AppendLine()
            sql.AppendLine("    SELECT s.name")
            sql.AppendLine("    FROM sys.synonyms s")
            sql.AppendLine("    WHERE s.name LIKE '%Product%'")
            sql.AppendLine("       OR s.name LIKE '%Store%'")
            sql.AppendLine("       OR s.name LIKE '%Vendor%'")
            sql.AppendLine("       OR s.name LIKE '%Customer%'")
            sql.AppendLine("       OR s.name LIKE '%Unit%'")
            sql.AppendLine("       OR s.name LIKE '%Company%'")
        End If

        ' The derived table is closed and aliased q in both variants, so the final ORDER BY and
        ' TOP apply to the combined list.
        sql.AppendLine(") q")
        sql.Append("ORDER BY name")

        Using cmd As New SqlCommand(sql.ToString(), connection),
              reader = cmd.ExecuteReader()
            While reader.Read()
                Dim objectName = NormalizeCode(reader("name"))
                If objectName <> "" Then
                    names.Add(objectName)
                End If
            End While
        End Using

        Return names
    End Function
#End Region

End Class
