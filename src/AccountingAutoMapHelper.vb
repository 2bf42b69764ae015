' Creates chart-of-accounts entries and mapping rows for every active finance account of types 0
' to 4 that has no row in AccountingFinanceMap, inside one serializable transaction guarded by an
' application lock. EnsureAutomaticFinanceMaps finds the root asset group. For each unmapped
' account it calls EnsureAutoAccount twice on one shared command: once for a group account chosen
' by type, once for a detail account under that group. It then inserts the map row. Any exception
' or early return disposes the transaction uncommitted, so either all missing maps are created or
' none are.
Imports System.Data.SqlClient

Public Module AccountingAutoMapHelper
    Public Function EnsureAutomaticFinanceMaps(cs As String) As Integer
        Using con As New SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' The app lock is owned by the transaction, so commit or rollback releases it. The
                ' 3000 ms lock timeout and low deadlock priority make a concurrent caller fail
                ' quickly instead of waiting indefinitely.
                Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;" & vbLf &
                                           "DECLARE @lock int;" & vbLf &
                                           "EXEC @lock=sp_getapplock @Resource=N'AccountingAutoFinanceMap',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000;" & vbLf &
                                           "IF @lock<0 RAISERROR(N'تعذر تجهيز الربط التلقائي؛ أعد المحاولة.',16,1);" & vbLf &
                                           "SELECT COUNT(*) FROM sys.tables WHERE object_id IN(OBJECT_ID('dbo.AccountingAccount'),OBJECT_ID('dbo.AccountingFinanceMap'),OBJECT_ID('dbo.FinanceAccount'));", con, tx)
                    ' Returns 0 when any of the three tables is missing. The uncommitted
                    ' transaction is then rolled back on dispose, which also frees the lock.
                    If CInt(cmd.ExecuteScalar()) <> 3 Then Return 0

                    cmd.CommandText = "SELECT AccountID FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) WHERE Code=N'1' AND Category=1 AND ParentID IS NULL AND IsGroup=1 AND IsActive=1"
                    Dim parent = cmd.ExecuteScalar()
                    If parent Is Nothing Then Throw New ApplicationException("حساب الأصول الرئيسي غير متاح للربط التلقائي.")

                    cmd.CommandText = "SELECT f.AccountID,f.AccountType,f.AccountName FROM dbo.FinanceAccount f " &
                        "WHERE f.IsActive=1 AND f.AccountType IN(0,1,2,3,4) " &
                        "AND NOT EXISTS(SELECT 1 FROM dbo.AccountingFinanceMap m WITH(UPDLOCK,HOLDLOCK) " &
                        "WHERE m.FinanceAccountID=f.AccountID) ORDER BY f.AccountID"
                    Dim missing As New DataTable()
                    Using ad As New SqlDataAdapter(cmd) : ad.Fill(missing) : End Using
                    For Each row As DataRow In missing.Rows
                        Dim type As Integer = CInt(row("AccountType"))
                        ' Types 0 and 1 share AUTO-CASH, 2 gives AUTO-BANK, 3 gives AUTO-WALLET
                        ' and 4 gives AUTO-CASH-FX. For example, type 3 passes type>1, fails
                        ' type=2 and type=4, and falls to AUTO-WALLET.
                        Dim orgCode = If(type > 1, If(type = 2, "AUTO-BANK", If(type = 4, "AUTO-CASH-FX", "AUTO-WALLET")), "AUTO-CASH")
                        Dim orgName = If(type > 1, If(type = 2, "الحسابات البنكية", If(type = 4, "النقدية بالعملات الأجنبية", "المحافظ الإلكترونية")), "النقدية بالصندوق والخزن والأدراج")
                        Dim orgID = EnsureAutoAccount(cmd, orgCode, orgName, CInt(parent), True)
                        Dim detailName = Convert.ToString(row("AccountName")).Trim()
                        ' A blank name aborts the whole run and rolls back the maps created in
                        ' earlier iterations.
                        If detailName.Length = 0 Then Throw New ApplicationException("يوجد حساب مالي بدون اسم؛ راجع الحساب رقم " & row("AccountID").ToString())
                        Dim detailID = EnsureAutoAccount(cmd, "AUTO-F-" & CInt(row("AccountID")).ToString(), detailName, orgID, False)
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@finance", CInt(row("AccountID")))
                        cmd.Parameters.AddWithValue("@account", detailID)
                        cmd.CommandText = "INSERT dbo.AccountingFinanceMap(FinanceAccountID,AccountID) VALUES(@finance,@account)"
                        cmd.ExecuteNonQuery()
                    Next
                    tx.Commit()
                    Return missing.Rows.Count
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Returns the AccountID for code, reusing an existing row or inserting a new one. Its
    ''' parameters stay on cmd, so the caller must clear them before binding its own.
    ''' </summary>
    Private Function EnsureAutoAccount(cmd As SqlCommand, code As String, name As String, parent As Integer, isGroup As Boolean) As Integer
        cmd.Parameters.Clear()
        cmd.Parameters.AddWithValue("@code", code)
        cmd.Parameters.AddWithValue("@name", name)
        cmd.Parameters.AddWithValue("@parent", parent)
        cmd.Parameters.AddWithValue("@group", isGroup)
        cmd.CommandText = "SELECT AccountID,ParentID,Category,IsGroup,IsActive,Name FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) WHERE Code=@code"
        Using r = cmd.ExecuteReader()
            If r.Read() Then
                ' An existing row is reused only if it matches exactly on parent, category 1,
                ' group flag, active state and name. Any difference throws instead of reusing or
                ' altering an account set up another way.
                If IsDBNull(r("ParentID")) OrElse CInt(r("ParentID")) <> parent OrElse CInt(r("Category")) <> 1 OrElse CBool(r("IsGroup")) <> isGroup OrElse Not CBool(r("IsActive")) OrElse CStr(r("Name")) <> name Then Throw New ApplicationException("كود الربط التلقائي مستخدم بإعداد مختلف: " & code)
                Return CInt(r("AccountID"))
            End If
        End Using
        ' This runs only after the Using block has closed the reader, which must be closed before
        ' cmd can execute again. Category and IsActive are fixed at 1, and SCOPE_IDENTITY returns
        ' the new AccountID.
        cmd.CommandText = "INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) VALUES(@code,@name,@parent,1,@group,1); SELECT CAST(SCOPE_IDENTITY() AS int)"
        Return CInt(cmd.ExecuteScalar())
    End Function
End Module
