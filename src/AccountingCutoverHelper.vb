''' <summary>
''' Manages a single-row accounting start plan (start date and branch) and surveys existing data
''' against that date. EnsureAccountingCutoverSchema must run before the save and read methods can
''' use the plan and audit tables. SaveAccountingCutoverPlan refuses any change once the tables it
''' checks show that automated openings, recorded openings or source postings exist.
''' ReadCutoverInventory opens one connection and hands it to ScanSource and ScanOpeningLedger,
''' which append status rows to a shared DataTable. A scan that fails adds an error row for its
''' source instead of ending the whole report.
''' </summary>
Module AccountingCutoverHelper
    Public Sub EnsureAccountingCutoverSchema(connectionString As String)
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction()
                ' The exclusive application lock is owned by the transaction, so concurrent
                ' callers queue here and the check-then-create steps cannot race; commit releases
                ' it. A negative lock result raises a severity-16 error, which surfaces as
                ' SqlException, so the transaction is rolled back when disposed without commit.
                Using cmd As New SqlClient.SqlCommand("DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingCutoverSchema',@LockMode='Exclusive',@LockOwner='Transaction'; IF @r<0 RAISERROR('Accounting setup lock failed',16,1);" & vbLf &
"IF OBJECT_ID('dbo.AccountingCutover','U') IS NULL" & vbLf &
"CREATE TABLE dbo.AccountingCutover(ID int NOT NULL PRIMARY KEY CHECK(ID=1), StartDate datetime NOT NULL, BranchName nvarchar(150) NOT NULL, UpdatedBy nvarchar(150) NOT NULL, UpdatedAt datetime NOT NULL DEFAULT(GETDATE()));" & vbLf &
"IF OBJECT_ID('dbo.AccountingCutoverAudit','U') IS NULL" & vbLf &
"CREATE TABLE dbo.AccountingCutoverAudit(AuditID int IDENTITY PRIMARY KEY, StartDate datetime NOT NULL, BranchName nvarchar(150) NOT NULL, ChangedBy nvarchar(150) NOT NULL, ChangedAt datetime NOT NULL DEFAULT(GETDATE()));", cn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Upserts the single plan row and writes an audit row in one serializable transaction, but
    ''' only while no opening or posting activity exists.
    ''' </summary>
    Public Sub SaveAccountingCutoverPlan(connectionString As String, startDate As DateTime, branchName As String, userName As String)
        ' The trimmed length limit matches the nvarchar(150) BranchName column, and the trimmed
        ' value is what gets stored.
        If String.IsNullOrWhiteSpace(branchName) OrElse branchName.Trim().Length > 150 Then Throw New ApplicationException("أدخل اسم الفرع (حتى 150 حرفًا).")
        ' 1753-01-01 is the lowest value the SQL datetime type accepts, so earlier dates would
        ' fail on insert.
        If startDate.Date < New DateTime(1753, 1, 1) Then Throw New ApplicationException("تاريخ البداية غير صالح.")
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation together with UPDLOCK,HOLDLOCK on the guard tables keeps
            ' range locks until commit, so no other session can add an opening or posting row
            ' between these checks and the plan write.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                ' A missing table counts as zero, so the guard still works before the related
                ' schema exists.
                Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID('dbo.AccountingAutomation','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingAutomation WITH(UPDLOCK,HOLDLOCK) WHERE ZeroOpening=1", cn, tx)
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("البداية الصفرية معتمدة تلقائيًا؛ لا يمكن تغيير تاريخها بعد بدء التشغيل.")
                End Using
                Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID('dbo.AccountingOpening','U') IS NOT NULL SELECT COUNT(*) FROM dbo.AccountingOpening WITH(UPDLOCK,HOLDLOCK) ELSE SELECT 0", cn, tx)
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("تم اعتماد الافتتاحي؛ لا يمكن تغيير تاريخ البداية أو الفرع.")
                End Using
                Using cmd As New SqlClient.SqlCommand("IF OBJECT_ID('dbo.AccountingSourcePosting','U') IS NOT NULL SELECT COUNT(*) FROM dbo.AccountingSourcePosting WITH(UPDLOCK,HOLDLOCK) ELSE SELECT 0", cn, tx)
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("بدأ ترحيل الحركات؛ لا يمكن تغيير خطة البداية بعد الترحيل.")
                End Using
                ' The UPDATE-then-INSERT keeps exactly one plan row, which the CHECK(ID=1)
                ' constraint also enforces. The audit insert runs on every save, including one
                ' that writes the same values again.
                Using cmd As New SqlClient.SqlCommand("UPDATE dbo.AccountingCutover WITH(UPDLOCK,HOLDLOCK) SET StartDate=@date,BranchName=@branch,UpdatedBy=@user,UpdatedAt=GETDATE() WHERE ID=1;" & vbLf &
"IF @@ROWCOUNT=0 INSERT dbo.AccountingCutover(ID,StartDate,BranchName,UpdatedBy) VALUES(1,@date,@branch,@user);" & vbLf &
"INSERT dbo.AccountingCutoverAudit(StartDate,BranchName,ChangedBy) VALUES(@date,@branch,@user);", cn, tx)
                    ' The user column is NOT NULL, so a null userName is stored as an empty
                    ' string.
                    cmd.Parameters.AddWithValue("@date", startDate.Date) : cmd.Parameters.AddWithValue("@branch", branchName.Trim()) : cmd.Parameters.AddWithValue("@user", If(userName, ""))
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The query yields at most one row because ID is constrained to 1.
    ''' </summary>
    Public Function ReadAccountingCutoverPlan(connectionString As String) As DataTable
        Return ReadAccountingTable(connectionString, "SELECT StartDate,BranchName FROM dbo.AccountingCutover WHERE ID=1")
    End Function

    ''' <summary>
    ''' Builds a report with one row per source and review bucket. For example, InvoiceInfo might
    ''' produce separate rows for excluded documents, pre-start documents and documents from the
    ''' start date.
    ''' </summary>
    Public Function ReadCutoverInventory(connectionString As String, startDate As DateTime) As DataTable
        Dim result As New DataTable
        result.Columns.Add("المصدر", GetType(String)) : result.Columns.Add("التصنيف", GetType(String)) : result.Columns.Add("العدد", GetType(Long)) : result.Columns.Add("أقدم تاريخ", GetType(Date)) : result.Columns.Add("أحدث تاريخ", GetType(Date))
        Using cn As New SqlClient.SqlConnection(connectionString)
            cn.Open()
            ' These session settings stay on the connection for every scan below. A blocked read
            ' fails after 3 seconds, and in a deadlock this session is the one chosen to fail;
            ' either case becomes that source's error row.
            Using cfg As New SqlClient.SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;", cn)
                cfg.ExecuteNonQuery()
            End Using
            ScanSource(cn, result, "InvoiceInfo", "InvoiceDate", "فواتير البيع", startDate)
            ScanSource(cn, result, "Stock", "Date", "فواتير الشراء", startDate)
            ScanSource(cn, result, "SalesReturn", "Date", "مرتجعات البيع", startDate)
            ScanSource(cn, result, "PurchaseReturn", "Date", "مرتجعات الشراء", startDate)
            ScanSource(cn, result, "FinanceMovement", "MovementDate", "الحركات المالية", startDate)
            ScanSource(cn, result, "StockMovement", "MovementDate", "حركات المخزون (ليست قيودًا إضافية)", startDate)
            ScanOpeningLedger(cn, result, "LedgerBook", "افتتاحيات الدفتر القديم للعملاء والمخزون")
            ScanOpeningLedger(cn, result, "SupplierLedgerBook", "افتتاحيات الدفتر القديم للموردين")
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Counts rows whose trimmed Label equals one of the listed opening captions and reports their
    ''' date range. Rows with other labels are not counted, which the zero-count message says.
    ''' </summary>
    Private Sub ScanOpeningLedger(cn As SqlClient.SqlConnection, result As DataTable, table As String, caption As String)
        Try
            If Not HasColumn(cn, table, "Label") OrElse Not HasColumn(cn, table, "Date") Then
                result.Rows.Add(caption, "المصدر أو الحقول غير متاحة — تحتاج مراجعة", DBNull.Value, DBNull.Value, DBNull.Value) : Return
            End If
            ' Table names come only from the fixed calls in ReadCutoverInventory and are
            ' bracket-quoted. A NULL Label is treated as empty, so it never matches.
            Using cmd As New SqlClient.SqlCommand("SELECT COUNT_BIG(*) AS N,MIN([Date]) AS FirstDate,MAX([Date]) AS LastDate FROM dbo.[" & table & "] WHERE LTRIM(RTRIM(ISNULL(Label,N''))) IN(N'الرصيد الافتتاحي',N'رصيد افتتاحي مخزون',N'Opening Balance')", cn)
                cmd.CommandTimeout = 15
                Using rd = cmd.ExecuteReader()
                    ' An aggregate without GROUP BY returns exactly one row, so Read succeeds even
                    ' for an empty table. MIN and MAX then come back as DBNull.
                    rd.Read()
                    result.Rows.Add(caption, If(CLng(rd("N")) = 0, "لا توجد افتتاحيات بهذه المسميات؛ لا يثبت غياب أرصدة أخرى", "أرصدة افتتاحية قديمة — تحتاج مطابقة؛ لا تُرحّل مرة أخرى تلقائيًا"), rd("N"), rd("FirstDate"), rd("LastDate"))
                End Using
            End Using
        Catch ex As SqlClient.SqlException
            result.Rows.Add(caption, "تعذر فحص الافتتاحيات: " & ex.Message, DBNull.Value, DBNull.Value, DBNull.Value)
        End Try
    End Sub

    ''' <summary>
    ''' OBJECT_ID returns NULL for a missing table, so the count is 0 and the result is False rather
    ''' than an error.
    ''' </summary>
    Private Function HasColumn(cn As SqlClient.SqlConnection, table As String, column As String) As Boolean
        Using cmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@table) AND name=@column", cn)
            cmd.Parameters.AddWithValue("@table", "dbo." & table) : cmd.Parameters.AddWithValue("@column", column) : Return CInt(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Classifies every row of one source into review buckets with a single grouped query. Each
    ''' bucket becomes one report row with its count and date range.
    ''' </summary>
    Private Sub ScanSource(cn As SqlClient.SqlConnection, result As DataTable, table As String, dateColumn As String, caption As String, startDate As DateTime)
        Try
            If Not HasColumn(cn, table, dateColumn) Then result.Rows.Add(caption, "المصدر أو حقل التاريخ غير متاح — يحتاج مراجعة", DBNull.Value, DBNull.Value, DBNull.Value) : Return
            ' The default "1=0" never matches, so tables without a status rule skip the two status
            ' buckets and are split by date alone.
            Dim finalPredicate = "1=0"
            Dim reviewGuard = "1=0"
            If table = "InvoiceInfo" AndAlso HasColumn(cn, table, "WorkflowState") Then
                finalPredicate = "[WorkflowState] IN (0,2,3)"
                reviewGuard = "([WorkflowState] IS NULL OR [WorkflowState] NOT IN (0,1,2,3))"
            ElseIf table = "InvoiceInfo" AndAlso HasColumn(cn, table, "InvoiceStatus") Then
                finalPredicate = "[InvoiceStatus] IN (0,2)"
                reviewGuard = "([InvoiceStatus] IS NULL OR [InvoiceStatus] NOT IN (0,1,2))"
            ElseIf table = "InvoiceInfo" Then
                ' Without a known status column, "1=1" sends every invoice into the
                ' unresolved-status bucket instead of treating it as final.
                reviewGuard = "1=1"
            ElseIf table = "Stock" AndAlso HasColumn(cn, table, "PurchaseSaveState") AndAlso HasColumn(cn, table, "IsDeleted") Then
                finalPredicate = "([PurchaseSaveState] IN (1,2,3) OR [IsDeleted]=1)"
                reviewGuard = "([PurchaseSaveState] IS NULL OR [PurchaseSaveState] NOT IN (0,1,2,3) OR [IsDeleted] IS NULL)"
            ElseIf table = "Stock" Then
                reviewGuard = "1=1"
            End If
            ' CASE takes the first branch that matches, so the order sets priority. With
            ' WorkflowState, a row in state 2 is excluded whatever its date. A row in state 1
            ' dated before the start falls to the pre-start bucket. A row in state 7 goes to the
            ' review bucket.
            Dim state = "CASE WHEN " & finalPredicate & " THEN N'غير مكتملة / معلقة / محذوفة — مستبعدة من الترحيل' " &
                "WHEN " & reviewGuard & " THEN N'حالة المستند غير محسومة — تحت المراجعة' " &
                "WHEN [" & dateColumn & "] IS NULL THEN N'بلا تاريخ — تحت المراجعة' " &
                "WHEN [" & dateColumn & "]<@start THEN N'حركات سابقة لتاريخ بدء المحاسبة — تحت المراجعة' " &
                "ELSE N'من تاريخ البداية — بانتظار فحص الربط المحاسبي' END"
            ' The CASE expression is repeated in GROUP BY because SQL Server does not allow a
            ' select alias there. Both copies use the same @start parameter.
            Using cmd As New SqlClient.SqlCommand("SELECT " & state & " AS ReviewState,COUNT_BIG(*) AS ItemCount,MIN([" & dateColumn & "]) AS FirstDate,MAX([" & dateColumn & "]) AS LastDate FROM dbo.[" & table & "] GROUP BY " & state, cn)
                cmd.CommandTimeout = 15 : cmd.Parameters.AddWithValue("@start", startDate.Date)
                Using rd = cmd.ExecuteReader()
                    ' A table with no rows returns no groups, so an explicit zero-count row is
                    ' added so the source still appears in the report.
                    Dim any = False
                    While rd.Read()
                        any = True : result.Rows.Add(caption, rd("ReviewState"), rd("ItemCount"), rd("FirstDate"), rd("LastDate"))
                    End While
                    If Not any Then result.Rows.Add(caption, "لا توجد سجلات", 0L, DBNull.Value, DBNull.Value)
                End Using
            End Using
        Catch ex As SqlClient.SqlException
            ' The failure is reported as a row, so a source that could not be read is not taken to
            ' be empty, and the remaining scans still run.
            result.Rows.Add(caption, "تعذر الفحص؛ لم يُعتبر المصدر خاليًا: " & ex.Message, DBNull.Value, DBNull.Value, DBNull.Value)
        End Try
    End Sub
End Module
