' Keeps a fixed list of sales-related accounting roles, creates the tables that map each role to
' one account and log changes, and saves a role's account after checks. SaveAccountingSalesMap
' looks up the role's Category in SalesAccountRoles, then checks the account against
' dbo.AccountingAccount, dbo.AccountingSalesMap and dbo.AccountingFinanceMap in one serializable
' transaction before upserting and writing an audit row. EnsureAccountingSalesMapSchema must have
' run first, because the save reads and writes the tables it creates.
Imports System.Data.SqlClient

Public Module AccountingSalesMapHelper
    ''' <summary>
    ''' The table is rebuilt on each call. Category must equal the chosen account's Category column
    ''' in SaveAccountingSalesMap, so TAX needs an account with Category 2.
    ''' </summary>
    Public Function SalesAccountRoles() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("RoleKey")
        dt.Columns.Add("Name")
        dt.Columns.Add("Category", GetType(Integer))
        dt.Rows.Add("SALES", "إيراد المبيعات قبل الخصم والضريبة", 4)
        dt.Rows.Add("DISCOUNT", "خصم المبيعات (حساب مقابل للإيراد)", 4)
        dt.Rows.Add("TAX", "ضريبة المبيعات المستحقة", 2)
        dt.Rows.Add("EXTRA", "إيراد الإضافات", 4)
        dt.Rows.Add("DELIVERY", "إيراد التوصيل", 4)
        dt.Rows.Add("CUSTOMERS", "مراقبة العملاء - البيع الآجل", 1)
        dt.Rows.Add("INVENTORY", "المخزون", 1)
        dt.Rows.Add("COGS", "تكلفة المبيعات", 5)
        dt.Rows.Add("SUPPLIERS", "الموردون", 2)
        dt.Rows.Add("EXPENSE", "مصروفات التشغيل", 5)
        dt.Rows.Add("PAYROLL", "الأجور والمرتبات", 5)
        dt.Rows.Add("INPUTTAX", "ضريبة مدخلات قابلة للخصم", 1)
        dt.Rows.Add("STOCKLOSS", "عجز وتالف المخزون", 5)
        dt.Rows.Add("STOCKGAIN", "زيادة المخزون", 4)
        dt.Rows.Add("CAPITAL", "رأس المال", 3)
        dt.Rows.Add("EMPLOYEE", "عهد وسلف الموظفين", 1)
        Return dt
    End Function

    ''' <summary>
    ''' An exclusive, transaction-owned app lock with a 3000 ms timeout serializes concurrent setup.
    ''' A negative sp_getapplock result rolls back and raises error 50001. The OBJECT_ID checks
    ''' leave existing tables untouched, so repeated calls are harmless.
    ''' </summary>
    Public Sub EnsureAccountingSalesMapSchema(cs As String)
        AccountingJournalHelper.ReadAccountingTable(cs,
                            "SET XACT_ABORT ON; BEGIN TRAN;" & vbLf &
"DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AccountingSalesMapSchema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;" & vbLf &
"IF @r<0 BEGIN ROLLBACK; THROW 50001,N'تعذر تجهيز ربط المبيعات.',1; END;" & vbLf &
"IF OBJECT_ID('dbo.AccountingSalesMap','U') IS NULL" & vbLf &
"CREATE TABLE dbo.AccountingSalesMap(RoleKey varchar(20) PRIMARY KEY,AccountID int NOT NULL REFERENCES dbo.AccountingAccount(AccountID));" & vbLf &
"IF OBJECT_ID('dbo.AccountingSalesMapAudit','U') IS NULL" & vbLf &
"CREATE TABLE dbo.AccountingSalesMapAudit(ID int IDENTITY PRIMARY KEY,RoleKey varchar(20) NOT NULL,OldAccountID int NULL,NewAccountID int NOT NULL,ChangedBy nvarchar(150) NOT NULL,ChangedAt datetime NOT NULL DEFAULT(GETDATE()));" & vbLf &
"COMMIT;")
    End Sub

    Public Sub SaveAccountingSalesMap(cs As String, roleKey As String, accountId As Integer, userName As String)
        ' The role key must match exactly. An unknown key is rejected before any connection opens.
        Dim role = SalesAccountRoles().Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) CStr(r("RoleKey")) = roleKey)
        If role Is Nothing Then Throw New ApplicationException("نوع الربط غير معروف.")
        Using c As New SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' UPDLOCK with HOLDLOCK locks the role's row, or the key range where it would go,
                ' until commit, so two saves for one role run one after the other. old is Nothing
                ' when the role has no mapping yet.
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SELECT AccountID FROM dbo.AccountingSalesMap WITH(UPDLOCK,HOLDLOCK) WHERE RoleKey=@role", c, tx)
                    cmd.Parameters.AddWithValue("@role", roleKey)
                    Dim old = cmd.ExecuteScalar()
                    ' The same command is reused for each query, so its parameters pile up and
                    ' each later query text uses only the ones it needs.
                    cmd.Parameters.AddWithValue("@account", accountId)
                    cmd.Parameters.AddWithValue("@category", CInt(role("Category")))
                    Dim partyRole = Array.IndexOf(AccountingPartyAccountHelper.PartyRoleKeys, roleKey) >= 0
                    ' Roles listed in AccountingPartyAccountHelper.PartyRoleKeys may also use a
                    ' group account that has a parent. Other roles need a non-group account. The
                    ' count must be exactly 1.
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingAccount WHERE AccountID=@account AND IsActive=1 AND (IsGroup=0" + If(partyRole, " OR (IsGroup=1 AND ParentID IS NOT NULL)", "") + ") AND Category=@category"
                    If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("اختر حسابًا فرعيًا نشطًا من التصنيف المناسب.")
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingSalesMap WHERE AccountID=@account AND RoleKey<>@role"
                    If CInt(cmd.ExecuteScalar()) <> 0 Then Throw New ApplicationException("استخدم حسابًا مستقلًا لكل غرض محاسبي.")
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingFinanceMap WHERE AccountID=@account"
                    If CInt(cmd.ExecuteScalar()) <> 0 Then Throw New ApplicationException("الحساب مربوط بخزنة أو بنك أو محفظة؛ اختر حسابًا مستقلًا.")
                    ' Saving the same account again returns without committing. Disposing the
                    ' transaction then rolls it back, so no audit row is written.
                    If old IsNot Nothing AndAlso CInt(old) = accountId Then Return
                    cmd.Parameters.AddWithValue("@old", If(old, DBNull.Value)) : cmd.Parameters.AddWithValue("@user", If(userName, ""))
                    ' The update-then-insert acts as an upsert. The audit row stores NULL as the
                    ' old account for a first mapping, and an empty ChangedBy when userName is
                    ' Nothing.
                    cmd.CommandText = "UPDATE dbo.AccountingSalesMap SET AccountID=@account WHERE RoleKey=@role; IF @@ROWCOUNT=0 INSERT dbo.AccountingSalesMap(RoleKey,AccountID) VALUES(@role,@account);" & vbLf &
"INSERT dbo.AccountingSalesMapAudit(RoleKey,OldAccountID,NewAccountID,ChangedBy) VALUES(@role,@old,@account,@user)"
                    cmd.ExecuteNonQuery()
                End Using : tx.Commit()
            End Using
        End Using
    End Sub
End Module
