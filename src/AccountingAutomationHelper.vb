' Prepares and maintains automatic accounting in a SQL Server database. EnsureAccountingAutomation
' runs four steps in order: schema setup, finance maps, party accounts, and a first start for an
' empty database. Setup is cached per server and database, keyed by the database's create_date, so
' it runs again if the database is recreated or the AccountingAutomation row or party table is
' missing. The Friend helpers share one SqlCommand, with its connection, transaction and parameter
' collection, inside the caller's transaction. SaveAutoRevision posts a new journal revision only
' when the source snapshot hash changes, and reverses the previous journal first.
Imports System.Data.SqlClient

Public Module AccountingAutomationHelper
    ''' <summary>
    ''' Maps a SetupKey to the database create_date recorded after a successful setup. Every read
    ''' and write locks the dictionary itself.
    ''' </summary>
    Private ReadOnly _setupDone As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Setup runs first so that the AccountingAutomation table exists before
    ''' TryInitializeEmptyAccounting updates it.
    ''' </summary>
    Public Sub EnsureAccountingAutomation(ByVal cs As String)
        EnsureAccountingSetup(cs)
        EnsureAutomaticFinanceMaps(cs)
        ' Any failure while creating party accounts is swallowed, so initialization still
        ' continues.
        Try : EnsurePartyAccounts(cs, 30) : Catch : End Try
        TryInitializeEmptyAccounting(cs)
    End Sub

    ''' <summary>
    ''' Reduces a connection string to server|database. For example, "Data Source=srv;Initial
    ''' Catalog=Shop" gives "srv|Shop", so strings that differ only in credentials or options share
    ''' one cache entry. If the string cannot be parsed, the raw string is the key.
    ''' </summary>
    Private Function SetupKey(ByVal cs As String) As String
        Try
            Dim b As New SqlConnectionStringBuilder(cs)
            Return b.DataSource & "|" & b.InitialCatalog
        Catch
            Return cs
        End Try
    End Function

    ''' <summary>
    ''' Empties the cache, so the next EnsureAccountingSetup call for each database runs the full
    ''' setup again.
    ''' </summary>
    Public Sub ForgetAccountingSetup()
        SyncLock _setupDone : _setupDone.Clear() : End SyncLock
    End Sub

    Public Sub EnsureAccountingSetup(ByVal cs As String)
        Dim key = SetupKey(cs)
        ' Ready is 1 only when both tables exist and the singleton row ID=1 is present; the count
        ' runs only after both tables are confirmed. create_date identifies this physical
        ' database, so a dropped and recreated database with the same name no longer matches the
        ' cached date.
        Dim t = ReadAccountingTable(cs,
            "DECLARE @ready int=0;" & vbLf &
            "IF OBJECT_ID('dbo.AccountingAutomation','U') IS NOT NULL AND OBJECT_ID('dbo.AccountingPartyAccount','U') IS NOT NULL" & vbLf &
            " EXEC sp_executesql N'SELECT @r=COUNT(*) FROM dbo.AccountingAutomation WHERE ID=1',N'@r int OUTPUT',@r=@ready OUTPUT;" & vbLf &
            "SELECT d.create_date,@ready AS Ready FROM sys.databases d WHERE d.database_id=DB_ID();")
        ' If sys.databases returns no row, Date.MinValue is used as the creation marker.
        Dim created = If(t.Rows.Count = 0, Date.MinValue, CDate(t.Rows(0)("create_date")))
        Dim ready = t.Rows.Count > 0 AndAlso CInt(t.Rows(0)("Ready")) = 1
        SyncLock _setupDone
            Dim d As Date
            ' Setup is skipped only when the database is ready and the cached date equals this
            ' database's create_date. The lock is released before setup runs, so two callers can
            ' both run it; the existence checks and the application lock absorb the repeat.
            If ready AndAlso _setupDone.TryGetValue(key, d) AndAlso d = created Then Return
        End SyncLock
        ' If setup throws, the cache is not updated, so the next call retries.
        RunAccountingSetup(cs)
        SyncLock _setupDone : _setupDone(key) = created : End SyncLock
    End Sub

    Private Sub RunAccountingSetup(ByVal cs As String)
        ' The journal schema comes first because AccountingAutoPosting, created below, references
        ' dbo.AccountingJournal.
        EnsureJournalSchema(cs) : EnsureAccountingCutoverSchema(cs) : EnsureAccountingTransferSchema(cs)
        EnsureAccountingSalesMapSchema(cs) : EnsureAccountingSalesPostingSchema(cs) : EnsureAccountingReturnPostingSchema(cs) : EnsureTransferWorkerSchema(cs)
        ' XACT_ABORT rolls back the whole batch on any error. The application lock is owned by the
        ' transaction and waits up to 3000 ms; a negative result throws 50001. The lock is
        ' released at COMMIT. The CHECK(ID=1) keeps AccountingAutomation to one row, seeded with
        ' automation disabled and zero opening off.
        ReadAccountingTable(cs, "SET XACT_ABORT ON; BEGIN TRAN;" & vbLf &
            "DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingAutomationSetup',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;" & vbLf &
            "IF @r<0 THROW 50001,N'المحاسبة قيد التجهيز.',1;" & vbLf &
            "IF OBJECT_ID('dbo.AccountingAutomation','U') IS NULL" & vbLf &
            "BEGIN" & vbLf &
            " CREATE TABLE dbo.AccountingAutomation(ID int PRIMARY KEY CHECK(ID=1),Enabled bit NOT NULL,ZeroOpening bit NOT NULL,StartDate datetime NULL,LastRun datetime NULL,LastResult nvarchar(1000) NULL);" & vbLf &
            " INSERT dbo.AccountingAutomation(ID,Enabled,ZeroOpening) VALUES(1,0,0);" & vbLf &
            "END;" & vbLf &
            "IF OBJECT_ID('dbo.AccountingAutoAttempt','U') IS NULL" & vbLf &
            " CREATE TABLE dbo.AccountingAutoAttempt(SourceKind varchar(20) NOT NULL,SourceID int NOT NULL,LastAttempt datetime NOT NULL,State varchar(20) NOT NULL,Message nvarchar(1000) NOT NULL,PRIMARY KEY(SourceKind,SourceID));" & vbLf &
            "IF OBJECT_ID('dbo.AccountingAutoPosting','U') IS NULL" & vbLf &
            " CREATE TABLE dbo.AccountingAutoPosting(SourceKind varchar(20) NOT NULL,SourceID int NOT NULL,RevisionNo int NOT NULL,SourceHash varchar(64) NOT NULL,JournalID int NULL REFERENCES dbo.AccountingJournal(JournalID),ReversalJournalID int NULL REFERENCES dbo.AccountingJournal(JournalID),SourceSnapshot nvarchar(max) NOT NULL,PRIMARY KEY(SourceKind,SourceID,RevisionNo));" & vbLf &
            "IF OBJECT_ID('dbo.AccountingPurchaseTax','U') IS NULL" & vbLf &
            " CREATE TABLE dbo.AccountingPurchaseTax(StockID int PRIMARY KEY,RecoverableAmount decimal(18,2) NOT NULL CHECK(RecoverableAmount>=0),ReviewedBy nvarchar(150) NOT NULL,ReviewedAt datetime NOT NULL DEFAULT(GETDATE()));" & vbLf &
            "IF OBJECT_ID('dbo.AccountingStockValue','U') IS NULL" & vbLf &
            " CREATE TABLE dbo.AccountingStockValue(MovementID int PRIMARY KEY,SignedValue decimal(18,2) NOT NULL,BaseUnitCost decimal(18,6) NOT NULL,ValuedAt datetime NOT NULL DEFAULT(GETDATE()));" & vbLf &
            "IF OBJECT_ID('dbo.AccountingSaleFamily','U') IS NULL" & vbLf &
            " CREATE TABLE dbo.AccountingSaleFamily(InvoiceID int PRIMARY KEY,SourceHash varchar(64) NOT NULL,LastReconciled datetime NOT NULL DEFAULT(GETDATE()));" & vbLf &
            "COMMIT;")
        ' Runs after the tables above exist, outside the setup transaction.
        EnsureAutomaticRoles(cs)
        EnsurePartyAccountSchema(cs)
    End Sub

    Private Sub EnsureAutomaticRoles(ByVal cs As String)
        ' Each entry is ROLE|code|name|category. The category selects the active root group
        ' account that a new account is created under. For example, COGS|501|…|5 creates code 501
        ' under the root group with Category 5.
        Dim roles() As String = {"SALES|401|المبيعات|4", "DISCOUNT|402|خصم المبيعات|4", "TAX|202|ضريبة المخرجات|2", "EXTRA|403|إيراد الإضافات|4", "DELIVERY|404|إيراد التوصيل|4", "CUSTOMERS|103|العملاء|1", "INVENTORY|104|المخزون|1", "COGS|501|تكلفة المبيعات|5", "SUPPLIERS|201|الموردون|2", "EXPENSE|502|مصروفات التشغيل|5", "PAYROLL|503|الأجور والمرتبات|5", "INPUTTAX|105|ضريبة مدخلات قابلة للخصم|1", "STOCKLOSS|504|عجز وتالف المخزون|5", "STOCKGAIN|405|زيادة المخزون|4", "CAPITAL|301|رأس المال|3", "EMPLOYEE|106|عهد وسلف الموظفين|1"}
        Using c As New SqlConnection(cs)
            c.Open()
            ' Serializable isolation plus UPDLOCK,HOLDLOCK on the role lookup stops two concurrent
            ' setups from both inserting the same role.
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                For Each r In roles
                    Dim p = r.Split("|"c)
                    ' A role is mapped only to an active, non-group account with that code and
                    ' category that is not already in the finance map or the sales map. If the
                    ' code exists under another category, is already mapped, or no root group
                    ' exists for the category, the role stays unmapped and AutoRole throws later.
                    Using cmd As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.AccountingSalesMap WITH(UPDLOCK,HOLDLOCK) WHERE RoleKey=@role)" & vbLf &
                        "BEGIN" & vbLf &
                        " IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAccount WHERE Code=@code)" & vbLf &
                        " INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) SELECT @code,@name,AccountID,@cat,0,1 FROM dbo.AccountingAccount WHERE ParentID IS NULL AND Category=@cat AND IsGroup=1 AND IsActive=1;" & vbLf &
                        " INSERT dbo.AccountingSalesMap(RoleKey,AccountID) SELECT @role,a.AccountID FROM dbo.AccountingAccount a WHERE a.Code=@code AND a.Category=@cat AND a.IsGroup=0 AND a.IsActive=1 AND NOT EXISTS(SELECT 1 FROM dbo.AccountingFinanceMap f WHERE f.AccountID=a.AccountID) AND NOT EXISTS(SELECT 1 FROM dbo.AccountingSalesMap m WHERE m.AccountID=a.AccountID);" & vbLf &
                        "END", c, tx)
                        cmd.Parameters.AddWithValue("@role", p(0)) : cmd.Parameters.AddWithValue("@code", p(1)) : cmd.Parameters.AddWithValue("@name", p(2)) : cmd.Parameters.AddWithValue("@cat", CInt(p(3))) : cmd.ExecuteNonQuery()
                    End Using
                Next
                ' All roles commit together or not at all.
                tx.Commit()
            End Using
        End Using
    End Sub

    Private Sub TryInitializeEmptyAccounting(ByVal cs As String)
        ' يثبّت قاعدة مفيهاش أي حركة (فرع جديد): يبدأ تلقائياً من تاريخ اليوم بأرصدة صفرية.
        ' لو فيها أصناف/عملاء/أرصدة → بتحتاج مراجعة وترصيد يدوي، فمش بيتعدّلش من هنا.
        Using c As New SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' The lock timeout is 3000 ms. UPDLOCK,HOLDLOCK on AccountingCutover serializes
                ' concurrent initializers, and any existing cutover row ends the process.
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SELECT COUNT(*) FROM dbo.AccountingCutover WITH(UPDLOCK,HOLDLOCK)", c, tx)
                    ' Returning inside the Using disposes the transaction without a commit, so
                    ' nothing is written. Each early Return below behaves the same way.
                    If CInt(cmd.ExecuteScalar()) > 0 Then Return
                    Dim tables() As String = {"InvoiceInfo", "Stock", "SalesReturn", "PurchaseReturn", "FinanceMovement", "StockMovement", "Payment", "Payment_2", "Payment_3", "Voucher", "LedgerBook", "SupplierLedgerBook", "AccountingJournal"}
                    For Each t In tables
                        ' Table names come only from the fixed list above and are concatenated
                        ' into the SQL.
                        cmd.CommandText = "SELECT OBJECT_ID('dbo." & t & "','U')"
                        If IsDBNull(cmd.ExecuteScalar()) Then Return ' جدول ناقص → سيب الموجود.
                        ' HOLDLOCK keeps each empty table range locked, so no row can appear until
                        ' this transaction ends.
                        cmd.CommandText = "SELECT COUNT_BIG(*) FROM dbo.[" & t & "] WITH(HOLDLOCK)"
                        If CLng(cmd.ExecuteScalar()) <> 0 Then Return ' فيها حركة → لا تلقائي.
                    Next
                    Dim openCounts() As String = {"SELECT COUNT(*) FROM dbo.Customer WITH(HOLDLOCK) WHERE ISNULL(OpeningBalance,0)<>0", "SELECT COUNT(*) FROM dbo.FinanceAccount WITH(HOLDLOCK) WHERE ISNULL(CurrentBalance,0)<>0"}
                    For Each q In openCounts
                        cmd.CommandText = q
                        If CInt(cmd.ExecuteScalar()) <> 0 Then Return
                    Next
                    cmd.CommandText = "IF OBJECT_ID('dbo.Product','U') IS NULL SELECT 0 ELSE SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.Product WITH(HOLDLOCK)) THEN 1 ELSE 0 END"
                    ' Products with no other activity only write guidance to LastResult, and only
                    ' while automation is disabled. The transaction commits without creating a
                    ' cutover.
                    If CInt(cmd.ExecuteScalar()) = 1 Then
                        cmd.CommandText = "UPDATE dbo.AccountingAutomation SET LastResult=N'القاعدة فيها أصناف ومفيهاش مخزون: حدد تاريخ البداية، اعمل الجرد، ثم اعتمد الافتتاحي من تجهيز بداية عميل جديد.' WHERE ID=1 AND Enabled=0" : cmd.ExecuteNonQuery() : tx.Commit() : Return
                    End If
                    ' Creates today's cutover and an audit copy of it, then enables automation
                    ' with ZeroOpening=1 and the same StartDate. This is exactly the pairing that
                    ' AccountingOpeningReady's second check matches.
                    cmd.CommandText = "INSERT dbo.AccountingCutover(ID,StartDate,BranchName,UpdatedBy) VALUES(1,CONVERT(date,GETDATE()),N'الفرع الرئيسي',N'AUTO-ACCOUNTING');" & vbLf &
                        "INSERT dbo.AccountingCutoverAudit(StartDate,BranchName,ChangedBy) SELECT StartDate,BranchName,UpdatedBy FROM dbo.AccountingCutover WHERE ID=1;" & vbLf &
                        "UPDATE dbo.AccountingAutomation SET Enabled=1,ZeroOpening=1,StartDate=(SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1),LastResult=N'بداية تلقائية من قاعدة خالية؛ الأرصدة الافتتاحية صفر.' WHERE ID=1;"
                    cmd.ExecuteNonQuery()
                    tx.Commit()
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Overwrites the caller's CommandText. It returns True when an approved opening matches the
    ''' current cutover date, or when zero-opening automation has the same start date. If the
    ''' cutover is later moved to another date, both joins miss and the result is False.
    ''' </summary>
    Public Function AccountingOpeningReady(ByVal cmd As SqlCommand) As Boolean
        cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingOpening o JOIN dbo.AccountingCutover c ON c.ID=o.ID AND c.StartDate=o.StartDate WHERE o.ID=1"
        If CInt(cmd.ExecuteScalar()) = 1 Then Return True
        ' لا افتتاحي معتمد، لكن البداية «بداية جديدة صفر» بنفس تاريخ البداية → الافتتاحي صفر.
        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingAutomation','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingAutomation a JOIN dbo.AccountingCutover c ON c.ID=a.ID AND c.StartDate=a.StartDate WHERE a.ID=1 AND a.ZeroOpening=1"
        Return CInt(cmd.ExecuteScalar()) = 1
    End Function

    Public Sub SavePurchaseTaxTreatment(ByVal cs As String, ByVal stockId As Integer, ByVal recoverable As Decimal, ByVal user As String)
        ' The amount may have at most two decimals. For example, 10.005 rounds to 10.00 (or
        ' 10.01), which differs from 10.005, so it is rejected.
        If stockId <= 0 OrElse recoverable < 0 OrElse Decimal.Round(recoverable, 2) <> recoverable OrElse String.IsNullOrWhiteSpace(user) Then Throw New ApplicationException("أدخل رقم الشراء ومبلغ الضريبة القابلة للخصم واسم المراجع.")
        ' This is an upsert: UPDATE first, then INSERT only when no row changed. ReviewedAt then
        ' comes from the column default.
        ReadAccountingTable(cs, "UPDATE dbo.AccountingPurchaseTax SET RecoverableAmount=@amount,ReviewedBy=@user,ReviewedAt=GETDATE() WHERE StockID=@id; IF @@ROWCOUNT=0 INSERT dbo.AccountingPurchaseTax(StockID,RecoverableAmount,ReviewedBy) VALUES(@id,@amount,@user);",
            New SqlParameter("@id", stockId), New SqlParameter("@amount", recoverable), New SqlParameter("@user", user))
    End Sub

    ' يثبّت بداية من الأستاذ المستورد حتى لا يسبق التحريك أرصدة العملاء المنقولة.
    Public Sub PrepareImportedAccountingStart(ByVal cs As String, ByVal startDate As Date, ByVal branch As String, ByVal user As String)
        If String.IsNullOrWhiteSpace(branch) OrElse branch.Length > 150 Then Throw New ApplicationException("أدخل اسم الفرع.")
        Using c As New SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' Once any journal exists, replacement is refused. UPDLOCK,HOLDLOCK under
                ' serializable blocks new journal inserts until commit.
                Using qc As New SqlCommand("SELECT COUNT(*) FROM dbo.AccountingJournal WITH(UPDLOCK,HOLDLOCK)", c, tx)
                    If CInt(qc.ExecuteScalar()) > 0 Then Throw New ApplicationException("بدأ تسجيل القيود بالفعل؛ لا يمكن استبدال البداية بأرصدة منقولة.")
                End Using
                ' Clearing StartDate and ZeroOpening stops AccountingOpeningReady's zero-opening
                ' path from matching. The cutover is upserted and an audit row is always appended.
                Using cmd As New SqlCommand("UPDATE dbo.AccountingAutomation SET Enabled=0,ZeroOpening=0,StartDate=NULL,LastResult=N'بانتظار مراجعة واعتماد الأرصدة المنقولة.' WHERE ID=1;" & vbLf &
                    "UPDATE dbo.AccountingCutover SET StartDate=@date,BranchName=@branch,UpdatedBy=@user,UpdatedAt=GETDATE() WHERE ID=1;" & vbLf &
                    "IF @@ROWCOUNT=0 INSERT dbo.AccountingCutover(ID,StartDate,BranchName,UpdatedBy) VALUES(1,@date,@branch,@user);" & vbLf &
                    "INSERT dbo.AccountingCutoverAudit(StartDate,BranchName,ChangedBy) VALUES(@date,@branch,@user);", c, tx)
                    ' Disables the transfer worker only when its table exists.
                    cmd.CommandText &= " IF OBJECT_ID('dbo.AccountingTransferWorker','U') IS NOT NULL UPDATE dbo.AccountingTransferWorker SET Enabled=0,ChangedBy=@user,ChangedAt=GETDATE() WHERE ID=1;"
                    ' Only the date part of startDate is stored.
                    cmd.Parameters.AddWithValue("@date", startDate.Date) : cmd.Parameters.AddWithValue("@branch", branch.Trim()) : cmd.Parameters.AddWithValue("@user", user) : cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the caller's connection and transaction with whatever parameters the command already
    ''' carries.
    ''' </summary>
    Friend Function AutoRead(ByVal cmd As SqlCommand, ByVal sql As String) As DataTable
        cmd.CommandText = sql
        Dim t As New DataTable
        Using da As New SqlDataAdapter(cmd)
            da.Fill(t)
        End Using
        Return t
    End Function

    Friend Function RequiredNumber(ByVal r As DataRow, ByVal name As String) As Decimal
        ' A missing column and DBNull both throw, so callers never get an implicit zero.
        If Not r.Table.Columns.Contains(name) OrElse IsDBNull(r(name)) Then Throw New ApplicationException("قيمة غير محددة: " & name)
        Return Convert.ToDecimal(r(name))
    End Function

    Friend Function AutoRole(ByVal cmd As SqlCommand, ByVal key As String) As Integer
        cmd.CommandText = "SELECT a.AccountID FROM dbo.AccountingSalesMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID WHERE m.RoleKey=@role AND a.IsActive=1 AND a.IsGroup=0"
        ' @role is added once and then reused, so the same command can resolve many roles.
        If Not cmd.Parameters.Contains("@role") Then cmd.Parameters.Add("@role", SqlDbType.VarChar, 20)
        cmd.Parameters("@role").Value = key
        Dim v = cmd.ExecuteScalar()
        ' No row means the role is unmapped, or mapped to an inactive or group account; both cases
        ' throw.
        If v Is Nothing Then Throw New ApplicationException("ربط حساب غير مكتمل: " & key)
        Return CInt(v)
    End Function

    Friend Function AutoFinance(ByVal cmd As SqlCommand, ByVal id As Integer) As Integer
        ' فقط الحسابات المالية الحقيقية (نقدية/بنوك/محافظ/عهد) — لا حسابات منسوب العملاء/الموردين (تُرحَّل بحساب الطرف في الفواتير/الدفعات).
        cmd.CommandText = "SELECT a.AccountID FROM dbo.AccountingFinanceMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID JOIN dbo.FinanceAccount f ON f.AccountID=m.FinanceAccountID WHERE m.FinanceAccountID=@finance AND a.IsActive=1 AND a.IsGroup=0 AND a.Category=1 AND f.AccountType IN(0,1,2,3,4)"
        ' @finance is reused like @role. Only Category 1 accounts linked to finance account types
        ' 0 through 4 qualify.
        If Not cmd.Parameters.Contains("@finance") Then cmd.Parameters.Add("@finance", SqlDbType.Int)
        cmd.Parameters("@finance").Value = id
        Dim v = cmd.ExecuteScalar()
        If v Is Nothing Then Throw New ApplicationException("الحساب المالي غير مربوط: " & id.ToString())
        Return CInt(v)
    End Function

    Friend Sub AutoLine(ByVal lines As List(Of AccountingJournalLine), ByVal account As Integer, ByVal net As Decimal, ByVal description As String)
        ' Positive net means debit and negative means credit. For example, -12.345 rounds away
        ' from zero to -12.35, giving Credit 12.35 and Debit 0. A value such as 0.004 rounds to 0
        ' and adds no line.
        net = Decimal.Round(net, 2, MidpointRounding.AwayFromZero)
        If net = 0D Then Return
        lines.Add(New AccountingJournalLine With {.AccountID = account, .Debit = Math.Max(net, 0D), .Credit = Math.Max(-net, 0D), .Description = description})
    End Sub

    Friend Function SaveAutoRevision(ByVal cmd As SqlCommand, ByVal kind As String, ByVal id As Integer, ByVal entryDate As Date, ByVal lines As List(Of AccountingJournalLine), ByVal snapshot As String) As Integer
        ' An empty list is allowed; it records a revision that produces no journal.
        If lines.Count > 0 Then ValidateJournal(kind & " " & id.ToString(), lines)
        ' Clears parameters left on the shared command, such as @role or @finance.
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@kind", kind)
        cmd.Parameters.AddWithValue("@id", id)
        ' UPDLOCK,HOLDLOCK on the latest revision serializes concurrent postings of the same
        ' source within the caller's transaction.
        Dim last = AutoRead(cmd, "SELECT TOP(1) * FROM dbo.AccountingAutoPosting WITH(UPDLOCK,HOLDLOCK) WHERE SourceKind=@kind AND SourceID=@id ORDER BY RevisionNo DESC")
        Dim hash = SalesSnapshotHash(snapshot)
        ' An unchanged hash writes nothing and returns the existing journal ID, or 0 if that
        ' revision had none.
        If last.Rows.Count = 1 AndAlso CStr(last.Rows(0)("SourceHash")) = hash Then Return If(IsDBNull(last.Rows(0)("JournalID")), 0, CInt(last.Rows(0)("JournalID")))
        Dim reversal = 0
        Dim revision = 1
        If last.Rows.Count = 1 Then
            Dim prev = last.Rows(0)
            revision = CInt(prev("RevisionNo")) + 1
            If Not IsDBNull(prev("JournalID")) Then
                cmd.Parameters.AddWithValue("@old", CInt(prev("JournalID")))
                Dim oldLines = AutoRead(cmd, "SELECT * FROM dbo.AccountingJournalLine WHERE JournalID=@old")
                Dim reverseLines As New List(Of AccountingJournalLine)
                For Each r As DataRow In oldLines.Rows
                    ' Debit and credit are swapped. For example, an old line with Debit 100 and
                    ' Credit 0 becomes Debit 0 and Credit 100.
                    reverseLines.Add(New AccountingJournalLine With {.AccountID = CInt(r("AccountID")), .Debit = CDec(r("Credit")), .Credit = CDec(r("Debit")), .Description = "عكس الإصدار السابق"})
                Next
                Dim oldDate = AutoRead(cmd, "SELECT EntryDate FROM dbo.AccountingJournal WHERE JournalID=@old")
                ' The reversal is dated on the original journal's entry date, not on entryDate.
                reversal = PostJournalInTransaction(cmd.Connection, cmd.Transaction, CDate(oldDate.Rows(0)(0)), "عكس تلقائي " & kind & " " & id.ToString(), "AUTO-ACCOUNTING", reverseLines, False)
                cmd.Parameters.AddWithValue("@reverse", reversal)
                ' Links the reversal to the prior revision row through its JournalID.
                cmd.CommandText = "UPDATE dbo.AccountingAutoPosting SET ReversalJournalID=@reverse WHERE JournalID=@old"
                cmd.ExecuteNonQuery()
            End If
        End If
        Dim journal = 0
        ' Without lines, the previous journal has still been reversed, and the new revision
        ' records a null JournalID.
        If lines.Count > 0 Then journal = PostJournalInTransaction(cmd.Connection, cmd.Transaction, entryDate, "ترحيل تلقائي " & kind & " " & id.ToString(), "AUTO-ACCOUNTING", lines, False)
        cmd.Parameters.AddWithValue("@revision", revision)
        cmd.Parameters.AddWithValue("@hash", hash)
        cmd.Parameters.AddWithValue("@journal", If(journal = 0, CObj(DBNull.Value), journal))
        cmd.Parameters.Add("@snapshot", SqlDbType.NVarChar, -1).Value = snapshot
        cmd.CommandText = "INSERT dbo.AccountingAutoPosting(SourceKind,SourceID,RevisionNo,SourceHash,JournalID,SourceSnapshot) VALUES(@kind,@id,@revision,@hash,@journal,@snapshot)"
        cmd.ExecuteNonQuery()
        ' Returns 0 when this revision posted no journal.
        Return journal
    End Function

End Module
