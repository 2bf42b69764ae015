' Builds, saves and approves the opening-balance journal for a new client from stock, customer,
' supplier and cash data held before the cutover start date. ClientStartSource reads the source
' tables into a DataSet, and SourceHash fingerprints them. BuildClientStartLines turns the source
' into editable review lines. A saved draft stores those lines as XML together with the hash. Save
' and approve reload the source inside a serializable transaction and refuse to continue if the
' hash changed. Approval validates the lines against a fresh rebuild, posts the journal, and can
' record a provisional opening whose imbalance goes to a suspense account until
' CompleteProvisionalOpeningReview closes it.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml

Public Module AccountingClientStartHelper
    Private Const CountOpeningStockSql As String =
        "SELECT m.ProductID,m.WarehouseID,m.ExpiryDate,CASE WHEN COUNT(*)=COUNT(m.SignedQty) THEN SUM(m.SignedQty) ELSE NULL END AS Qty,p.Productname," &
        "COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice) AS Cost FROM dbo.StockMovement m " &
        "CROSS JOIN dbo.AccountingCutover c LEFT JOIN dbo.Product p ON p.PID=m.ProductID WHERE c.ID=1 AND m.MovementID<=@countLast AND " &
        "(m.MovementDate<c.StartDate OR (m.MovementType IN(5,6) AND m.MovementDate<DATEADD(day,1,c.StartDate))) " &
        "GROUP BY m.ProductID,m.WarehouseID,m.ExpiryDate,p.Productname,p.CostFinalPrice,p.CostPrice " &
        "HAVING COUNT(*)<>COUNT(m.SignedQty) OR SUM(m.SignedQty)<>0"

    ''' <summary>
    ''' Set as SqlCommand.CommandTimeout, which is in seconds, so long source reads can run for up
    ''' to ten minutes.
    ''' </summary>
    Friend Const ClientStartCommandTimeout As Integer = 600
    ''' <summary>
    ''' Passed as XmlReaderSettings.MaxCharactersInDocument when draft XML is read back; with this
    ''' value the reader puts no size limit on the document.
    ''' </summary>
    Friend Const DraftXmlMaxCharacters As Long = 0L

    ''' <summary>
    ''' Creates the three client-start tables only if they are missing, so it can be called
    ''' repeatedly. The tables reference AccountingJournal and AccountingAccount, so those must
    ''' already exist. CHECK(ID=1) on the provisional and count tables allows at most one row in
    ''' each.
    ''' </summary>
    Public Sub EnsureClientStartSchema(cs As String)
        ReadAccountingTable(cs,
            "IF OBJECT_ID('dbo.AccountingProvisionalOpening','U') IS NULL " &
            "CREATE TABLE dbo.AccountingProvisionalOpening(" &
            "ID int PRIMARY KEY CHECK(ID=1),JournalID int NOT NULL REFERENCES dbo.AccountingJournal(JournalID)," &
            "DraftID int NOT NULL,SuspenseAccountID int NOT NULL REFERENCES dbo.AccountingAccount(AccountID)," &
            "PendingRows int NOT NULL,CreatedBy nvarchar(150) NOT NULL,CreatedAt datetime NOT NULL DEFAULT(GETDATE())," &
            "ReviewedBy nvarchar(150) NULL,ReviewedAt datetime NULL,ReviewNote nvarchar(500) NULL);")
        ' The draft table is created under an exclusive, transaction-owned application lock with a
        ' 3-second wait. Concurrent callers are therefore serialized, and if the lock cannot be
        ' taken the batch rolls back and raises error 50001 instead of racing on CREATE TABLE.
        ReadAccountingTable(cs,
            "SET XACT_ABORT ON; BEGIN TRAN; DECLARE @r int; " &
            "EXEC @r=sp_getapplock @Resource=N'AccountingClientStartSchema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000; " &
            "IF @r<0 BEGIN ROLLBACK; THROW 50001,N'تعذر تجهيز شاشة البداية.',1; END; IF OBJECT_ID('dbo.AccountingClientStartDraft','U') IS NULL " &
            "CREATE TABLE dbo.AccountingClientStartDraft(" &
            "DraftID int IDENTITY PRIMARY KEY,StartDate datetime NOT NULL,SourceHash varchar(64) NOT NULL," &
            "LinesXml nvarchar(max) NOT NULL,CreatedBy nvarchar(150) NOT NULL,CreatedAt datetime NOT NULL DEFAULT(GETDATE())," &
            "JournalID int NULL REFERENCES dbo.AccountingJournal(JournalID)); COMMIT;")
        ReadAccountingTable(cs,
            "IF OBJECT_ID('dbo.AccountingCountOpening','U') IS NULL " &
            "CREATE TABLE dbo.AccountingCountOpening(" &
            "ID int PRIMARY KEY CHECK(ID=1),JournalID int NOT NULL REFERENCES dbo.AccountingJournal(JournalID)," &
            "StartDate datetime NOT NULL,LastMovementID int NOT NULL,CreatedAt datetime NOT NULL DEFAULT(GETDATE()));")
    End Sub

    ''' <summary>
    ''' A source counts as count-based only when ClientStartSource took its last branch and stored
    ''' the movement high-water mark; approval relies on this to write the AccountingCountOpening
    ''' row.
    ''' </summary>
    Friend Function IsCountOpeningSource(source As DataSet) As Boolean
        Return source IsNot Nothing AndAlso source.ExtendedProperties.ContainsKey("CountLastMovementID")
    End Function

    ''' <summary>
    ''' Runs sql on the caller's command, so it keeps that command's connection, transaction,
    ''' timeout and any parameters currently attached, and fills a new table with the given name.
    ''' </summary>
    Private Function SourceTable(cmd As SqlCommand, sql As String, name As String) As DataTable
        cmd.CommandText = sql
        Dim table As New DataTable(name)
        Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(table) : End Using
        Return table
    End Function

    ''' <summary>
    ''' Returns tables in a fixed order: Plan, Stock, Customers, Suppliers, Finance, Accounts, Maps
    ''' and Parties. SourceHash depends on all of them, so changing any query changes the hash and
    ''' invalidates saved drafts. The command must already carry its connection and transaction. Its
    ''' timeout is raised here.
    ''' </summary>
    Friend Function ClientStartSource(cmd As SqlCommand) As DataSet
        cmd.CommandTimeout = ClientStartCommandTimeout
        Dim ds As New DataSet("ClientStart")
        ds.Tables.Add(SourceTable(cmd, "SELECT StartDate,BranchName FROM dbo.AccountingCutover WHERE ID=1", "Plan"))
        ' Exactly one cutover row is required because every later query joins AccountingCutover
        ' with ID=1.
        If ds.Tables(0).Rows.Count <> 1 Then Throw New ApplicationException("احفظ خطة البداية واسم الفرع أولًا.")
        ' A running start means invoices or stock records already exist before the start date. In
        ' that case balances are taken from the program's own ledgers rather than from card
        ' fields.
        cmd.CommandText = "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.InvoiceInfo i CROSS JOIN dbo.AccountingCutover c " &
                          "WHERE c.ID=1 AND i.InvoiceDate<c.StartDate) OR EXISTS(SELECT 1 FROM dbo.Stock s CROSS JOIN dbo.AccountingCutover c " &
                          "WHERE c.ID=1 AND s.[Date]<c.StartDate) THEN 1 ELSE 0 END"
        Dim runningStart As Boolean = CInt(cmd.ExecuteScalar()) = 1
        If runningStart Then ds.ExtendedProperties("RunningStart") = True
        cmd.CommandText = "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.StockMovement WHERE MovementType=6 AND ReferenceNo=N'DATA-MIGRATION-OPENING') THEN 1 ELSE 0 END"
        ' Migration opening movements are used only for a fresh start. A running start always
        ' falls to the count-based branch below.
        If Not runningStart AndAlso CInt(cmd.ExecuteScalar()) = 1 Then
            ds.Tables.Add(SourceTable(cmd,
                "SELECT m.ProductID,m.WarehouseID,m.ExpiryDate,CASE WHEN COUNT(*)=COUNT(m.SignedQty) THEN SUM(m.SignedQty) ELSE NULL END AS Qty,p.Productname," &
                "COALESCE(NULLIF(p.CostFinalPrice,0),p.CostPrice) AS Cost FROM dbo.StockMovement m " &
                "LEFT JOIN dbo.Product p ON p.PID=m.ProductID WHERE m.MovementType=6 AND m.ReferenceNo=N'DATA-MIGRATION-OPENING' " &
                "GROUP BY m.ProductID,m.WarehouseID,m.ExpiryDate,p.Productname,p.CostFinalPrice,p.CostPrice", "Stock"))
        Else
            ' Captures the highest movement ID first, so that movements added while the draft is
            ' under review are excluded. The value is stored on the DataSet, which makes it part
            ' of the source and of approval.
            cmd.CommandText = "SELECT ISNULL(MAX(MovementID),0) FROM dbo.StockMovement"
            Dim countLast As Integer = CInt(cmd.ExecuteScalar())
            cmd.Parameters.AddWithValue("@countLast", countLast)
            Try
                ds.Tables.Add(SourceTable(cmd, CountOpeningStockSql, "Stock"))
            Finally
                ' Removed in Finally so the shared command carries no stale parameter into later
                ' queries, even if the fill throws.
                cmd.Parameters.RemoveAt("@countLast")
            End Try
            ds.ExtendedProperties("CountLastMovementID") = countLast
        End If
        If runningStart Then
            ' Customer balance is ledger credit minus debit before the start date, combined with
            ' the helper's missing-opening expression and negated. A negative result is labelled
            ' as a credit, and the absolute value is rounded to four places. For example, a result
            ' of -150 becomes OpeningBalance 150 with the credit type.
            ds.Tables.Add(SourceTable(cmd,
                "SELECT c.ID,c.Name,CAST(ABS(b.Balance) AS decimal(18,4)) AS OpeningBalance," &
                "CASE WHEN b.Balance<0 THEN N'دائن' ELSE N'مدين' END AS OpeningBalanceType " &
                "FROM dbo.Customer c LEFT JOIN (SELECT c.ID,SUM(ISNULL(lb.Credit,0))-SUM(ISNULL(lb.Debit,0)) AS Balance " &
                "FROM dbo.Customer c JOIN dbo.LedgerBook lb ON LTRIM(RTRIM(ISNULL(lb.PartyID,'')))=LTRIM(RTRIM(ISNULL(c.CustomerID,''))) AND " &
                PartyLedgerBalanceHelper.CustomerLedgerFilterSql() & " CROSS JOIN dbo.AccountingCutover cut WHERE cut.ID=1 AND lb.[Date]<cut.StartDate " &
                "GROUP BY c.ID) led ON led.ID=c.ID CROSS APPLY (SELECT -(ISNULL(led.Balance,0)+" &
                PartyLedgerBalanceHelper.CustomerMissingOpeningSql() & ") AS Balance) b", "Customers"))
            ' Supplier balance is ledger credit minus debit before the start date, treated as 0
            ' for suppliers with no ledger rows. A negative balance is labelled as a debit, so a
            ' supplier with more payments than purchases opens on the debit side.
            ds.Tables.Add(SourceTable(cmd,
                "SELECT s.ID,s.Name,CAST(ABS(ISNULL(b.Balance,0)) AS decimal(18,4)) AS OpeningBalance," &
                "CASE WHEN ISNULL(b.Balance,0)<0 THEN N'مدين' ELSE N'دائن' END AS OpeningBalanceType " &
                "FROM dbo.Supplier s LEFT JOIN (SELECT s.ID,SUM(ISNULL(lb.Credit,0))-SUM(ISNULL(lb.Debit,0)) AS Balance " &
                "FROM dbo.Supplier s JOIN dbo.SupplierLedgerBook lb ON LTRIM(RTRIM(ISNULL(lb.PartyID,'')))=LTRIM(RTRIM(ISNULL(s.SupplierID,''))) " &
                "CROSS JOIN dbo.AccountingCutover cut WHERE cut.ID=1 AND lb.[Date]<cut.StartDate GROUP BY s.ID) b ON b.ID=s.ID", "Suppliers"))
            Dim finance = SourceTable(cmd,
                "SELECT f.AccountID,f.AccountName,m.AccountID AS ChartAccountID,CAST(NULL AS decimal(18,4)) AS ImportedBalance " &
                "FROM dbo.FinanceAccount f LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=f.AccountID WHERE f.IsActive=1", "Finance")
            Dim cutoverDate As DateTime = CDate(ds.Tables("Plan").Rows(0)("StartDate"))
            For Each row As DataRow In finance.Rows
                ' Each active cash account gets its balance before the cutover date from the
                ' statement helper. The call uses the same connection and transaction, so the read
                ' sees the same serializable snapshot.
                row("ImportedBalance") = FinanceAccountStatementHelper.FinanceBalanceBefore(cmd.Connection, cmd.Transaction, CInt(row("AccountID")), cutoverDate)
            Next
            ds.Tables.Add(finance)
        Else
            ds.Tables.Add(SourceTable(cmd, "SELECT ID,Name,OpeningBalance,OpeningBalanceType FROM dbo.Customer", "Customers"))
            ds.Tables.Add(SourceTable(cmd, "SELECT ID,Name,OpeningBalance,OpeningBalanceType FROM dbo.Supplier", "Suppliers"))
            ' COL_LENGTH returns NULL when the column is absent, and then the imported balance is
            ' always NULL. Otherwise an imported balance is used only while the current balance
            ' still equals it, meaning no activity has changed it since import.
            cmd.CommandText = "SELECT COL_LENGTH('dbo.FinanceAccount','GeniusImportedBalance')"
            Dim importedCol As String = If(IsDBNull(cmd.ExecuteScalar()),
                "CAST(NULL AS decimal(18,4))",
                "CASE WHEN f.GeniusSourceKey IS NOT NULL AND f.CurrentBalance=f.GeniusImportedBalance THEN f.GeniusImportedBalance ELSE NULL END")
            ds.Tables.Add(SourceTable(cmd,
                "SELECT f.AccountID,f.AccountName,m.AccountID AS ChartAccountID," & importedCol & " AS ImportedBalance " &
                "FROM dbo.FinanceAccount f LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=f.AccountID WHERE f.IsActive=1", "Finance"))
        End If
        ' The full chart is loaded, inactive and group accounts included, because both account
        ' resolution and validation filter it in memory.
        ds.Tables.Add(SourceTable(cmd, "SELECT AccountID,Code,Name,Category,IsGroup,IsActive FROM dbo.AccountingAccount", "Accounts"))
        ds.Tables.Add(SourceTable(cmd, "SELECT RoleKey,AccountID FROM dbo.AccountingSalesMap", "Maps"))
        ' When the party-account table does not exist, this still returns an empty table with the
        ' same three columns, so later Select calls and the hash behave the same.
        ds.Tables.Add(SourceTable(cmd,
            "IF OBJECT_ID('dbo.AccountingPartyAccount','U') IS NULL " &
            "SELECT CAST(N'' AS varchar(20)) AS PartyType,0 AS PartyID,0 AS AccountID WHERE 1=0 " &
            "ELSE SELECT PartyType,PartyID,AccountID FROM dbo.AccountingPartyAccount", "Parties"))
        Return ds
    End Function

    ''' <summary>
    ''' Fingerprints the sales snapshot of every table currently in the DataSet plus the start date.
    ''' Callers must hash before adding any extra table, such as Lines, or the hash will not match
    ''' one computed from a fresh source.
    ''' </summary>
    Private Function SourceHash(ds As DataSet) As String
        Dim tables As New List(Of DataTable)
        For Each t As DataTable In ds.Tables : tables.Add(t) : Next
        Return SalesSnapshotHash(SalesSnapshot(CDate(ds.Tables("Plan").Rows(0)("StartDate")), tables.ToArray()))
    End Function

    ''' <summary>
    ''' Party accounts are ensured before the read transaction starts. The serializable transaction
    ''' only gives the reads one consistent view, and nothing is written in it. The returned DataSet
    ''' carries the Lines table and the SourceHash that SaveClientStartDraft later expects back.
    ''' </summary>
    Public Function NewClientStartDraft(cs As String) As DataSet
        EnsurePartyAccounts(cs, ClientStartCommandTimeout)
        Using conn As New SqlConnection(cs)
            conn.Open()
            Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                ' The 3000 ms lock timeout and low deadlock priority make this read give up
                ' quickly instead of blocking posting work on the same tables.
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;", conn, tx)
                    cmd.ExecuteNonQuery()
                    Dim ds = ClientStartSource(cmd)
                    ' The hash is taken before Lines is added, so it covers exactly the tables
                    ' that ClientStartSource will produce again on save and approval.
                    Dim hash = SourceHash(ds)
                    ds.Tables.Add(BuildClientStartLines(ds))
                    ds.ExtendedProperties("SourceHash") = hash
                    tx.Commit()
                    Return ds
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Produces one line per stock group, customer, supplier and active cash account, each with a
    ''' unique Key. ValidateClientStartLines rebuilds this table from a fresh source and compares it
    ''' with the edited draft by Key. The output must therefore be deterministic for identical
    ''' sources.
    ''' </summary>
    Friend Function BuildClientStartLines(source As DataSet) As DataTable
        Dim t As New DataTable("Lines")
        For Each c In {"Key", "Kind", "Label"} : t.Columns.Add(c) : Next
        For Each c In {"Qty", "Cost", "Factor", "Debit", "Credit"} : t.Columns.Add(c, GetType(Decimal)).DefaultValue = 0D : Next
        t.Columns.Add("AccountID", GetType(Integer)).DefaultValue = 0
        t.Columns.Add("Reviewed", GetType(Boolean)).DefaultValue = False
        t.Columns.Add("Note").DefaultValue = ""
        ' Resolves an account for a role. It returns the mapped account when exactly one mapping
        ' row has that role key. Otherwise it returns the single active non-group account with the
        ' given code. If neither applies it returns 0, which validation rejects for any non-zero
        ' line.
        Dim acc As Func(Of String, String, Integer) =
            Function(role, code)
                If source.Tables("Maps").Select("RoleKey='" & role & "'").Length = 1 Then Return CInt(source.Tables("Maps").Select("RoleKey='" & role & "'")(0)("AccountID"))
                Dim rows = source.Tables("Accounts").Select("Code='" & code & "' AND IsActive=True AND IsGroup=False")
                Return If(rows.Length = 1, CInt(rows(0)("AccountID")), 0)
            End Function
        For Each r As DataRow In source.Tables("Stock").Rows
            ' The key includes the expiry formatted to seven fractional digits, or the text NULL,
            ' so rows that differ only by expiry stay distinct and the key stays stable from one
            ' build to the next.
            Dim key = "STOCK:" & r("ProductID").ToString() & ":" & r("WarehouseID").ToString() & ":" _
                & If(IsDBNull(r("ExpiryDate")), "NULL", CDate(r("ExpiryDate")).ToString("yyyy-MM-ddTHH:mm:ss.fffffff"))
            Dim row = t.NewRow()
            row("Key") = key : row("Kind") = "STOCK"
            row("Label") = Convert.ToString(r("Productname")) & " / مخزن " & r("WarehouseID").ToString() & " / صلاحية " & Convert.ToString(r("ExpiryDate"))
            ' An unknown quantity means some movement lacked SignedQty; building stops instead of
            ' guessing a value.
            If IsDBNull(r("Qty")) Then Throw New ApplicationException("كمية افتتاحية غير معروفة؛ راجع النقل.")
            row("Qty") = r("Qty")
            row("Cost") = If(IsDBNull(r("Cost")), 0D, r("Cost"))
            row("AccountID") = acc("INVENTORY", "104")
            ' Negative stock is kept as a line with a warning note. Rejecting it, or zeroing it
            ' for a provisional opening, is left to validation.
            row("Note") = If(CDec(r("Qty")) < 0D,
                "رصيد سالب: يوقف اعتماد الافتتاحي حتى مراجعة وتصحيح مصدره.",
                If(IsCountOpeningSource(source),
                   "من رصيد المخزون قبل البداية وجرد يوم البداية؛ أدخل عدد الوحدات الصغرى في وحدة التكلفة وراجع التكلفة.",
                   "أدخل عدد الوحدات الصغرى التي تخص التكلفة المعروضة وراجعها بتاريخ البداية."))
            t.Rows.Add(row)
        Next
        ' Line notes describe where the amount came from, and that source depends on the mode
        ' detected by ClientStartSource.
        Dim runningStart As Boolean = source.ExtendedProperties.ContainsKey("RunningStart")
        For Each r As DataRow In source.Tables("Customers").Rows
            Dim row = t.NewRow()
            row("Key") = "CUSTOMER:" & r("ID").ToString() : row("Kind") = "CUSTOMER"
            row("Label") = Convert.ToString(r("Name")) & " [" & r("ID").ToString() & "]"
            If IsDBNull(r("OpeningBalance")) Then Throw New ApplicationException("رصيد العميل غير معروف: " & r("Name").ToString())
            Dim amount = CDec(r("OpeningBalance")), bt As String = Convert.ToString(r("OpeningBalanceType")).Trim()
            ' Rejects a negative amount, and a non-zero amount whose direction is neither debit
            ' nor credit. A zero amount with a blank type passes and stays at 0 debit.
            If amount < 0D OrElse (amount <> 0D AndAlso bt <> "مدين" AndAlso bt <> "دائن") Then Throw New ApplicationException("راجع مبلغ واتجاه رصيد العميل: " & r("Name").ToString())
            ' Rounded to two places, away from zero, so 10.005 becomes 10.01; the validation check
            ' on decimal places then passes.
            row(If(bt = "دائن", "Credit", "Debit")) = Math.Round(amount, 2, MidpointRounding.AwayFromZero)
            ' A single explicit party-to-account row overrides the role mapping; zero rows or
            ' several rows fall back to the receivables role.
            Dim rows As DataRow() = If(source.Tables.Contains("Parties"), source.Tables("Parties").Select("PartyType='CUSTOMER' AND PartyID=" & CInt(r("ID")).ToString()), Array.Empty(Of DataRow)())
            row("AccountID") = If(rows.Length = 1, CInt(rows(0)("AccountID")), acc("CUSTOMERS", "103"))
            row("Note") = If(runningStart,
                "من كشف حساب العميل في البرنامج قبل يوم البداية.",
                "من رصيد البطاقة فقط؛ طابقه مع الختامي بالبرنامج القديم، ولا تجمع معه افتتاحي الدفتر.")
            t.Rows.Add(row)
        Next
        For Each r As DataRow In source.Tables("Suppliers").Rows
            Dim row = t.NewRow()
            row("Key") = "SUPPLIER:" & r("ID").ToString() : row("Kind") = "SUPPLIER"
            row("Label") = Convert.ToString(r("Name")) & " [" & r("ID").ToString() & "]"
            Dim rows As DataRow() = If(source.Tables.Contains("Parties"), source.Tables("Parties").Select("PartyType='SUPPLIER' AND PartyID=" & CInt(r("ID")).ToString()), Array.Empty(Of DataRow)())
            row("AccountID") = If(rows.Length = 1, CInt(rows(0)("AccountID")), acc("SUPPLIERS", "201"))
            ' A supplier with no known balance keeps 0 debit and 0 credit and is flagged, so the
            ' reviewer must enter an amount or confirm zero.
            If r.Table.Columns.Contains("OpeningBalance") AndAlso Not IsDBNull(r("OpeningBalance")) Then
                Dim amount = CDec(r("OpeningBalance")), bt As String = Convert.ToString(r("OpeningBalanceType")).Trim()
                If amount < 0D OrElse (amount <> 0D AndAlso bt <> "مدين" AndAlso bt <> "دائن") Then Throw New ApplicationException("راجع مبلغ واتجاه رصيد المورد: " & r("Name").ToString())
                row(If(bt = "مدين", "Debit", "Credit")) = Math.Round(amount, 2, MidpointRounding.AwayFromZero)
                row("Note") = If(runningStart, "من كشف حساب المورد في البرنامج قبل يوم البداية.", "من رصيد بطاقة المورد المنقول؛ طابقه مع الرصيد الحالي بالبرنامج القديم قبل اعتماد البداية.")
            Else
                row("Note") = "رصيد غير محدد: أدخل الرصيد أو أكد الصفر بعد المراجعة."
            End If
            t.Rows.Add(row)
        Next
        For Each r As DataRow In source.Tables("Finance").Rows
            Dim row = t.NewRow()
            row("Key") = "FINANCE:" & r("AccountID").ToString() : row("Kind") = "FINANCE"
            row("Label") = r("AccountName") : row("AccountID") = If(IsDBNull(r("ChartAccountID")), 0, r("ChartAccountID")) : row("Note") = "أدخل الرصيد الفعلي بتاريخ البداية، أو أكد الصفر بعد المراجعة."
            If r.Table.Columns.Contains("ImportedBalance") AndAlso Not IsDBNull(r("ImportedBalance")) Then
                ' A signed cash balance splits into one side. For example, 320.5 becomes Debit
                ' 320.50, and -250.456 becomes Credit 250.46.
                Dim balance As Decimal = CDec(r("ImportedBalance")) : row("Debit") = Math.Round(Math.Max(balance, 0D), 2, MidpointRounding.AwayFromZero)
                row("Credit") = Math.Round(Math.Max(-balance, 0D), 2, MidpointRounding.AwayFromZero)
                row("Note") = If(runningStart,
                    "من كشف حساب الخزنة في البرنامج قبل يوم البداية؛ طابقه مع الفلوس الفعلية.",
                    "من رصيد Genius الحالي؛ طابقه بتاريخ النقل قبل اعتماد البداية.")
            End If
            t.Rows.Add(row)
        Next
        Return t
    End Function

    ''' <summary>
    ''' Checks reviewed draft lines against a fresh rebuild from the source and returns balanced
    ''' journal lines. It throws on the first rule broken. With allowUnvaluedStock, negative or
    ''' uncosted stock lines are zeroed and skipped instead of rejected. The lines table is changed
    ''' in place because stock amounts are recomputed.
    ''' </summary>
    Friend Function ValidateClientStartLines(source As DataSet, lines As DataTable,
                                            Optional allowUnvaluedStock As Boolean = False) As List(Of AccountingJournalLine)
        ' Rebuilding from the current source, not trusting the draft, means kinds, quantities,
        ' customer amounts and accounts are always compared with live data.
        Dim core = BuildClientStartLines(source)
        Dim expected As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
        For Each r As DataRow In core.Rows : expected.Add(CStr(r("Key")), r) : Next
        Dim reviewedKeys As New HashSet(Of String)(StringComparer.Ordinal)
        Dim out As New List(Of AccountingJournalLine)
        For Each r As DataRow In lines.Rows
            Dim key = CStr(r("Key"))
            ' Each key may appear only once; the set also feeds the final check that no source
            ' line was deleted.
            If Not reviewedKeys.Add(key) Then Throw New ApplicationException("يوجد سطر مكرر في المسودة.")
            Dim src As DataRow = Nothing
            If Not expected.TryGetValue(key, src) Then
                ' Only extra lines of kind OTHER whose key begins with OTHER: are accepted, for
                ' example the provisional suspense line added during approval.
                If CStr(r("Kind")) <> "OTHER" OrElse Not key.StartsWith("OTHER:", StringComparison.Ordinal) Then
                    Throw New ApplicationException("مصدر غير معروف في المسودة.")
                End If
            Else
                If CStr(r("Kind")) <> CStr(src("Kind")) OrElse CDec(r("Qty")) <> CDec(src("Qty")) Then Throw New ApplicationException("تغير نوع أو كمية المصدر؛ أعد تحميل المسودة.")
                ' Customer amounts must match the source exactly, while supplier and cash amounts
                ' may be edited by the reviewer.
                If CStr(r("Kind")) = "CUSTOMER" AndAlso (CDec(r("Debit")) <> CDec(src("Debit")) OrElse CDec(r("Credit")) <> CDec(src("Credit"))) Then
                    Throw New ApplicationException("رصيد العميل يطابق المنقول؛ صحح المصدر ثم أعد التجهيز عند وجود فرق.")
                End If
                ' The account cannot be changed in the draft; a different account has to come from
                ' changing the mapping and building again, which also changes the hash.
                If CInt(r("AccountID")) <> CInt(src("AccountID")) Then Throw New ApplicationException("حساب المصدر يجب أن يطابق الربط الحالي؛ عدّل الربط ثم أعد التجهيز.")
            End If
            If Not CBool(r("Reviewed")) Then Throw New ApplicationException("يوجد رصيد لم تتم مراجعته: " & CStr(r("Label")))
            If String.IsNullOrWhiteSpace(CStr(r("Note"))) Then Throw New ApplicationException("أدخل ملاحظة المراجعة لكل رصيد.")
            Dim debit = CDec(r("Debit"))
            Dim credit = CDec(r("Credit"))
            If CStr(r("Kind")) = "STOCK" Then
                Dim qty = CDec(r("Qty"))
                ' For provisional approval, negative stock, or positive stock with no cost or no
                ' factor, is posted at zero. This happens before the reviewed and note checks.
                If allowUnvaluedStock AndAlso (qty < 0D OrElse (qty > 0D AndAlso (CDec(r("Cost")) <= 0D OrElse CDec(r("Factor")) <= 0D))) Then
                    r("Debit") = 0D
                    r("Credit") = 0D
                    Continue For
                End If
                If qty > 0D Then
                    If CDec(r("Cost")) <= 0D OrElse CDec(r("Factor")) <= 0D Then Throw New ApplicationException("راجع تكلفة المخزون ومعامل وحدتها؛ لا يُفترض أن التكلفة تخص الوحدة الصغرى.")
                    ' Value is quantity times cost divided by the unit factor, rounded to two
                    ' places. For example, 12 × 30 / 6 = 60.00. Any debit or credit typed for a
                    ' stock line is overwritten.
                    debit = Math.Round(qty * CDec(r("Cost")) / CDec(r("Factor")), 2, MidpointRounding.AwayFromZero)
                    If debit <= 0D Then Throw New ApplicationException("قيمة مخزون موجب لا يمكن أن تكون صفرًا.")
                Else
                    debit = 0D
                    If qty < 0D Then Throw New ApplicationException("يوجد مخزون سالب؛ راجع وصحح مصدره ثم أعد التجهيز قبل اعتماد الافتتاحي.")
                End If
                credit = 0D
                r("Debit") = debit
                r("Credit") = credit
            End If
            ' Every line has exactly one non-negative side with at most two decimals. For example,
            ' a debit of 10.125 is rejected.
            If debit < 0D OrElse credit < 0D OrElse (debit > 0D AndAlso credit > 0D) OrElse Math.Round(debit, 2) <> debit OrElse Math.Round(credit, 2) <> credit Then
                Throw New ApplicationException("مبالغ السطر تكون مدينًا أو دائنًا، موجبة وبحد أقصى منزلتين.")
            End If
            ' Zero lines are reviewed but produce no journal line, so they need no valid account.
            If debit = 0D AndAlso credit = 0D Then Continue For
            ' Category 3 or lower is required, together with an active, non-group account; the
            ' lambda's 0 fallback fails here.
            Dim accounts = source.Tables("Accounts").Select("AccountID=" & CInt(r("AccountID")).ToString() & " AND IsActive=True AND IsGroup=False AND Category<=3")
            If accounts.Length <> 1 Then Throw New ApplicationException("اختر حساب ميزانية فرعيًا نشطًا لكل رصيد.")
            out.Add(New AccountingJournalLine With {.AccountID = CInt(r("AccountID")), .Debit = debit, .Credit = credit, .Description = CStr(r("Label"))})
        Next
        ' Every line in the rebuild must have been present in the draft, so deleting a source line
        ' cannot hide a balance.
        For Each r As DataRow In core.Rows
            If Not reviewedKeys.Contains(CStr(r("Key"))) Then Throw New ApplicationException("لا يجوز حذف رصيد مصدر من المراجعة.")
        Next
        ValidateJournal("افتتاحي عميل جديد", out)
        Return out
    End Function

    ''' <summary>
    ''' Writes the schema with the data, so reading it back restores the Decimal, Integer and
    ''' Boolean column types that validation converts.
    ''' </summary>
    Private Function EncodeLines(lines As DataTable) As String
        Using writer As New StringWriter() : lines.WriteXml(writer, XmlWriteMode.WriteSchema) : Return writer.ToString() : End Using
    End Function

    ''' <summary>
    ''' Returns the stored lines and attaches the draft's hash and start date as extended properties
    ''' for the caller.
    ''' </summary>
    Public Function LoadClientStartDraft(cs As String, id As Integer) As DataTable
        Dim raw = ReadAccountingTable(cs, "SELECT * FROM dbo.AccountingClientStartDraft WHERE DraftID=@id", New SqlParameter("@id", id))
        If raw.Rows.Count <> 1 Then Throw New ApplicationException("المسودة غير موجودة.")
        Dim lines As New DataTable()
        Using reader As New StringReader(CStr(raw.Rows(0)("LinesXml")))
            ' DTD processing is prohibited and no resolver is set, so the stored XML cannot pull
            ' in external content while being read.
            Using xml = XmlReader.Create(reader, New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing, .MaxCharactersInDocument = DraftXmlMaxCharacters})
                lines.ReadXml(xml)
            End Using
        End Using
        lines.ExtendedProperties("SourceHash") = CStr(raw.Rows(0)("SourceHash"))
        lines.ExtendedProperties("StartDate") = CDate(raw.Rows(0)("StartDate"))
        Return lines
    End Function

    ''' <summary>
    ''' Lines are stored as given; the full line validation happens at approval. Saving requires the
    ''' source to match the hash the caller got when building the draft, and it returns the new
    ''' DraftID.
    ''' </summary>
    Public Function SaveClientStartDraft(cs As String, lines As DataTable, sourceHashValue As String, reviewer As String) As Integer
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Using conn As New SqlConnection(cs)
            conn.Open()
            Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;", conn, tx)
                    cmd.ExecuteNonQuery()
                    Dim ds = ClientStartSource(cmd)
                    ' Recomputing the source inside the serializable transaction ensures the draft
                    ' is saved against the same data it was reviewed from.
                    If SourceHash(ds) <> sourceHashValue Then Throw New ApplicationException("تغيرت بيانات النقل أو الربط أو البداية؛ أعد التجهيز والمراجعة.")
                    ' UPDLOCK and HOLDLOCK keep the opening table's range locked until commit, so
                    ' an approval elsewhere cannot slip in between this check and the insert.
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingOpening WITH(UPDLOCK,HOLDLOCK)"
                    If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("تم اعتماد افتتاحي بالفعل.")
                    cmd.CommandText = "INSERT dbo.AccountingClientStartDraft(StartDate,SourceHash,LinesXml,CreatedBy) VALUES(@date,@hash,@xml,@user); SELECT CAST(SCOPE_IDENTITY() AS int)"
                    cmd.Parameters.AddWithValue("@date", CDate(ds.Tables("Plan").Rows(0)("StartDate")))
                    cmd.Parameters.AddWithValue("@hash", sourceHashValue)
                    ' Passed as nvarchar(max), a length of -1, because the lines XML can exceed
                    ' normal string parameter sizes.
                    cmd.Parameters.Add("@xml", SqlDbType.NVarChar, -1).Value = EncodeLines(lines)
                    cmd.Parameters.AddWithValue("@user", reviewer)
                    Dim id = CInt(cmd.ExecuteScalar())
                    tx.Commit()
                    Return id
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Posts the draft's journal and returns its ID. A full approval needs completeness confirmed.
    ''' A provisional one skips that check, marks every line reviewed and balances any difference
    ''' against a suspense account. All steps share one serializable transaction, so any failure
    ''' leaves nothing written.
    ''' </summary>
    Public Function ApproveClientStartDraft(cs As String, id As Integer, reviewer As String, completenessConfirmed As Boolean,
                                            Optional provisional As Boolean = False) As Integer
        If Not completenessConfirmed AndAlso Not provisional Then Throw New ApplicationException("أكد اكتمال نقل ومطابقة المخزون والعملاء ومراجعة الموردين والنقدية وباقي الأرصدة أولًا.")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Using conn As New SqlConnection(cs)
            conn.Open()
            Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                Dim draft As DataTable
                Dim source As DataSet
                Dim lines As DataTable
                ' Locks the draft row so concurrent approvals of the same draft wait. The @id
                ' parameter added here stays on cmd and is reused by the final UPDATE.
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW; SELECT * FROM dbo.AccountingClientStartDraft WITH(UPDLOCK,HOLDLOCK) WHERE DraftID=@id", conn, tx)
                    cmd.CommandTimeout = ClientStartCommandTimeout
                    cmd.Parameters.AddWithValue("@id", id)
                    draft = New DataTable()
                    Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(draft) : End Using
                    If draft.Rows.Count <> 1 Then Throw New ApplicationException("احفظ المسودة أولًا.")
                    ' A draft that already has a journal returns that journal ID, so repeating an
                    ' approval does not post twice.
                    If Not IsDBNull(draft.Rows(0)("JournalID")) Then Return CInt(draft.Rows(0)("JournalID"))
                    source = ClientStartSource(cmd)
                    ' The draft is approved only if the source still hashes to the value stored
                    ' when it was saved.
                    If SourceHash(source) <> CStr(draft.Rows(0)("SourceHash")) Then Throw New ApplicationException("تغير المصدر بعد حفظ المسودة؛ أعد التجهيز والمراجعة.")
                    lines = New DataTable()
                    Using reader As New StringReader(CStr(draft.Rows(0)("LinesXml")))
                        Using xml = XmlReader.Create(reader, New XmlReaderSettings() With {.DtdProcessing = DtdProcessing.Prohibit, .XmlResolver = Nothing, .MaxCharactersInDocument = DraftXmlMaxCharacters})
                            lines.ReadXml(xml)
                        End Using
                    End Using
                    Dim pendingRows As Integer = 0
                    Dim suspenseId As Integer = 0
                    If provisional Then
                        ' الفروق المؤقتة تبقى حسابًا نشطًا وفرعيًا تحت الحسابات غير المقفلة،
                        ' ويظهر اسمها صراحة: لا يجوز أن تبدو رأس مال معتمدًا قبل المراجعة.
                        cmd.CommandText = "IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) " &
                                           "WHERE Code=N'OPEN-PENDING') INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) " &
                                           "SELECT N'OPEN-PENDING',N'فروق افتتاحية مؤقتة تحت المراجعة',AccountID,3,0,1 FROM dbo.AccountingAccount WHERE Code=N'3' AND ParentID IS NULL;" &
                                           vbCrLf & "SELECT AccountID FROM dbo.AccountingAccount WHERE Code=N'OPEN-PENDING' AND Category=3 AND IsGroup=0 AND IsActive=1"
                        ' The batch creates the suspense account under the root account with code
                        ' 3 if it does not exist. It returns an ID only when that account is
                        ' active, non-group and category 3. Otherwise the scalar is Nothing and
                        ' approval stops.
                        Dim suspenseScalar = cmd.ExecuteScalar()
                        If suspenseScalar Is Nothing Then Throw New ApplicationException("حساب الفروق المؤقتة غير صالح.")
                        suspenseId = CInt(suspenseScalar)
                        ' The in-memory chart was loaded before the account could have been
                        ' inserted, so the account is added here for validation's in-memory
                        ' account lookup to find it.
                        If source.Tables("Accounts").Select("AccountID=" & suspenseId.ToString()).Length = 0 Then
                            source.Tables("Accounts").Rows.Add(suspenseId, "OPEN-PENDING", "فروق افتتاحية مؤقتة تحت المراجعة", 3, False, True)
                        End If
                        Dim tempDifference As Decimal = 0D
                        For Each r As DataRow In lines.Rows
                            ' Counts lines that were still unreviewed before forcing all of them
                            ' to reviewed; the count is saved as PendingRows.
                            If Not CBool(r("Reviewed")) Then pendingRows += 1
                            r("Reviewed") = True
                            r("Note") = "اعتماد مؤقت؛ المراجعة الأصلية محفوظة في المسودة"
                            ' المخزون السالب لا يرحل ككمية كبيرة سالبة؛ السطر يترك بقيمة صفرية
                            ' داخل المسودة فقط حتى يظهر الحساب المؤقت والسبب في كشف الحساب.
                            If CStr(r("Kind")) = "STOCK" Then
                                Dim tempQty As Decimal = CDec(r("Qty")), tempFactor As Decimal = CDec(r("Factor")), tempCost As Decimal = CDec(r("Cost"))
                                ' Uses the same zeroing rule as validation with
                                ' allowUnvaluedStock, so the difference computed here matches the
                                ' amounts that will be posted.
                                If tempQty < 0D OrElse (tempQty > 0D AndAlso (tempFactor <= 0D OrElse tempCost <= 0D)) Then
                                    r("Debit") = 0D
                                Else
                                    r("Debit") = If(tempQty = 0D, 0D, Math.Round(tempQty * tempCost / tempFactor, 2, MidpointRounding.AwayFromZero))
                                End If
                                r("Credit") = 0D
                            End If
                            tempDifference += CDec(r("Debit")) - CDec(r("Credit"))
                        Next
                        ' The suspense line takes the opposite side of the net difference. For
                        ' example, debits of 1000 and credits of 400 give 600, which becomes a 600
                        ' credit to suspense.
                        If tempDifference <> 0D Then
                            Dim adjustment = lines.NewRow()
                            adjustment("Key") = "OTHER:PROVISIONAL"
                            adjustment("Kind") = "OTHER"
                            adjustment("Label") = "فروق افتتاحية مؤقتة؛ ليست رأس مال معتمدًا"
                            adjustment("AccountID") = suspenseId
                            adjustment("Reviewed") = True
                            adjustment("Note") = "تسوى بعد مراجعة الموردين والنقدية وباقي الأرصدة"
                            adjustment("Debit") = Math.Max(-tempDifference, 0D)
                            adjustment("Credit") = Math.Max(tempDifference, 0D)
                            lines.Rows.Add(adjustment)
                        End If
                    End If
                    ' Validation runs on the adjusted lines with unvalued stock allowed only when
                    ' provisional, then the journal is posted on the same connection and
                    ' transaction.
                    Dim journalLines = ValidateClientStartLines(source, lines, provisional)
                    Dim journalId = PostJournalInTransaction(conn, tx, CDate(draft.Rows(0)("StartDate")),
                        If(provisional, "افتتاحي مؤقت تحت المراجعة — مسودة ", "افتتاحي عميل جديد — مسودة ") & id.ToString(),
                        reviewer, journalLines, True)
                    If provisional Then
                        ' Records the provisional opening. ID is fixed at 1 and checked by the
                        ' table, so only one provisional opening can ever be recorded.
                        Using provisionalCmd As New SqlCommand("INSERT dbo.AccountingProvisionalOpening(ID,JournalID,DraftID,SuspenseAccountID,PendingRows,CreatedBy) " &
                                                     "VALUES(1,@journal,@draft,@account,@pending,@user)", conn, tx)
                            provisionalCmd.Parameters.AddWithValue("@journal", journalId)
                            provisionalCmd.Parameters.AddWithValue("@draft", id)
                            provisionalCmd.Parameters.AddWithValue("@account", suspenseId)
                            provisionalCmd.Parameters.AddWithValue("@pending", pendingRows)
                            provisionalCmd.Parameters.AddWithValue("@user", reviewer)
                            provisionalCmd.ExecuteNonQuery()
                        End Using
                    End If
                    ' Count-based openings record the movement high-water mark used for the stock
                    ' figures, linked to the journal.
                    If IsCountOpeningSource(source) Then
                        Using countCmd As New SqlCommand("INSERT dbo.AccountingCountOpening(ID,JournalID,StartDate,LastMovementID) " &
                                                    "VALUES(1,@journal,@start,@last)", conn, tx)
                            countCmd.Parameters.AddWithValue("@journal", journalId)
                            countCmd.Parameters.AddWithValue("@start", CDate(draft.Rows(0)("StartDate")))
                            countCmd.Parameters.AddWithValue("@last", CInt(source.ExtendedProperties("CountLastMovementID")))
                            countCmd.ExecuteNonQuery()
                        End Using
                    End If
                    ' Enables automation only if its table exists; the update affects nothing when
                    ' there is no row with ID 1.
                    Using automationCmd As New SqlCommand("IF OBJECT_ID('dbo.AccountingAutomation','U') IS NOT NULL UPDATE dbo.AccountingAutomation " &
                                                 "SET Enabled=1,LastResult=N'تم اعتماد الأرصدة المنقولة؛ الترحيل التلقائي جاهز.' WHERE ID=1", conn, tx)
                        automationCmd.ExecuteNonQuery()
                    End Using
                    ' Linking the journal to the draft is what makes later calls return early at
                    ' the JournalID check above.
                    cmd.CommandText = "UPDATE dbo.AccountingClientStartDraft SET JournalID=@journal WHERE DraftID=@id"
                    cmd.Parameters.AddWithValue("@journal", journalId)
                    cmd.ExecuteNonQuery()
                    tx.Commit()
                    Return journalId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Closes the single pending provisional opening once its suspense account nets to zero across
    ''' all journal lines, stamping the reviewer, the time and a trimmed note.
    ''' </summary>
    Public Sub CompleteProvisionalOpeningReview(cs As String, reviewer As String, note As String, confirmed As Boolean)
        If Not confirmed OrElse String.IsNullOrWhiteSpace(reviewer) OrElse
           String.IsNullOrWhiteSpace(note) OrElse note.Length > 500 Then
            Throw New ApplicationException("أكد مطابقة جميع الأرصدة وأدخل ملاحظة المراجعة حتى 500 حرف.")
        End If
        Using conn As New SqlConnection(cs)
            conn.Open()
            Using tx = conn.BeginTransaction(IsolationLevel.Serializable)
                ' Reads the unreviewed provisional row under update and range locks, so two
                ' concurrent reviews cannot both complete it.
                Using cmd As New SqlCommand("SELECT SuspenseAccountID FROM dbo.AccountingProvisionalOpening WITH(UPDLOCK,HOLDLOCK) WHERE ID=1 AND ReviewedAt IS NULL", conn, tx)
                    Dim accountScalar = cmd.ExecuteScalar()
                    If accountScalar Is Nothing Then Throw New ApplicationException("لا يوجد افتتاحي مؤقت ينتظر المراجعة.")
                    Dim account As Object = accountScalar
                    cmd.Parameters.AddWithValue("@account", account)
                    ' Sums debit minus credit over every journal line on the suspense account. Any
                    ' non-zero remainder means corrections are still missing.
                    cmd.CommandText = "SELECT COALESCE(SUM(Debit-Credit),0) FROM dbo.AccountingJournalLine WITH(HOLDLOCK) WHERE AccountID=@account"
                    If CDec(cmd.ExecuteScalar()) <> 0D Then Throw New ApplicationException("حساب الفروق الافتتاحية لم تتم تسويته. سجل قيود التصحيح أولًا.")
                    cmd.Parameters.AddWithValue("@user", reviewer)
                    cmd.Parameters.AddWithValue("@note", note.Trim())
                    ' The ReviewedAt IS NULL condition is repeated, so the update changes only a
                    ' row that is still pending.
                    cmd.CommandText = "UPDATE dbo.AccountingProvisionalOpening SET ReviewedBy=@user,ReviewedAt=GETDATE(),ReviewNote=@note WHERE ID=1 AND ReviewedAt IS NULL"
                    cmd.ExecuteNonQuery()
                    tx.Commit()
                End Using
            End Using
        End Using
    End Sub
End Module
