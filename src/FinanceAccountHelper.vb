' Manages the dbo.FinanceAccount table of safes, POS points, banks and e-wallets on SQL Server. It
' creates the table and its seed rows on demand, reads accounts into DataTables for grids and
' combo boxes, saves and deletes rows, and picks a default e-wallet for a payment method. Nearly
' every public method first calls EnsureFinanceAccountSchema, which runs the setup script until it
' succeeds once for a connection string and then relies on SchemaReadyCache. Before a deactivation
' or a delete, a blocking-reason check probes other tables for references to the account ID and
' returns the first match as text. Each call opens its own connection, and no writes here share a
' transaction.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Module FinanceAccountHelper

    ''' <summary>
    ''' The setup script runs only when SchemaReadyCache has no ready mark for this connection
    ''' string. A cached hit returns True without touching the database. A failed run leaves the
    ''' mark unset, so the next call tries again.
    ''' </summary>
    Public Function EnsureFinanceAccountSchema(connectionString As String) As Boolean
        If SchemaReadyCache.IsSchemaReady("FinanceAccount", connectionString) Then Return True
        Dim ok = EnsureFinanceAccountSchemaCore(connectionString)
        If ok Then SchemaReadyCache.MarkSchemaReady("FinanceAccount", connectionString)
        Return ok
    End Function

    ''' <summary>
    ''' A blank connection string returns False without any database call. Every statement in the
    ''' script checks for existence first, so it can be rerun. An existing table keeps its rows, and
    ''' only missing seed accounts or the missing OwnerWarehouseID column are added.
    ''' </summary>
    Private Function EnsureFinanceAccountSchemaCore(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then Return False

        ' Seed rows are keyed by AccountType, not by code. If any row of type 2 already exists,
        ' even one with a different code, no BANK-001 row is inserted. OwnerWarehouseID is added
        ' by an ALTER after the CREATE, so a table created here also gets the column in the same
        ' batch.
        Dim ensureSql As String = "IF OBJECT_ID(N'dbo.FinanceAccount', N'U') IS NULL" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    CREATE TABLE dbo.FinanceAccount" & vbCrLf &
            "    (" & vbCrLf &
            "        AccountID INT IDENTITY(1,1) NOT NULL PRIMARY KEY," & vbCrLf &
            "        AccountType INT NOT NULL," & vbCrLf &
            "        AccountCode NVARCHAR(50) NULL," & vbCrLf &
            "        AccountName NVARCHAR(150) NOT NULL," & vbCrLf &
            "        CurrentBalance DECIMAL(18,4) NOT NULL CONSTRAINT DF_FinanceAccount_CurrentBalance DEFAULT(0)," & vbCrLf &
            "        IsActive BIT NOT NULL CONSTRAINT DF_FinanceAccount_IsActive DEFAULT(1)," & vbCrLf &
            "        Notes NVARCHAR(500) NULL," & vbCrLf &
            "        CreatedAt DATETIME NOT NULL CONSTRAINT DF_FinanceAccount_CreatedAt DEFAULT(GETDATE())" & vbCrLf &
            "    );" & vbCrLf &
            "END;" & vbCrLf &
            vbCrLf &
            "IF NOT EXISTS (SELECT 1 FROM dbo.FinanceAccount WHERE AccountType = 0)" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    INSERT INTO dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)" & vbCrLf &
            "    VALUES (0, N'SAFE-001', N'الخزنة الرئيسية', 0, 1, N'تم إنشاؤها تلقائياً');" & vbCrLf &
            "END;" & vbCrLf &
            vbCrLf &
            "IF NOT EXISTS (SELECT 1 FROM dbo.FinanceAccount WHERE AccountType = 1)" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    INSERT INTO dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)" & vbCrLf &
            "    VALUES (1, N'POS-001', N'نقطة البيع الرئيسية', 0, 1, N'تم إنشاؤها تلقائياً');" & vbCrLf &
            "END;" & vbCrLf &
            vbCrLf &
            "IF NOT EXISTS (SELECT 1 FROM dbo.FinanceAccount WHERE AccountType = 2)" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    INSERT INTO dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)" & vbCrLf &
            "    VALUES (2, N'BANK-001', N'البنك الرئيسي', 0, 1, N'تم إنشاؤها تلقائياً');" & vbCrLf &
            "END;" & vbCrLf &
            vbCrLf &
            "IF NOT EXISTS (SELECT 1 FROM dbo.FinanceAccount WHERE AccountType = 3)" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    INSERT INTO dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)" & vbCrLf &
            "    VALUES (3, N'WALLET-001', N'المحفظة الرئيسية', 0, 1, N'تم إنشاؤها تلقائياً');" & vbCrLf &
            "END;" & vbCrLf &
            vbCrLf &
            "-- Branch replication (plan 15, R7): which branch (external warehouse) owns this account." & vbCrLf &
            "-- NULL / 0 = this server itself (HQ or a stand-alone pharmacy)." & vbCrLf &
            "IF COL_LENGTH('dbo.FinanceAccount', 'OwnerWarehouseID') IS NULL" & vbCrLf &
            "    ALTER TABLE dbo.FinanceAccount ADD OwnerWarehouseID INT NULL;"

        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()

                Using cmd As New SqlCommand(ensureSql, cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' The message box appears only while a Windows Forms message loop is running. Callers
            ' without a UI just get False.
            If Application.MessageLoop Then MessageBox.Show("تعذر تجهيز جدول الخزن ونقاط البيع والبنوك." & vbCrLf & ex.Message, "الحسابات المالية", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns 0 for a non-positive ID, a missing row or a NULL owner. The outer ISNULL around the
    ''' scalar subquery turns both the no-row case and a NULL column into 0.
    ''' </summary>
    Public Function GetFinanceAccountOwner(connectionString As String, accountId As Integer) As Integer
        If accountId <= 0 Then Return 0
        EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT ISNULL((SELECT OwnerWarehouseID FROM dbo.FinanceAccount WHERE AccountID=@ID), 0)", cn)
                cmd.Parameters.AddWithValue("@ID", accountId)
                Return Convert.ToInt32(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Sub SetFinanceAccountOwner(connectionString As String, accountId As Integer, ownerWarehouseId As Integer)
        If accountId <= 0 Then Return
        EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            ' An AccountID that matches no row updates nothing and raises no error.
            Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET OwnerWarehouseID=@Owner WHERE AccountID=@ID", cn)
                ' Owner IDs of 0 or below are stored as NULL, which GetFinanceAccountOwner reads
                ' back as 0, so both cases look the same to readers.
                cmd.Parameters.AddWithValue("@Owner", If(ownerWarehouseId > 0, CType(ownerWarehouseId, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@ID", accountId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The columns are declared before the connection-string check. Callers therefore always get
    ''' the same shape, and the table is simply empty when the connection string is blank.
    ''' </summary>
    Public Function GetFinanceAccountsTable(connectionString As String, accountType As FinanceAccountType) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("AccountID", GetType(Integer))
        dt.Columns.Add("AccountCode", GetType(String))
        dt.Columns.Add("AccountName", GetType(String))
        dt.Columns.Add("CurrentBalance", GetType(Decimal))
        dt.Columns.Add("IsActive", GetType(Boolean))
        dt.Columns.Add("Notes", GetType(String))

        If String.IsNullOrWhiteSpace(connectionString) Then Return dt
        EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("
SELECT AccountID,
       ISNULL(AccountCode, '') AS AccountCode,
       ISNULL(AccountName, '') AS AccountName,
       ISNULL(CurrentBalance, 0) AS CurrentBalance,
       ISNULL(IsActive, 1) AS IsActive,
       ISNULL(Notes, '') AS Notes
FROM dbo.FinanceAccount
WHERE AccountType=@AccountType
ORDER BY AccountName, AccountID", cn)
                ' The enum is sent as its integer value, which must match the AccountType numbers
                ' stored in the table.
                cmd.Parameters.AddWithValue("@AccountType", CInt(accountType))
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using

        ' Only POS points have their stored CurrentBalance replaced, with a value
        ' FinanceMovementHelper computes from the account's ID and code. Every other type, and a
        ' POS point when the helper returns an empty key, keeps the stored column value.
        Dim movementTypeKey = FinanceMovementHelper.GetFinanceMovementTypeKeyByAccountType(CInt(accountType))
        If movementTypeKey <> "" AndAlso accountType = FinanceAccountType.PosPoint Then
            For Each row As DataRow In dt.Rows
                Dim accountId As Integer = 0
                ' If TryParse fails, accountId stays 0, and the next line then passes Nothing
                ' instead of an ID.
                Integer.TryParse(row("AccountID").ToString(), accountId)
                Dim accountCode = If(row("AccountCode"), "").ToString().Trim()
                row("CurrentBalance") = FinanceMovementHelper.GetFinanceMovementBalanceValue(connectionString, movementTypeKey, If(accountId > 0, New Integer?(accountId), Nothing), accountCode)
            Next
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Builds combo rows whose DisplayText is the type label, " - ", and the trimmed name, ordered
    ''' by type, name and ID. Inactive accounts and the three reserved SYS- codes are left out.
    ''' </summary>
    Public Function GetFinanceAccountsForCombo(connectionString As String, ParamArray accountTypes As FinanceAccountType()) As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("AccountID", GetType(Integer))
        dt.Columns.Add("DisplayText", GetType(String))
        dt.Columns.Add("AccountName", GetType(String))
        dt.Columns.Add("AccountType", GetType(Integer))

        If String.IsNullOrWhiteSpace(connectionString) Then Return dt
        EnsureFinanceAccountSchema(connectionString)

        ' Calling with no types, or with Nothing, lists all four kinds of account.
        If accountTypes Is Nothing OrElse accountTypes.Length = 0 Then
            accountTypes = {FinanceAccountType.Safe, FinanceAccountType.PosPoint, FinanceAccountType.Bank, FinanceAccountType.EWallet}
        End If
        ' Each enum becomes its integer text, so types with values 1 and 3 give "1,3", which is
        ' placed inside the IN list. Only integer values reach the SQL text.
        Dim typeList = String.Join(",", Array.ConvertAll(accountTypes, Function(t) CInt(t).ToString()))

        Dim sql As String = "SELECT AccountID,
        ISNULL(AccountName, '') AS AccountName,
        AccountType,
        CASE AccountType
            WHEN 0 THEN N'خزنة'
            WHEN 1 THEN N'نقطة بيع'
            WHEN 2 THEN N'بنك'
            WHEN 3 THEN N'محفظة'
            ELSE N'حساب'
        END AS AccountTypeName
 FROM dbo.FinanceAccount
 WHERE ISNULL(IsActive,1)=1 AND ISNULL(AccountCode,N'') NOT IN (N'SYS-CASH-TRANSIT', N'SYS-BRANCH-TRANSIT', N'SYS-BRANCH-CURRENT')
   AND AccountType IN (" & typeList & ")
 ORDER BY AccountType, AccountName, AccountID"

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand(sql, cn)
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    Do While dr.Read()
                        Dim row As DataRow = dt.NewRow()
                        row("AccountID") = dr.GetInt32(0)
                        ' The query already turns a NULL name into '', so this branch only guards
                        ' the reader. The name is trimmed here, before DisplayText is built from
                        ' it.
                        row("AccountName") = If(dr.IsDBNull(1), "", dr.GetString(1).Trim())
                        row("AccountType") = dr.GetInt32(2)
                        ' Column 3 is never NULL because the CASE has an ELSE label, so GetString
                        ' can be called on it directly.
                        row("DisplayText") = dr.GetString(3).Trim() & " - " & row("AccountName").ToString()
                        dt.Rows.Add(row)
                    Loop
                End Using
            End Using
        End Using

        Return dt
    End Function

    ''' <summary>
    ''' Returns the given accountId after an update, or the new identity after an insert when
    ''' accountId is 0 or below. An update never changes AccountType. Code and notes are trimmed,
    ''' cut to 50 and 500 characters, and stored as NULL when blank. The name is only trimmed.
    ''' </summary>
    Public Function SaveFinanceAccount(connectionString As String, accountId As Integer, accountType As FinanceAccountType, accountCode As String, accountName As String, currentBalance As Decimal, isActive As Boolean, notes As String, Optional allowBalanceUpdate As Boolean = True) As Integer
        ' accountCode must not be Nothing, because Trim is called on it before any other check.
        If String.Equals(accountCode.Trim(), "SYS-CASH-TRANSIT", StringComparison.OrdinalIgnoreCase) Then
            Throw New ApplicationException("Reserved system account code.")
        End If
        If BranchCashTransferHelper.IsBranchSystemAccountCode(accountCode) Then
            Throw New ApplicationException("ده حساب نظام لتحويل النقدية بين الفروع، ومبيتعدلش يدوي.")
        End If
        EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            If accountId > 0 Then
                ' An existing account goes through CashTransitHelper's check on the open
                ' connection, with no transaction, before anything is written.
                CashTransitHelper.RejectManualTransitAccount(cn, Nothing, accountId)

                ' Deactivating is refused with the first blocking reason, the same check a delete
                ' uses. Editing or reactivating an account that still has references is allowed.
                If Not isActive Then
                    CashTransitHelper.RejectManualTransitAccount(cn, Nothing, accountId)
                    Dim blockingReasonOnDeactivate = GetFinanceAccountBlockingReason(cn, accountId)
                    If blockingReasonOnDeactivate <> "" Then
                        Throw New ApplicationException("لا يمكن إلغاء تنشيط الحساب لأن " & blockingReasonOnDeactivate & ".")
                    End If
                End If
                Dim sqlUpdate As String
                ' With allowBalanceUpdate False, currentBalance is ignored on update because
                ' neither the SET list nor the parameters include it. An insert still uses it.
                If allowBalanceUpdate Then
                    sqlUpdate = "UPDATE dbo.FinanceAccount
SET AccountCode=@AccountCode,
    AccountName=@AccountName,
    CurrentBalance=@CurrentBalance,
    IsActive=@IsActive,
    Notes=@Notes
WHERE AccountID=@AccountID"
                Else
                    ' في حالة منع تعديل الرصيد، لا يتم تحديث CurrentBalance على الإطلاق.
                    sqlUpdate = "UPDATE dbo.FinanceAccount
SET AccountCode=@AccountCode,
    AccountName=@AccountName,
    IsActive=@IsActive,
    Notes=@Notes
WHERE AccountID=@AccountID"
                End If
                Using cmd As New SqlCommand(sqlUpdate, cn)
                    cmd.Parameters.AddWithValue("@AccountID", accountId)
                    cmd.Parameters.AddWithValue("@AccountCode", DbValueOrText(accountCode, 50))
                    cmd.Parameters.AddWithValue("@AccountName", accountName.Trim())
                    If allowBalanceUpdate Then
                        cmd.Parameters.AddWithValue("@CurrentBalance", currentBalance)
                    End If
                    cmd.Parameters.AddWithValue("@IsActive", If(isActive, 1, 0))
                    cmd.Parameters.AddWithValue("@Notes", DbValueOrText(notes, 500))
                    cmd.ExecuteNonQuery()
                End Using

                Return accountId
            End If

            ' The INSERT and SCOPE_IDENTITY run in one batch on one command, so the returned ID
            ' belongs to this insert.
            Using cmd As New SqlCommand("
INSERT INTO dbo.FinanceAccount(AccountType, AccountCode, AccountName, CurrentBalance, IsActive, Notes)
VALUES(@AccountType, @AccountCode, @AccountName, @CurrentBalance, @IsActive, @Notes);
SELECT CAST(SCOPE_IDENTITY() AS INT);", cn)
                cmd.Parameters.AddWithValue("@AccountType", CInt(accountType))
                cmd.Parameters.AddWithValue("@AccountCode", DbValueOrText(accountCode, 50))
                cmd.Parameters.AddWithValue("@AccountName", accountName.Trim())
                cmd.Parameters.AddWithValue("@CurrentBalance", currentBalance)
                cmd.Parameters.AddWithValue("@IsActive", If(isActive, 1, 0))
                cmd.Parameters.AddWithValue("@Notes", DbValueOrText(notes, 500))
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deletes only when no reference is found. The check and the DELETE share one connection but
    ''' not a transaction. This path does not ensure the movement, shift or employee schemas. A
    ''' table that does not exist counts as having no reference.
    ''' </summary>
    Public Sub DeleteFinanceAccount(connectionString As String, accountId As Integer)
        EnsureFinanceAccountSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim blockingReason = GetFinanceAccountBlockingReason(cn, accountId)
            If blockingReason <> "" Then
                Throw New ApplicationException("لا يمكن حذف الحساب لأن " & blockingReason & ".")
            End If
            Using cmd As New SqlCommand("DELETE FROM dbo.FinanceAccount WHERE AccountID=@AccountID", cn)
                cmd.Parameters.AddWithValue("@AccountID", accountId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns "" for a non-positive ID, a blank connection string, a missing row or a NULL name.
    ''' Otherwise it returns the trimmed name.
    ''' </summary>
    Public Function GetFinanceAccountName(connectionString As String, accountId As Integer) As String
        If accountId <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return ""

        EnsureFinanceAccountSchema(connectionString)
        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand("SELECT TOP 1 ISNULL(AccountName, '') FROM dbo.FinanceAccount WHERE AccountID=@AccountID", cn)
                cmd.Parameters.AddWithValue("@AccountID", accountId)
                Dim result As Object = cmd.ExecuteScalar()
                If result Is Nothing OrElse result Is DBNull.Value Then Return ""
                Return result.ToString().Trim()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Only payment method codes 6 and 7 select a wallet, and any other code returns Nothing. It
    ''' also returns Nothing when no active e-wallet account exists.
    ''' </summary>
    Public Function GetPreferredEWalletAccountForPayment(connectionString As String, paymentMethodCode As Integer) As FinanceAccountSelectionInfo
        If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
        If paymentMethodCode <> 6 AndAlso paymentMethodCode <> 7 Then Return Nothing

        EnsureFinanceAccountSchema(connectionString)

        Dim searchBoostExpr As String
        ' For code 6, an account whose code or name matches the INSTA patterns ranks 0 and every
        ' other account ranks 100. A match therefore wins, and otherwise the lowest AccountID
        ' does.
        If paymentMethodCode = 6 Then
            searchBoostExpr = "CASE
    WHEN UPPER(ISNULL(AccountCode, N'')) LIKE N'%INSTA%' THEN 0
    WHEN UPPER(ISNULL(AccountName, N'')) LIKE N'%INSTA%' THEN 0
    WHEN ISNULL(AccountName, N'') LIKE N'%انستا%' THEN 0
    ELSE 100
 END"
        Else
            ' For code 7, wallet matches rank 0, INSTA matches 20 and everything else 10. For
            ' example, with ID 5 named INSTA and an unmatched ID 8, ID 8 (rank 10) beats ID 5
            ' (rank 20). Adding ID 9 coded WALLET-002 makes ID 9 win with rank 0.
            searchBoostExpr = "CASE
    WHEN UPPER(ISNULL(AccountCode, N'')) LIKE N'%WALLET%' THEN 0
    WHEN ISNULL(AccountName, N'') LIKE N'%المحفظة%' THEN 0
    WHEN ISNULL(AccountName, N'') LIKE N'%محفظة%' THEN 0
    WHEN UPPER(ISNULL(AccountCode, N'')) LIKE N'%INSTA%' THEN 20
    WHEN ISNULL(AccountName, N'') LIKE N'%انستا%' THEN 20
    ELSE 10
 END"
        End If

        ' The ORDER BY expression is one of the two fixed texts chosen above. Equal ranks fall
        ' back to the lowest AccountID.
        Dim sql As String = "SELECT TOP 1 AccountID,
        ISNULL(AccountCode, N'') AS AccountCode,
        ISNULL(AccountName, N'') AS AccountName
 FROM dbo.FinanceAccount
 WHERE AccountType=@AccountType
   AND ISNULL(IsActive,1)=1
 ORDER BY " & searchBoostExpr & ", AccountID"

        Using cn As New SqlConnection(connectionString)
            cn.Open()

            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@AccountType", CInt(FinanceAccountType.EWallet))

                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.Read() Then
                        ' AccountType is set from the enum rather than read from the row, since
                        ' the WHERE clause already restricts results to e-wallets.
                        Return New FinanceAccountSelectionInfo With {
                            .AccountID = If(dr.IsDBNull(0), 0, Convert.ToInt32(dr.GetValue(0))),
                            .AccountType = CInt(FinanceAccountType.EWallet),
                            .AccountCode = If(dr.IsDBNull(1), "", dr.GetString(1).Trim()),
                            .AccountName = If(dr.IsDBNull(2), "", dr.GetString(2).Trim())
                        }
                    End If
                End Using
            End Using
        End Using

        Return Nothing
    End Function

    ''' <summary>
    ''' Concatenating with "" turns Nothing into "", so both null and blank input become DBNull.
    ''' Longer text is cut, so a 60-character code is stored as its first 50 characters.
    ''' </summary>
    Private Function DbValueOrText(value As String, maxLength As Integer) As Object
        Dim text As String = (value & "").Trim()
        If text = "" Then Return DBNull.Value
        If text.Length > maxLength Then
            text = text.Substring(0, maxLength)
        End If
        Return text
    End Function

    ''' <summary>
    ''' The public entry point first ensures the finance account, movement, POS shift and employee
    ''' schemas. It then runs the same checks as the private overload on a fresh connection. It
    ''' returns "" for a blank connection string, a non-positive ID or no reference.
    ''' </summary>
    Public Function GetFinanceAccountBlockingReason(connectionString As String, accountId As Integer) As String
        If String.IsNullOrWhiteSpace(connectionString) OrElse accountId <= 0 Then Return ""
        EnsureFinanceAccountSchema(connectionString)
        FinanceMovementHelper.EnsureFinanceMovementSchema(connectionString)
        PosShiftHelper.EnsurePosShiftSchema(connectionString)
        EmployeeHelper.EnsureEmployeeSchema(connectionString)

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Return GetFinanceAccountBlockingReason(cn, accountId)
        End Using
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and stop at the first hit. The message therefore names one
    ''' kind of reference, and "" means none was found.
    ''' </summary>
    Private Function GetFinanceAccountBlockingReason(cn As SqlConnection, accountId As Integer) As String
        If cn Is Nothing OrElse accountId <= 0 Then Return ""
        ' A movement references the account on either side, so both FromEntityID and ToEntityID
        ' are tested.
        If TableHasAccountReference(cn, accountId, "dbo.FinanceMovement", "(ISNULL(FromEntityID,0)=@AccountID OR ISNULL(ToEntityID,0)=@AccountID)") Then
            Return "له حركات مالية مسجلة"
        End If
        If TableHasAccountReference(cn, accountId, "dbo.InvoiceInfo", "ISNULL(FinanceAccountID,0)=@AccountID") Then
            Return "مرتبط بفواتير بيع"
        End If
        If TableHasAccountReference(cn, accountId, "dbo.Invoice_Payment", "ISNULL(FinanceAccountID,0)=@AccountID") Then
            Return "مرتبط بمدفوعات بيع"
        End If
        If TableHasAccountReference(cn, accountId, "dbo.SalesReturn", "ISNULL(FinanceAccountID,0)=@AccountID") Then
            Return "مرتبط بمرتجعات بيع"
        End If
        If TableHasAccountReference(cn, accountId, "dbo.PurchaseReturn", "ISNULL(FinanceAccountID,0)=@AccountID") Then
            Return "مرتبط بمرتجعات شراء"
        End If
        ' A POS shift blocks the account both as its cash point and as the destination of its
        ' transfer, and each case gets its own message.
        If TableHasAccountReference(cn, accountId, "dbo.PosShift", "ISNULL(CashPointID,0)=@AccountID") Then
            Return "مرتبط بشيفتات نقاط البيع"
        End If
        If TableHasAccountReference(cn, accountId, "dbo.PosShift", "ISNULL(DestinationAccountID,0)=@AccountID") Then
            Return "مرتبط بتحويلات الشيفت"
        End If
        If PosPointAssignedToEmployees(cn, accountId) Then
            Return "مربوط بصلاحيات موظفين"
        End If
        Return ""
    End Function

    Private Function TableHasAccountReference(cn As SqlConnection, accountId As Integer, tableName As String, whereClause As String) As Boolean
        If cn Is Nothing OrElse String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(whereClause) Then Return False
        Dim sql As String = "IF OBJECT_ID(N'" & tableName & "', N'U') IS NULL" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    SELECT 0;" & vbCrLf &
            "END" & vbCrLf &
            "ELSE" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    IF EXISTS (SELECT TOP 1 1 FROM " & tableName & " WHERE " & whereClause & ")" & vbCrLf &
            "        SELECT 1;" & vbCrLf &
            "    ELSE" & vbCrLf &
            "        SELECT 0;" & vbCrLf &
            "END"
        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@AccountID", accountId)
            ' A Nothing scalar is read as 0, meaning no reference.
            Return Convert.ToInt32(If(cmd.ExecuteScalar(), 0)) > 0
        End Using
    End Function

    ''' <summary>
    ''' AllowedPosPointIds holds a comma-separated list of IDs. Spaces are removed, doubled commas
    ''' collapsed, and the whole string wrapped in commas so only whole IDs match. For ID 5, "12, 5"
    ''' becomes ",12,5," and matches "%,5,%", while ",15," does not. Deleted employees are ignored,
    ''' and a missing table or column counts as no assignment.
    ''' </summary>
    Private Function PosPointAssignedToEmployees(cn As SqlConnection, accountId As Integer) As Boolean
        If cn Is Nothing OrElse accountId <= 0 Then Return False
        Dim sql As String = "IF OBJECT_ID(N'dbo.Employee', N'U') IS NULL" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    SELECT 0;" & vbCrLf &
            "END" & vbCrLf &
            "ELSE" & vbCrLf &
            "BEGIN" & vbCrLf &
            "    IF COL_LENGTH('dbo.Employee', 'AllowedPosPointIds') IS NULL" & vbCrLf &
            "        SELECT 0;" & vbCrLf &
            "    ELSE IF EXISTS (" & vbCrLf &
            "        SELECT TOP 1 1" & vbCrLf &
            "        FROM dbo.Employee" & vbCrLf &
            "        WHERE ISNULL(IsDeleted,0)=0" & vbCrLf &
            "          AND N',' + REPLACE(REPLACE(LTRIM(RTRIM(ISNULL(AllowedPosPointIds,N''))), N' ', N''), N',,', N',') + N','" & vbCrLf &
            "              LIKE N'%,' + CAST(@AccountID AS NVARCHAR(20)) + N',%'" & vbCrLf &
            "    )" & vbCrLf &
            "        SELECT 1;" & vbCrLf &
            "    ELSE" & vbCrLf &
            "        SELECT 0;" & vbCrLf &
            "END"
        Using cmd As New SqlCommand(sql, cn)
            cmd.Parameters.AddWithValue("@AccountID", accountId)
            Return Convert.ToInt32(If(cmd.ExecuteScalar(), 0)) > 0
        End Using
    End Function

End Module
