' Creates and maintains a small double-entry accounting store in SQL Server, serves a cached chart
' of accounts, validates and posts balanced journals, and builds SQL text fragments that show who
' posted or reviewed an entry. Posting goes from PostJournal to ValidateJournal, then into a
' serializable transaction where PostJournalInTransaction checks the accounts and the opening
' rules, inserts the header with the JournalAuditSql batch appended, and then inserts the lines.
' JournalAuditSql reads the shared AccountingSessionUser property at post time. Two module-level
' caches, one for column probes and one for chart tables, are guarded by SyncLock. The other
' members assume EnsureJournalSchema has already created the base tables.
Imports System.Data.SqlClient

Public Module AccountingJournalHelper
    ''' <summary>
    ''' Keys are compared case-insensitively, so a different casing of the server, table or column
    ''' reaches the same entry. No entry is ever removed, so a column dropped later still reads as
    ''' present until the process restarts.
    ''' </summary>
    Private ReadOnly _trackColumnCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Needs a query that aliases AccountingJournal as j. A non-empty LoggedInUser wins; otherwise
    ''' CreatedBy is shown, except that the two system source names become a dash. For example,
    ''' LoggedInUser N'' with CreatedBy 'AUTO-ACCOUNTING' gives '—'.
    ''' </summary>
    Public Const JournalUserTextSql As String = "COALESCE(NULLIF(j.LoggedInUser,N''),CASE WHEN j.CreatedBy IN(N'AUTO-ACCOUNTING',N'DATA-MIGRATION') THEN N'—' ELSE j.CreatedBy END)"

    ' Return journals as derived tables: revision 1 comes from AccountingReturnPosting, later revisions
    ' from AccountingReturnCorrection; the current journal is each return's highest revision; reversals
    ' of either come from AccountingReturnReversal and AccountingReturnCorrectionReversal.
    Public Const ReturnJournalUnionSql As String = "(SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection)"
    ''' <summary>
    ''' A row survives only when no row with the same ReturnID has a higher RevisionNo. With
    ''' revisions 1, 2 and 3, only 3 is kept. Two rows that share the top revision number would both
    ''' be returned.
    ''' </summary>
    Public Const CurrentReturnJournalSql As String = "(SELECT v.* FROM " & ReturnJournalUnionSql & " v WHERE NOT EXISTS(SELECT 1 FROM " & ReturnJournalUnionSql & " n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo))"
    ''' <summary>
    ''' Both branches list the same six columns in the same order, which UNION ALL requires; rows
    ''' are not de-duplicated.
    ''' </summary>
    Public Const ReturnReversalUnionSql As String = "(SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal)"

    ' Not a trusted system column: data can be copied from another DB, so the column's
    ' values can belong to different users. For the "who clicked post" cell we keep the
    ' name seen at post time inside the app (login + host).
    Public Property AccountingSessionUser As String = ""

    ''' <summary>Audit fragment appended to the INSERT into AccountingJournal: stores the session user and host.
    ''' SCOPE_IDENTITY is stored BEFORE the audit UPDATE: a BEFORE-UPDATE audit trigger firing
    ''' inside the UPDATE statement would otherwise clobber the scope value with its own journal id.</summary>
    Public Function JournalAuditSql() As String
        ' Nothing is treated as empty, and surrounding spaces are dropped before the emptiness
        ' test.
        Dim u = If(AccountingSessionUser, "").Trim()
        ' The name is embedded as a literal rather than bound, so it is cut to 150 characters to
        ' fit the parameter type and its quotes are doubled. For example, O'Neil becomes
        ' N'O''Neil', and an empty user becomes SQL NULL.
        Dim lit As String = If(u = "", "NULL", "N'" & Left(u, 150).Replace("'", "''") & "'")
        ' This must run in the same batch directly after the INSERT so that SCOPE_IDENTITY names
        ' that row. The UPDATE goes through sp_executesql so that a table lacking the audit
        ' columns never compiles a statement that names them. The final SELECT is the batch's
        ' first result set, which is what ExecuteScalar returns.
        Return "DECLARE @journal_audit_id int=CAST(SCOPE_IDENTITY() AS int); " &
            "IF COL_LENGTH('dbo.AccountingJournal','LoggedInUser') IS NOT NULL AND COL_LENGTH('dbo.AccountingJournal','Workstation') IS NOT NULL " &
            "EXEC sp_executesql N'UPDATE dbo.AccountingJournal SET LoggedInUser=@u,Workstation=LEFT(HOST_NAME(),128) WHERE JournalID=@j',N'@u nvarchar(150),@j int',@u=" & lit & ",@j=@journal_audit_id; " &
            "SELECT @journal_audit_id;"
    End Function

    ''' <summary>
    ''' Every object is created only when missing, so calling this repeatedly leaves existing tables
    ''' and data untouched.
    ''' </summary>
    Public Sub EnsureJournalSchema(ByVal connectionString As String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction()
                ' The transaction-owned app lock makes concurrent callers wait for each other.
                ' Seeding runs only on an empty account table: five root sections for categories 1
                ' to 5, then nine leaves, each joined to the root with its Category (for example,
                ' 103 lands under root '1'). The line CHECK allows exactly one positive side per
                ' line. AccountingOpening's CHECK(ID=1) primary key allows a single opening row,
                ' and AccountingSourcePosting allows one journal per source kind and ID.
                Using cmd As New SqlCommand("
DECLARE @lockResult int;
EXEC @lockResult = sp_getapplock @Resource=N'AccountingJournalSchema', @LockMode='Exclusive', @LockOwner='Transaction';
IF @lockResult < 0 RAISERROR(N'تعذر تجهيز المحاسبة.',16,1);
IF OBJECT_ID('dbo.AccountingAccount','U') IS NULL
BEGIN
 CREATE TABLE dbo.AccountingAccount(
 AccountID int IDENTITY PRIMARY KEY, Code nvarchar(30) NOT NULL UNIQUE,
 Name nvarchar(150) NOT NULL, ParentID int NULL REFERENCES dbo.AccountingAccount(AccountID),
 Category int NOT NULL CHECK(Category BETWEEN 1 AND 5), IsGroup bit NOT NULL, IsActive bit NOT NULL DEFAULT(1));
END;
IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAccount)
BEGIN
 INSERT dbo.AccountingAccount(Code,Name,Category,IsGroup) VALUES
 (N'1',N'الأصول',1,1),(N'2',N'الالتزامات',2,1),(N'3',N'حقوق الملكية',3,1),
 (N'4',N'الإيرادات',4,1),(N'5',N'المصروفات',5,1);
 INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup)
 SELECT v.Code,v.Name,a.AccountID,a.Category,0 FROM
 (SELECT N'101' Code,N'الصندوق' Name,1 Category UNION ALL SELECT N'102',N'البنوك',1
 UNION ALL SELECT N'103',N'العملاء',1 UNION ALL SELECT N'104',N'المخزون',1
 UNION ALL SELECT N'201',N'الموردون',2 UNION ALL SELECT N'301',N'رأس المال',3
 UNION ALL SELECT N'401',N'المبيعات',4 UNION ALL SELECT N'501',N'تكلفة المبيعات',5
 UNION ALL SELECT N'502',N'مصروفات التشغيل',5) v
 JOIN dbo.AccountingAccount a ON a.Category=v.Category AND a.ParentID IS NULL;
END;
IF OBJECT_ID('dbo.AccountingJournal','U') IS NULL
 CREATE TABLE dbo.AccountingJournal(
 JournalID int IDENTITY PRIMARY KEY, EntryDate datetime NOT NULL, Description nvarchar(500) NOT NULL,
 CreatedBy nvarchar(150) NOT NULL, CreatedAt datetime NOT NULL DEFAULT(GETDATE()));
-- Who was logged in on which PC when the entry was saved (CreatedBy names the source, e.g. AUTO-ACCOUNTING).
IF COL_LENGTH('dbo.AccountingJournal','LoggedInUser') IS NULL ALTER TABLE dbo.AccountingJournal ADD LoggedInUser nvarchar(150) NULL;
IF COL_LENGTH('dbo.AccountingJournal','Workstation') IS NULL ALTER TABLE dbo.AccountingJournal ADD Workstation nvarchar(128) NULL;
IF OBJECT_ID('dbo.AccountingJournalLine','U') IS NULL
BEGIN
 CREATE TABLE dbo.AccountingJournalLine(
 LineID int IDENTITY PRIMARY KEY, JournalID int NOT NULL REFERENCES dbo.AccountingJournal(JournalID),
 AccountID int NOT NULL REFERENCES dbo.AccountingAccount(AccountID),
 Debit decimal(18,2) NOT NULL, Credit decimal(18,2) NOT NULL, Description nvarchar(500) NULL,
 CHECK((Debit>0 AND Credit=0) OR (Credit>0 AND Debit=0)));
 CREATE INDEX IX_AccountingJournalLine_Journal ON dbo.AccountingJournalLine(JournalID);
 CREATE INDEX IX_AccountingJournalLine_Account ON dbo.AccountingJournalLine(AccountID);
END;
IF OBJECT_ID('dbo.AccountingSourcePosting','U') IS NULL
 CREATE TABLE dbo.AccountingSourcePosting(
 SourceKind varchar(10) NOT NULL CHECK(SourceKind IN('MOVEMENT','SHIFT')),
 SourceID int NOT NULL, SourceHash varchar(64) NOT NULL,
 JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),
 PRIMARY KEY(SourceKind,SourceID));
IF OBJECT_ID('dbo.AccountingOpening','U') IS NULL
 CREATE TABLE dbo.AccountingOpening(ID int PRIMARY KEY CHECK(ID=1),JournalID int NOT NULL UNIQUE REFERENCES dbo.AccountingJournal(JournalID),StartDate datetime NOT NULL);", cn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                ' Committing releases the app lock together with the schema changes.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Build a display expression for an employee ID column: the employee's FullName from
    ''' dbo.Employee (with fallbackExpression as default) when both the column on dbo.[table]
    ''' and dbo.Employee exist; otherwise fallbackExpression alone. The result is an SQL
    ''' expression for ONE value; aliasName prefixes the ID column.
    ''' </summary>
    Public Function DisplayEmployeeSql(ByVal connectionString As String,
                                       ByVal table As String,
                                       ByVal aliasName As String,
                                       ByVal idColumn As String,
                                       ByVal fallbackExpression As String) As String
        ' Cache per server + DB + table + column; only a positive check is cached.
        ' Avoids a roundtrip per query, for all display queries.
        Dim sv As String
        Try
            ' The cache key uses the server and database, so connection strings that differ only
            ' in credentials or options share one cache entry.
            Dim csb As New SqlConnectionStringBuilder(connectionString)
            sv = csb.DataSource & "|" & csb.InitialCatalog
        Catch
            ' An unparsable connection string falls back to being its own key.
            sv = connectionString
        End Try
        ' Example key: "srv|Books|AccountingJournal|ByEmployeeID".
        Dim key = sv & "|" & table & "|" & idColumn
        Dim exists As Boolean
        ' The probe runs while the lock is held, so concurrent callers wait instead of querying in
        ' parallel.
        SyncLock _trackColumnCache
            If Not _trackColumnCache.TryGetValue(key, exists) Then
                Try
                    ' Returns 1 only when the column exists on dbo.[table] and dbo.Employee exists
                    ' as a user table.
                    Dim chk = ReadAccountingTable(connectionString,
                        "SELECT CASE WHEN COL_LENGTH(@t,@c) IS NULL OR OBJECT_ID(N'dbo.Employee',N'U') IS NULL THEN 0 ELSE 1 END",
                        New SqlParameter("@t", "dbo." & table),
                        New SqlParameter("@c", idColumn))
                    exists = CInt(chk.Rows(0)(0)) = 1
                Catch
                    ' Any failure, such as an unreachable server, yields the fallback expression.
                    ' Because False is not stored, the next call probes again.
                    exists = False
                End Try
                If exists Then _trackColumnCache(key) = True
            End If
        End SyncLock

        Return EmployeeNameExpression(exists, aliasName, idColumn, fallbackExpression)
    End Function

    ''' <summary>
    ''' Probes on the caller's connection and transaction every time, with no caching, so it sees
    ''' schema changes made earlier in that same transaction.
    ''' </summary>
    Public Function DisplayEmployeeSql(ByVal cn As SqlConnection,
                                       ByVal tx As SqlTransaction,
                                       ByVal table As String,
                                       ByVal aliasName As String,
                                       ByVal idColumn As String,
                                       ByVal fallbackExpression As String) As String
        Dim exists As Boolean
        Try
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@t,@c) IS NULL OR OBJECT_ID(N'dbo.Employee',N'U') IS NULL THEN 0 ELSE 1 END", cn, tx)
                cmd.Parameters.AddWithValue("@t", "dbo." & table)
                cmd.Parameters.AddWithValue("@c", idColumn)
                exists = CInt(cmd.ExecuteScalar()) = 1
            End Using
        Catch
            ' A failed probe degrades to the fallback expression instead of aborting the caller's
            ' transaction work.
            exists = False
        End Try

        Return EmployeeNameExpression(exists, aliasName, idColumn, fallbackExpression)
    End Function

    ''' <summary>
    ''' Picks the fallback before the employee lookup. JournalUserTextSql names LoggedInUser, so it
    ''' is used only when that column exists; otherwise the fallback is plain j.CreatedBy. The
    ''' result shows the employee name for j.ByEmployeeID when one is found, and the fallback
    ''' otherwise.
    ''' </summary>
    Public Function JournalUserSql(ByVal cn As SqlConnection, ByVal tx As SqlTransaction) As String
        Dim fallback As String = "j.CreatedBy"
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.AccountingJournal','LoggedInUser') IS NULL THEN 0 ELSE 1 END", cn, tx)
            If CInt(cmd.ExecuteScalar()) = 1 Then fallback = JournalUserTextSql
        End Using

        Return DisplayEmployeeSql(cn, tx, "AccountingJournal", "j", "ByEmployeeID", fallback)
    End Function

    ''' <summary>
    ''' System source names are shown unchanged. Any other value goes through an employee lookup
    ''' keyed on j.ByEmployeeID, with reviewedByExpression as the fallback, so the caller's query
    ''' must alias the journal as j.
    ''' </summary>
    Public Function ReviewerSql(ByVal cn As SqlConnection, ByVal tx As SqlTransaction, ByVal reviewedByExpression As String) As String
        Return "CASE WHEN " & reviewedByExpression & " IN(N'AUTO-ACCOUNTING',N'DATA-MIGRATION') THEN " & reviewedByExpression & _
               " ELSE " & DisplayEmployeeSql(cn, tx, "AccountingJournal", "j", "ByEmployeeID", reviewedByExpression) & " END"
    End Function

    Public Function ColumnExistsForDisplay(ByVal cn As SqlConnection, ByVal table As String, ByVal idColumn As String) As Boolean
        ' True when DisplayEmployeeSql can resolve the column (the expression differs from the fallback).
        Return DisplayEmployeeSql(cn, Nothing, table, "x", idColumn, "NULL") <> "NULL"
    End Function

    ''' <summary>
    ''' Builds a correlated subquery that yields one value per outer row. TOP (1) prevents a
    ''' multi-row error when EmployeeID repeats. A blank FullName becomes NULL, so COALESCE falls
    ''' through to the fallback.
    ''' </summary>
    Private Function EmployeeNameExpression(ByVal exists As Boolean, ByVal aliasName As String, ByVal idColumn As String, ByVal fallbackExpression As String) As String
        If Not exists Then Return fallbackExpression
        Dim employeeTable = If(String.IsNullOrEmpty(aliasName), "", aliasName & ".")
        ' With alias j and ByEmployeeID this ends in "WHERE
        ' emp_name.EmployeeID=j.[ByEmployeeID]),j.CreatedBy)". An empty alias leaves the bracketed
        ' column unqualified.
        Return "COALESCE((SELECT TOP (1) NULLIF(LTRIM(RTRIM(emp_name.FullName)),N'') FROM dbo.Employee emp_name WHERE emp_name.EmployeeID=" & employeeTable & "[" & idColumn & "])," & fallbackExpression & ")"
    End Function

    ''' <summary>
    ''' Fill opens and closes the connection itself. An empty parameter list is allowed, and the
    ''' returned table is detached from any connection.
    ''' </summary>
    Public Function ReadAccountingTable(ByVal connectionString As String, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As DataTable
        Dim table As New DataTable()
        ' SqlConnection/Command are IDisposable: Using returns the connection to the pool
        ' instead of waiting for the finalizer.
        Using cn As New SqlConnection(connectionString)
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddRange(parameters)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(table)
                End Using
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Maps each connection string to a pair of chart version string and a private table copy that
    ''' is never handed out directly.
    ''' </summary>
    Private ReadOnly _chartCache As New Dictionary(Of String, KeyValuePair(Of String, DataTable))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Read chart-of-accounts with DisplayName pre-filled once.
    ''' Callers get a copy of the cached table.
    ''' Cache busts when the chart changes: COUNT/MAX/CHECKSUM move with it.
    ''' The cache also lives on disk, so a restart of the program can skip reading
    ''' the chart when the stored version still matches.</summary>
    Public Function ReadChart(ByVal connectionString As String) As DataTable
        Dim version As String = ""
        Using cn As New SqlConnection(connectionString)
            ' The version has the form "count|max AccountID|aggregate checksum". For example, 14
            ' rows with highest ID 14 gives "14|14|<checksum>". Adding, deleting or editing a row
            ' usually moves at least one part.
            Using cmd As New SqlCommand("SELECT CAST(COUNT(*) AS nvarchar(20))+N'|'+CAST(ISNULL(MAX(AccountID),0) AS nvarchar(20))+N'|'+CAST(ISNULL(CHECKSUM_AGG(BINARY_CHECKSUM(*)),0) AS nvarchar(20)) FROM dbo.AccountingAccount", cn)
                cn.Open()
                version = Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using

        ' 1) Same version in memory → return a copy, no disk read.
        SyncLock _chartCache
            Dim mem As KeyValuePair(Of String, DataTable)
            ' A copy is returned so that caller edits cannot alter the cached table.
            If _chartCache.TryGetValue(connectionString, mem) AndAlso mem.Key = version Then Return mem.Value.Copy()
        End SyncLock

        ' 2) Cold start: bring the chart from the file written on the previous run when the version is equal.
        Dim fromDisk As DataTable = ReadChartFromDisk(connectionString, version)
        ' A disk miss means reading from the database and adding the derived DisplayName column.
        If fromDisk Is Nothing Then
            fromDisk = ReadAccountingTable(connectionString, "SELECT * FROM dbo.AccountingAccount ORDER BY Code")
            Dim dn = fromDisk.Columns.Add("DisplayName", GetType(String))
            For Each r As DataRow In fromDisk.Rows
                ' DisplayName is "Code - Name", for example "101 - <name>"; it is DBNull when
                ' either part is null.
                r(dn) = If(IsDBNull(r("Code")) OrElse IsDBNull(r("Name")), DBNull.Value, CObj(CStr(r("Code")) & " - " & CStr(r("Name"))))
            Next
            ' Filling DisplayName marked every row Modified; accepting the changes returns the
            ' rows to Unchanged, so callers see a clean table.
            fromDisk.AcceptChanges()
            SaveChartToDisk(connectionString, version, fromDisk)
        End If
        SyncLock _chartCache
            ' The cache keeps its own copy while the caller owns fromDisk, so the two never share
            ' rows.
            _chartCache(connectionString) = New KeyValuePair(Of String, DataTable)(version, fromDisk.Copy())
        End SyncLock
        Return fromDisk
    End Function

    ''' <summary>
    ''' The file name comes from a hash of the lowercased "server|database", so casing differences
    ''' map to the same file and each database gets its own file under the user's local application
    ''' data folder.
    ''' </summary>
    Private Function ChartCacheFile(ByVal connectionString As String) As String
        Dim sv As String
        Try
            Dim csb As New SqlConnectionStringBuilder(connectionString)
            sv = csb.DataSource & "|" & csb.InitialCatalog
        Catch
            sv = connectionString
        End Try
        Dim hash As String
        Using sha = System.Security.Cryptography.SHA1.Create()
            ' SHA1 gives 40 hex digits once the dashes are removed; only the first 16 are kept as
            ' the file name suffix.
            hash = BitConverter.ToString(sha.ComputeHash(System.Text.Encoding.UTF8.GetBytes(sv.ToLowerInvariant()))).Replace("-", "").Substring(0, 16)
        End Using
        Dim dir = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TorreVel", "Cache")
        Return System.IO.Path.Combine(dir, "chart_" & hash & ".xml")
    End Function

    Private Function ReadChartFromDisk(ByVal connectionString As String, ByVal version As String) As DataTable
        Try
            Dim f = ChartCacheFile(connectionString)
            ' Both the .xml file and the .ver file must exist. A mismatched version returns
            ' Nothing before the larger XML file is parsed.
            If Not System.IO.File.Exists(f) OrElse Not System.IO.File.Exists(f & ".ver") Then Return Nothing
            If System.IO.File.ReadAllText(f & ".ver").Trim() <> version Then Return Nothing
            Dim t As New DataTable()
            t.ReadXml(f)
            ' A file lacking the key columns is treated as a miss rather than returned.
            If Not t.Columns.Contains("DisplayName") OrElse Not t.Columns.Contains("AccountID") Then Return Nothing
            t.AcceptChanges()
            Return t
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub SaveChartToDisk(ByVal connectionString As String, ByVal version As String, ByVal table As DataTable)
        Try
            ' .xml + .ver stored separately: the small version file is checked
            ' before the .xml is parsed, which is skipped if the version moved.
            Dim f = ChartCacheFile(connectionString)
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(f))
            ' Works on a copy so that renaming the table does not touch the caller's table.
            Dim t = table.Copy()
            ' WriteXml needs a non-empty TableName, and a table filled by the adapter into a new
            ' DataTable has none.
            t.TableName = "AccountingAccount"
            ' Removing the old version first and writing the new one last means an interrupted
            ' write leaves no matching .ver file, so the half-written XML is rejected on the next
            ' read.
            If System.IO.File.Exists(f & ".ver") Then System.IO.File.Delete(f & ".ver")
            ' The schema is written with the data so that ReadXml restores the column types rather
            ' than reading every column as a string.
            t.WriteXml(f, XmlWriteMode.WriteSchema)
            System.IO.File.WriteAllText(f & ".ver", version)
        Catch
        End Try
    End Sub

    ''' <summary>Add a new sub-account under an active parent, or rename/(de)activate
    ''' an existing account. A leaf parent is turned into a group only when nothing blocks it
    ''' (see ChartParentBlockReason); the top-level sections of the chart stay fixed.
    ''' The code must be unique; the UI layer suggests a new sub-account code.
    ''' </summary>
    Public Sub SaveChartAccount(ByVal connectionString As String, ByVal id As Integer, ByVal code As String, ByVal name As String, ByVal parentId As Integer, ByVal isGroup As Boolean, ByVal active As Boolean)
        ' The limits apply to the trimmed values and match the column sizes nvarchar(30) and
        ' nvarchar(150).
        If String.IsNullOrWhiteSpace(code) OrElse code.Trim().Length > 30 OrElse String.IsNullOrWhiteSpace(name) OrElse name.Trim().Length > 150 Then Throw New ApplicationException("أدخل كود الحساب (حتى 30 حرفًا) واسمه (حتى 150 حرفًا).")
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Serializable isolation keeps the uniqueness and parent checks below valid until
            ' commit.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("", cn, tx)
                    cmd.Parameters.AddWithValue("@id", id)
                    cmd.Parameters.AddWithValue("@code", code.Trim())
                    cmd.Parameters.AddWithValue("@name", name.Trim())
                    cmd.Parameters.AddWithValue("@parent", parentId)
                    cmd.Parameters.AddWithValue("@group", isGroup)
                    cmd.Parameters.AddWithValue("@active", active)

                    ' Excluding the account's own ID lets a rename keep its current code. For a
                    ' new account (id 0), every row is checked.
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE Code=@code AND AccountID<>@id"
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("كود الحساب مستخدم بالفعل.")

                    ' id 0 means insert under parentId. Any other id is an edit, which ignores
                    ' parentId and isGroup.
                    If id = 0 Then
                        ' Serializable range lock keeps the parent from turning into a leaf or being deleted before our insert.
                        cmd.CommandText = "SELECT IsGroup FROM dbo.AccountingAccount WITH (UPDLOCK,HOLDLOCK) WHERE AccountID=@parent AND IsActive=1"
                        ' ExecuteScalar returns Nothing when the parent is missing or inactive.
                        Dim parentFlag = cmd.ExecuteScalar()
                        If parentFlag Is Nothing Then Throw New ApplicationException("اختر حسابًا أب نشطًا لإضافة الحساب تحته.")
                        If Not CBool(parentFlag) Then
                            ' ChartParentBlockReason reuses this command and its @parent parameter
                            ' and overwrites CommandText, which is why each following step sets
                            ' CommandText again.
                            Dim blocker As String = ChartParentBlockReason(cmd)
                            If blocker <> "" Then Throw New ApplicationException("مينفعش الحساب ده يبقى أب: " & blocker & vbCrLf & "اختار حساب تاني، أو اعمل حساب رئيسي جديد وحط الحسابات تحته.")
                            cmd.CommandText = "UPDATE dbo.AccountingAccount SET IsGroup=1 WHERE AccountID=@parent AND IsGroup=0"
                            ' Zero affected rows means another session changed the parent after it
                            ' was read.
                            If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("الحساب الأب اتغير؛ حدّث الشجرة.")
                        End If
                        ' INSERT...SELECT copies the parent's Category. If the parent row is gone,
                        ' no row is inserted and the shared check below throws.
                        cmd.CommandText = "INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) SELECT @code,@name,AccountID,Category,@group,@active FROM dbo.AccountingAccount WHERE AccountID=@parent"
                    Else
                        ' Root sections have no parent, and they cannot be renamed or deactivated
                        ' here.
                        cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE AccountID=@id AND ParentID IS NULL"
                        If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("لا يمكن تعديل الأقسام الأساسية للشجرة.")
                        ' Deactivating requires no active children; reactivating requires an
                        ' active parent. This keeps every active account under an active parent.
                        If active = False Then
                            cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE ParentID=@id AND IsActive=1"
                            If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("عطّل الحسابات الفرعية أولًا.")
                        Else
                            cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount c JOIN dbo.AccountingAccount p ON c.ParentID=p.AccountID WHERE c.AccountID=@id AND p.IsActive=0"
                            If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("فعّل الحساب الأب أولًا.")
                        End If
                        cmd.CommandText = "UPDATE dbo.AccountingAccount SET Code=@code,Name=@name,IsActive=@active WHERE AccountID=@id"
                    End If
                    ' Serves both branches: anything other than exactly one affected row aborts,
                    ' and disposing the uncommitted transaction rolls it back.
                    If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("الحساب غير موجود؛ حدّث الشجرة.")
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ' Short Arabic reason why a leaf can't become a parent; empty = free.
    ' Some mapping tables may not exist yet — probed with OBJECT_ID instead of hardcoding.
    Private Function ChartParentBlockReason(ByVal cmd As SqlCommand) As String
        ' Optional tables are probed first because an EXISTS against a missing table would fail
        ' when the batch runs. The probe selects no FROM clause, so it always returns exactly one
        ' row for dr.Read.
        cmd.CommandText = "SELECT CASE WHEN OBJECT_ID('dbo.AccountingSalesMap','U') IS NULL THEN 0 ELSE 1 END,CASE WHEN OBJECT_ID('dbo.AccountingFinanceMap','U') IS NULL THEN 0 ELSE 1 END,CASE WHEN OBJECT_ID('dbo.AccountingProvisionalOpening','U') IS NULL THEN 0 ELSE 1 END"
        Dim hasSales, hasFinance, hasProvisional As Boolean
        Using dr As SqlDataReader = cmd.ExecuteReader()
            dr.Read()
            hasSales = dr.GetInt32(0) = 1 : hasFinance = dr.GetInt32(1) = 1 : hasProvisional = dr.GetInt32(2) = 1
        End Using

        ' Accounts 103/104/201 and OPEN-PENDING are used by the program itself and can't become parents.
        cmd.CommandText = "SELECT CASE" & vbCrLf &
            " WHEN EXISTS(SELECT 1 FROM dbo.AccountingJournalLine WHERE AccountID=@parent) THEN 1" &
            If(hasSales, " WHEN EXISTS(SELECT 1 FROM dbo.AccountingSalesMap WHERE AccountID=@parent) THEN 2", "") &
            If(hasFinance, " WHEN EXISTS(SELECT 1 FROM dbo.AccountingFinanceMap WHERE AccountID=@parent) THEN 3", "") &
            If(hasProvisional, " WHEN EXISTS(SELECT 1 FROM dbo.AccountingProvisionalOpening WHERE SuspenseAccountID=@parent) THEN 4", "") &
            " WHEN EXISTS(SELECT 1 FROM dbo.AccountingAccount WHERE AccountID=@parent AND Code IN (N'103',N'104',N'201',N'OPEN-PENDING')) THEN 4" & vbCrLf &
            " ELSE 0 END"
        Select Case CInt(cmd.ExecuteScalar())
            Case 1 : Return "عليه قيود، ورصيده لازم يفضل في حساب فرعي."
            Case 2 : Return "مربوط في «ربط حسابات المبيعات»؛ غيّر الربط الأول."
            Case 3 : Return "مربوط بخزنة أو بنك أو درج في «ربط الحسابات المالية»."
            Case 4 : Return "البرنامج بيستخدمه لوحده في الأرصدة الافتتاحية."
            Case Else : Return ""
        End Select
    End Function

    ' Suggest the next code for a new sub-account: parent code + the number after the highest numeric child,
    ' padded to the width of the parent's existing children (2 when there are none), first free slot.
    Public Function SuggestChildAccountCode(ByVal chart As DataTable, ByVal parentId As Integer) As String
        ' A parent that is not found, or that appears more than once, yields no suggestion.
        Dim parents = chart.Select("AccountID=" & parentId.ToString())
        If parents.Length <> 1 Then Return ""
        Dim pcode As String = CStr(parents(0)("Code")).Trim()
        Dim width As Integer = 0
        Dim maxnum As Integer = 0
        Dim children = chart.Select("ParentID=" & parentId.ToString())
        For Each c As DataRow In children
            Dim ccode As String = CStr(c("Code")).Trim()
            ' Only children whose code starts with the parent code and whose tail parses as an
            ' integer count toward the width and the maximum; other children are ignored.
            If ccode.Length > pcode.Length AndAlso ccode.StartsWith(pcode, StringComparison.Ordinal) Then
                Dim tail As String = ccode.Substring(pcode.Length)
                Dim n As Integer
                If Integer.TryParse(tail, n) Then
                    width = Math.Max(width, ccode.Length - pcode.Length)
                    maxnum = Math.Max(maxnum, n)
                End If
            End If
        Next
        ' For example, parent "101" with children 10101, 10102 and 10107 gives width 2 and maximum
        ' 7, so the suggestion is "10108". With no children the suggestion is "10101".
        If width = 0 Then width = 2
        Dim start As Integer = maxnum + 1
        ' Hard cap to avoid infinite loops if data is insane; after 1000 slots we just return empty.
        For i As Integer = start To maxnum + 1000
            Dim candidate As String = pcode & i.ToString().PadLeft(width, "0"c)
            ' Codes longer than the 30-character column cannot be stored, so the search stops and
            ' returns empty.
            If candidate.Length > 30 Then Exit For
            ' The candidate is checked against every code in the chart, not just this parent's
            ' children, because codes are unique across the whole table.
            If chart.Select("Code='" & candidate.Replace("'", "''") & "'").Length = 0 Then
                Return candidate
            End If
        Next
        Return ""
    End Function

    ''' <summary>Checks the description and that the lines are valid, on at least two accounts and balanced.</summary>
    Public Sub ValidateJournal(ByVal description As String, ByVal lines As IList(Of AccountingJournalLine))
        If String.IsNullOrWhiteSpace(description) OrElse description.Trim().Length > 500 Then Throw New ApplicationException("أدخل بيان القيد (حتى 500 حرف).")
        If lines Is Nothing OrElse lines.Count < 2 Then Throw New ApplicationException("القيد يحتاج طرفين على الأقل.")
        Dim debit As Decimal = 0, credit As Decimal = 0
        Dim accounts As New HashSet(Of Integer)
        For Each ln In lines
            ' A missing line or an AccountID of 0 or below counts as an unchosen account.
            If ln Is Nothing OrElse ln.AccountID <= 0 Then Throw New ApplicationException("اختر الحساب لكل سطر.")
            ' The equality rejects a line with both sides zero as well as one with both sides
            ' positive, matching the table's CHECK constraint.
            If ln.Debit < 0 OrElse ln.Credit < 0 OrElse (ln.Debit > 0) = (ln.Credit > 0) Then Throw New ApplicationException("كل سطر يحتوي مبلغًا موجبًا في المدين أو الدائن فقط.")
            ' Amounts with more than two decimals would be rounded silently by decimal(18,2), so
            ' they are refused instead. For example, 10.005 fails.
            If Decimal.Round(ln.Debit, 2) <> ln.Debit OrElse Decimal.Round(ln.Credit, 2) <> ln.Credit Then Throw New ApplicationException("المبالغ تقبل منزلتين عشريتين فقط.")
            ' This is the largest value that decimal(18,2) can hold.
            If ln.Debit > 9999999999999999.99@ OrElse ln.Credit > 9999999999999999.99@ Then Throw New ApplicationException("المبلغ أكبر من الحد المسموح.")
            If If(ln.Description, "").Length > 500 Then Throw New ApplicationException("بيان السطر أطول من 500 حرف.")
            debit += ln.Debit : credit += ln.Credit : accounts.Add(ln.AccountID)
        Next
        ' Two lines on the same account count once, so a journal with debit and credit on one
        ' account fails here.
        If accounts.Count < 2 Then Throw New ApplicationException("اختر حسابين مختلفين على الأقل.")
        ' For example, debit 100 on account A against credit 60 plus 40 on account B balances and
        ' passes.
        If debit <> credit Then Throw New ApplicationException("القيد غير متوازن: إجمالي المدين يجب أن يساوي إجمالي الدائن.")
    End Sub

    Public Function PostJournal(ByVal connectionString As String, ByVal entryDate As Date, ByVal description As String, ByVal createdBy As String, ByVal lines As IList(Of AccountingJournalLine), Optional ByVal isOpening As Boolean = False) As Integer
        ' Validating before opening a connection means bad input costs no database round trip.
        ValidateJournal(description, lines)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                ' An exception before Commit leaves the transaction uncommitted, and disposing it
                ' rolls everything back.
                Dim journalId = PostJournalInTransaction(cn, tx, entryDate, description, createdBy, lines, isOpening)
                tx.Commit()
                Return journalId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Validates again because callers inside other transactions can call this directly, bypassing
    ''' PostJournal.
    ''' </summary>
    Friend Function PostJournalInTransaction(ByVal cn As SqlConnection, ByVal tx As SqlTransaction, ByVal entryDate As Date, ByVal description As String, ByVal createdBy As String, ByVal lines As IList(Of AccountingJournalLine), ByVal isOpening As Boolean) As Integer
        ValidateJournal(description, lines)
        If isOpening Then
            ' Cannot add to an already committed zero-balance start.
            Using zero As New SqlCommand("IF OBJECT_ID('dbo.AccountingAutomation','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.AccountingAutomation WHERE ZeroOpening=1", cn, tx)
                If CInt(zero.ExecuteScalar()) <> 0 Then Throw New ApplicationException("البداية الصفرية معتمدة؛ إضافة رأس المال أو المخزون تكون بحركة أو قيد جديد، وليس افتتاحيًا ثانيًا.")
            End Using
            ' UPDLOCK and HOLDLOCK keep the cutover row and the opening range locked until commit,
            ' so two concurrent opening posts run one after the other.
            Using chk As New SqlCommand("SELECT StartDate FROM dbo.AccountingCutover WITH(UPDLOCK,HOLDLOCK) WHERE ID=1", cn, tx)
                Dim start = chk.ExecuteScalar()
                If start Is Nothing Then Throw New ApplicationException("احفظ تاريخ بداية المحاسبة أولًا.")
                ' Only the date parts are compared, so time components on either side do not
                ' matter.
                If entryDate.Date <> CDate(start).Date Then Throw New ApplicationException("تاريخ الافتتاحي يجب أن يساوي تاريخ بداية المحاسبة.")
                chk.CommandText = "SELECT COUNT(*) FROM dbo.AccountingOpening WITH(UPDLOCK,HOLDLOCK)"
                If CInt(chk.ExecuteScalar()) > 0 Then Throw New ApplicationException("تم اعتماد افتتاحي بالفعل؛ تصحيحه بقيد تسوية، وليس افتتاحيًا ثانيًا.")
            End Using
        End If
        For Each ln In lines
            ' Each account must be an active leaf. The row lock stops it from becoming a group or
            ' being deactivated before commit. An account used on several lines is checked once
            ' per line.
            Using leaf As New SqlCommand("SELECT COUNT(*) FROM dbo.AccountingAccount WITH (UPDLOCK,HOLDLOCK) WHERE AccountID=@id AND IsGroup=0 AND IsActive=1", cn, tx)
                leaf.Parameters.AddWithValue("@id", ln.AccountID)
                If CInt(leaf.ExecuteScalar()) <> 1 Then Throw New ApplicationException("القيد يقبل الحسابات الفرعية النشطة فقط؛ حدّث قائمة الحسابات.")
            End Using
        Next
        Dim id As Integer
        ' ExecuteScalar returns the new JournalID from the SELECT that ends the audit batch.
        Using jc As New SqlCommand("INSERT dbo.AccountingJournal(EntryDate,Description,CreatedBy) VALUES(@date,@description,@user); " & JournalAuditSql(), cn, tx)
            ' The time part is dropped, so every entry is stored at midnight of its date.
            jc.Parameters.AddWithValue("@date", entryDate.Date)
            jc.Parameters.AddWithValue("@description", description.Trim())
            ' CreatedBy is NOT NULL, so Nothing is stored as an empty string.
            jc.Parameters.AddWithValue("@user", If(createdBy, ""))
            id = CInt(jc.ExecuteScalar())
        End Using
        For Each ln In lines
            Using lc As New SqlCommand("INSERT dbo.AccountingJournalLine(JournalID,AccountID,Debit,Credit,Description) VALUES(@id,@account,@debit,@credit,@description)", cn, tx)
                lc.Parameters.AddWithValue("@id", id) : lc.Parameters.AddWithValue("@account", ln.AccountID)
                ' Precision and scale are set explicitly to match the column, instead of letting
                ' them be inferred from the value.
                Dim pd = lc.Parameters.Add("@debit", SqlDbType.Decimal) : pd.Precision = 18 : pd.Scale = 2 : pd.Value = ln.Debit
                Dim pc = lc.Parameters.Add("@credit", SqlDbType.Decimal) : pc.Precision = 18 : pc.Scale = 2 : pc.Value = ln.Credit
                lc.Parameters.AddWithValue("@description", If(ln.Description, ""))
                lc.ExecuteNonQuery()
            End Using
        Next
        If isOpening Then
            ' The fixed ID 1, together with CHECK(ID=1), allows only one opening journal ever to
            ' be recorded.
            Using oc As New SqlCommand("INSERT dbo.AccountingOpening(ID,JournalID,StartDate) VALUES(1,@id,@date)", cn, tx)
                oc.Parameters.AddWithValue("@id", id) : oc.Parameters.AddWithValue("@date", entryDate.Date) : oc.ExecuteNonQuery()
            End Using
        End If
        Return id
    End Function

End Module
