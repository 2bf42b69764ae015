' Holds cash receipts in an intermediate "in transit" finance account until a reviewer accepts
' them, and settles closed-shift cash differences. EnsureCashTransitSchema builds the policy,
' audit, transit and settlement tables on demand, and several entry points call it first. When the
' single policy row has HoldReceipts on, RouteCashReceipt runs inside the caller's transaction: it
' records a PENDING CashTransit row and repoints the shift or movement destination at the transit
' account. ResolveCashTransit later moves that amount out of transit to the original destination,
' or back to the source, through a new finance movement, and marks the row APPROVED or RETURNED.
' SettleCashDifference posts a two-line journal once per shift between the holding account and
' either an employee's customer account or a shortage/surplus account.
Imports System.Data.SqlClient

Public Module CashTransitHelper
    ''' <summary>
    ''' Account code used to find or create the transit account, and to block any manual use of that
    ''' account.
    ''' </summary>
    Public Const TransitCode As String = "SYS-CASH-TRANSIT"
    ''' <summary>
    ''' Written as the source name on resolution movements; GetTransitAccount inserts the same text
    ''' as a literal.
    ''' </summary>
    Public Const TransitAccountName As String = "نقدية قيد التسليم — الحساب الوسيط"

    ''' <summary>
    ''' Idempotent: each object is created only if missing, so repeated calls are cheap no-ops. It
    ''' throws before touching SQL if the finance account schema cannot be prepared.
    ''' </summary>
    Public Sub EnsureCashTransitSchema(cs As String)
        If Not FinanceAccountHelper.EnsureFinanceAccountSchema(cs) Then Throw New ApplicationException("تعذر تجهيز الحساب الوسيط.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction()
                ' The exclusive app lock is owned by the transaction, so concurrent callers queue
                ' for up to 10 seconds and the lock is released at commit or rollback. A negative
                ' return (timeout or deadlock) aborts the batch. CHECK(ID=1) keeps the policy at
                ' one row, seeded with hold off and Revision 1. The (SourceKind,SourceID) key lets
                ' each shift or movement be routed only once.
                Using cmd As New SqlCommand("DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'CashTransit.Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=10000; IF @r<0 THROW 50001,'Cash transit schema busy',1;
IF OBJECT_ID('dbo.CashReviewPolicy','U') IS NULL BEGIN
 CREATE TABLE dbo.CashReviewPolicy(ID int PRIMARY KEY CHECK(ID=1),HoldReceipts bit NOT NULL,Revision int NOT NULL,ChangedBy nvarchar(50) NULL,ChangedAt datetime NULL);
 INSERT dbo.CashReviewPolicy(ID,HoldReceipts,Revision,ChangedBy,ChangedAt) VALUES(1,0,1,NULL,NULL); END;
IF OBJECT_ID('dbo.CashReviewPolicyAudit','U') IS NULL CREATE TABLE dbo.CashReviewPolicyAudit(ID bigint IDENTITY PRIMARY KEY,HoldReceipts bit NOT NULL,Revision int NOT NULL,ChangedBy nvarchar(50) NOT NULL,Reason nvarchar(500) NOT NULL,ChangedAt datetime NOT NULL DEFAULT GETDATE());
IF OBJECT_ID('dbo.CashTransit','U') IS NULL CREATE TABLE dbo.CashTransit(
 SourceKind varchar(10) NOT NULL,SourceID int NOT NULL,SourceAccountID int NOT NULL,DestinationAccountID int NOT NULL,TransitAccountID int NOT NULL,
 Amount decimal(18,4) NOT NULL CHECK(Amount>0),PolicyRevision int NOT NULL,State varchar(15) NOT NULL DEFAULT 'PENDING',
 CreatedBy nvarchar(50) NOT NULL,CreatedAt datetime NOT NULL DEFAULT GETDATE(),ResolvedBy nvarchar(50) NULL,ResolvedAt datetime NULL,ResolutionNote nvarchar(500) NULL,ResolutionMovementID int NULL,
 PRIMARY KEY(SourceKind,SourceID),CHECK(SourceKind IN('MOVEMENT','SHIFT')),CHECK(State IN('PENDING','APPROVED','RETURNED')));
IF OBJECT_ID('dbo.CashDifferenceSettlement','U') IS NULL CREATE TABLE dbo.CashDifferenceSettlement(
 ShiftID int PRIMARY KEY,Difference decimal(18,4) NOT NULL,EmployeeID int NULL,CustomerID int NULL,JournalID int NOT NULL,
 Reason nvarchar(500) NOT NULL,CreatedBy nvarchar(50) NOT NULL,CreatedAt datetime NOT NULL DEFAULT GETDATE());
-- ViaHolding=1: settled out of «فروق تسليم الشيفتات تحت التسوية» (the shift posting carries the drawer side).
-- Older rows (0) were settled straight from the drawer, so their shift posting must not repeat the difference.
IF COL_LENGTH('dbo.CashDifferenceSettlement','ViaHolding') IS NULL ALTER TABLE dbo.CashDifferenceSettlement ADD ViaHolding bit NOT NULL CONSTRAINT DF_CashDifferenceSettlement_ViaHolding DEFAULT(0);", cn, tx)
                    cmd.ExecuteNonQuery()
                End Using
                ' Committing releases the app lock along with the schema changes.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Callers should keep the returned Revision and pass it back to SaveCashReviewPolicy for the
    ''' concurrency check.
    ''' </summary>
    Public Function ReadCashReviewPolicy(cs As String) As DataTable
        EnsureCashTransitSchema(cs)
        Return ReadAccountingTable(cs, "SELECT HoldReceipts,Revision FROM dbo.CashReviewPolicy WHERE ID=1")
    End Function

    ''' <summary>
    ''' Requires exactly one active registration row, so both a missing user and duplicate rows are
    ''' rejected. Policy changes need the Admin user type (case-insensitive). Other reviews need
    ''' both the cash review and finance accounts screen keys.
    ''' </summary>
    Public Sub RequireCashReviewer(cs As String, user As String, Optional adminOnly As Boolean = False)
        Dim users = ReadAccountingTable(cs, "SELECT UserType FROM dbo.Registration WHERE UserID=@u AND Active=N'Yes'", New SqlParameter("@u", user))
        If users.Rows.Count <> 1 Then Throw New ApplicationException("يلزم مستخدم نشط مسجل الدخول.")
        Dim userType = Convert.ToString(users.Rows(0)(0)).Trim
        If adminOnly Then
            If Not userType.Equals("Admin", StringComparison.OrdinalIgnoreCase) Then Throw New ApplicationException("تغيير سياسة النقدية متاح للأدمن فقط.")
        Else
            Dim screens = EmployeeHelper.GetCurrentUserAllowedScreenKeys(cs, user, userType)
            If Not screens.Contains("cash_movement_review") OrElse Not screens.Contains("finance_accounts") Then
                Throw New ApplicationException("تحتاج صلاحية مراجعة النقدية والحسابات المالية.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Optimistic concurrency on Revision. Example: the screen read Revision 3, the update sets 4
    ''' and the audit row records 4. If another user has already moved it to 4, no row matches and
    ''' the THROW rolls everything back, so no audit row is written.
    ''' </summary>
    Public Sub SaveCashReviewPolicy(cs As String, hold As Boolean, revision As Integer,
                                    user As String, reason As String)
        RequireCashReviewer(cs, user, True)
        ' Length is checked before trimming, so surrounding spaces count toward the 500-character
        ' limit.
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Length > 500 Then Throw New ApplicationException("اكتب سبب تغيير الإعداد (حتى 500 حرف).")
        EnsureCashTransitSchema(cs)
        Using cn As New SqlConnection(cs) : cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("UPDATE dbo.CashReviewPolicy SET HoldReceipts=@h,Revision=Revision+1,ChangedBy=@u,ChangedAt=GETDATE() WHERE ID=1 AND Revision=@v; IF @@ROWCOUNT<>1 THROW 50001,N'تغير الإعداد من مستخدم آخر؛ أعد فتح الشاشة.',1;
INSERT dbo.CashReviewPolicyAudit(HoldReceipts,Revision,ChangedBy,Reason) VALUES(@h,@v+1,@u,@reason);", cn, tx)
                    cmd.Parameters.AddWithValue("@h", hold) : cmd.Parameters.AddWithValue("@v", revision) : cmd.Parameters.AddWithValue("@u", user)
                    cmd.Parameters.AddWithValue("@reason", reason.Trim()) : cmd.ExecuteNonQuery()
                End Using
                ' Turning hold on creates the transit account in the same transaction, so it
                ' exists before the first routed receipt. Turning hold off leaves existing PENDING
                ' rows untouched.
                If hold Then GetTransitAccount(cn, tx)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' UPDLOCK,HOLDLOCK keep the looked-up key range locked until the transaction ends, so two
    ''' concurrent transactions cannot both miss the account and insert a duplicate.
    ''' </summary>
    Private Function GetTransitAccount(cn As SqlConnection, tx As SqlTransaction) As Integer
        Using c As New SqlCommand("SELECT AccountID FROM dbo.FinanceAccount WITH(UPDLOCK,HOLDLOCK) WHERE AccountCode=@code", cn, tx)
            c.Parameters.AddWithValue("@code", TransitCode)
            Dim id = c.ExecuteScalar
            If id IsNot Nothing Then Return CInt(id)
            ' The new account starts active with AccountType 0 and a zero balance. SCOPE_IDENTITY
            ' returns the ID generated by this insert.
            c.CommandText = "INSERT dbo.FinanceAccount(AccountType,AccountCode,AccountName,CurrentBalance,IsActive,Notes) VALUES(0,@code,N'نقدية قيد التسليم — الحساب الوسيط',0,1,N'حساب نظام؛ التسوية من مراجعة النقدية فقط'); SELECT CAST(SCOPE_IDENTITY() AS int);"
            Return CInt(c.ExecuteScalar)
        End Using
    End Function

    ''' <summary>
    ''' Throws when the given account is the system transit account. RouteCashReceipt applies it to
    ''' both sides of a receipt.
    ''' </summary>
    Public Sub RejectManualTransitAccount(cn As SqlConnection, tx As SqlTransaction, accountId As Integer)
        Using c As New SqlCommand("SELECT COUNT(*) FROM dbo.FinanceAccount WHERE AccountID=@id AND AccountCode=@code", cn, tx)
            c.Parameters.AddWithValue("@id", accountId) : c.Parameters.AddWithValue("@code", TransitCode)
            If CInt(c.ExecuteScalar) > 0 Then Throw New ApplicationException("الحساب الوسيط يُدار من مراجعة النقدية؛ لا يمكن استخدامه أو تعديله يدويًا.")
        End Using
    End Sub

    ''' <summary>
    ''' Returns the account the cash should land in: toId unchanged when hold is off, otherwise the
    ''' transit account ID. The shift or movement row with this id must already exist in the
    ''' caller's transaction, because the redirect must update exactly one row. Any exception leaves
    ''' the rollback to the caller.
    ''' </summary>
    Public Function RouteCashReceipt(cn As SqlConnection, tx As SqlTransaction,
                                     kind As String, id As Integer, fromId As Integer,
                                     toId As Integer, amount As Decimal, user As String) As Integer
        ' The comparison is case-sensitive, so "shift" is rejected.
        If kind <> "SHIFT" AndAlso kind <> "MOVEMENT" Then Throw New ApplicationException("نوع مصدر غير صالح.")
        ' Example: 10.50 passes, while 10.005 rounds to 10.00, differs, and is rejected.
        If Decimal.Round(amount, 2) <> amount Then Throw New ApplicationException("مبلغ تحويل النقدية يقبل منزلتين عشريتين فقط.")
        ' Runs before the policy check, so the transit account is refused even when hold is off.
        RejectManualTransitAccount(cn, tx, fromId) : RejectManualTransitAccount(cn, tx, toId)
        ' HOLDLOCK keeps the policy row share-locked until the caller commits. A concurrent policy
        ' update therefore waits, and the stored PolicyRevision matches the policy actually
        ' applied.
        Using cmd As New SqlCommand("SELECT HoldReceipts,Revision FROM dbo.CashReviewPolicy WITH(HOLDLOCK) WHERE ID=1", cn, tx)
            Dim revision As Integer
            Using r = cmd.ExecuteReader
                If Not r.Read Then Throw New ApplicationException("سياسة النقدية غير موجودة.")
                ' Returning here skips the ID and amount checks below when hold is off.
                If Not r.GetBoolean(0) Then Return toId
                revision = r.GetInt32(1)
            End Using
            If fromId <= 0 OrElse toId <= 0 OrElse fromId = toId OrElse amount <= 0 Then Throw New ApplicationException("بيانات تحويل النقدية غير صالحة.")
            cmd.CommandText = "SELECT COUNT(*) FROM dbo.FinanceAccount WITH(UPDLOCK,HOLDLOCK) WHERE AccountID IN(@from,@to) AND IsActive=1"
            cmd.Parameters.AddWithValue("@from", fromId) : cmd.Parameters.AddWithValue("@to", toId)
            ' The IDs are known to differ, so both must exist and be active to reach a count of 2.
            If CInt(cmd.ExecuteScalar) <> 2 Then Throw New ApplicationException("طرف تحويل النقدية غير موجود أو غير نشط.")
            Dim transitId = GetTransitAccount(cn, tx)
            ' Parameters accumulate on the one command, so @from and @to added earlier are reused
            ' by the insert.
            cmd.Parameters.AddWithValue("@transit", transitId) : cmd.Parameters.AddWithValue("@kind", kind)
            cmd.Parameters.AddWithValue("@id", id) : cmd.Parameters.AddWithValue("@amount", amount)
            cmd.Parameters.AddWithValue("@revision", revision) : cmd.Parameters.AddWithValue("@u", user)
            ' A second routing of the same source fails on the primary key.
            cmd.CommandText = "INSERT dbo.CashTransit(SourceKind,SourceID,SourceAccountID,DestinationAccountID,TransitAccountID,Amount,PolicyRevision,CreatedBy) VALUES(@kind,@id,@from,@to,@transit,@amount,@revision,@u);"
            cmd.ExecuteNonQuery()
            ' A shift gets its destination account replaced. A movement gets its whole To side
            ' rewritten as a SAFE entity pointing at the transit account.
            cmd.CommandText = If(kind = "SHIFT",
                "UPDATE p SET DestinationAccountID=f.AccountID,DestinationAccountName=f.AccountName FROM dbo.PosShift p CROSS JOIN dbo.FinanceAccount f WHERE p.ShiftID=@id AND f.AccountID=@transit",
                "UPDATE m SET ToTypeKey='SAFE',ToEntityID=f.AccountID,ToEntityCode=f.AccountCode,ToEntityName=f.AccountName FROM dbo.FinanceMovement m CROSS JOIN dbo.FinanceAccount f WHERE m.MovementID=@id AND f.AccountID=@transit")
            If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("تعذر ربط الحركة بالحساب الوسيط.")
            Return transitId
        End Using
    End Function
    ''' <summary>
    ''' expectedDifference is the amount the reviewer saw, so a shift whose difference changed
    ''' meanwhile is rejected instead of being settled at a different value. Returns the journal ID.
    ''' </summary>
    Public Function SettleCashDifference(cs As String, shiftId As Integer, employeeId As Integer?,
                                         expectedDifference As Decimal, user As String,
                                         reason As String) As Integer
        RequireCashReviewer(cs, user, False)
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Length > 500 Then Throw New ApplicationException("اكتب سبب التسوية حتى 500 حرف.")
        ' Every dependent schema is prepared before this method opens its own serializable
        ' transaction.
        EnsureCashTransitSchema(cs) : EnsureJournalSchema(cs) : EnsureAccountingTransferSchema(cs) : EnsureAutomaticFinanceMaps(cs)
        Using cn As New SqlConnection(cs) : cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                ' Only Status=1 shifts qualify, matching the "not closed" message. The row stays
                ' locked until commit.
                Using cmd As New SqlCommand("SELECT DifferenceAmount,CashPointID,ClosedAt FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@id AND Status=1", cn, tx)
                    cmd.Parameters.AddWithValue("@id", shiftId)
                    Dim difference As Decimal, shiftPosPointId As Integer, closedAt As DateTime
                    Using r = cmd.ExecuteReader
                        If Not r.Read OrElse r.IsDBNull(0) OrElse r.IsDBNull(1) Then Throw New ApplicationException("الشيفت غير مغلق أو بيانات الفرق ناقصة.")
                        difference = r.GetDecimal(0) : shiftPosPointId = r.GetInt32(1) : closedAt = r.GetDateTime(2)
                    End Using
                    ' Example: the screen showed -25 but the shift now holds -20, so it is
                    ' rejected. A zero difference is also rejected.
                    If difference = 0 OrElse difference <> expectedDifference Then Throw New ApplicationException("فرق الشيفت تغير أو يساوي صفرًا؛ حدّث الشاشة.")
                    ' A negative difference is a shortage. Charging an employee is refused for a
                    ' surplus.
                    If employeeId.HasValue AndAlso difference > 0 Then Throw New ApplicationException("تحميل الموظف متاح للعجز فقط.")
                    ' The locked count blocks a second settlement for the same shift, even under
                    ' concurrent requests.
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.CashDifferenceSettlement WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@id"
                    If CInt(cmd.ExecuteScalar) > 0 Then Throw New ApplicationException("تمت تسوية هذا الفرق بالفعل.")
                    If Not AccountingOpeningReady(cmd) Then Throw New ApplicationException("اعتمد بداية المحاسبة قبل تسوية الفرق.")
                    cmd.CommandText = "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1"
                    ' Only calendar dates are compared, so a shift closed on the cutover day
                    ' itself is allowed.
                    If closedAt.Date < CDate(cmd.ExecuteScalar).Date Then Throw New ApplicationException("الشيفت سابق لبداية المحاسبة؛ راجع الافتتاحي.")
                    Dim fundId = AccountingOperationalPostingHelper.CashDifferenceHoldingAccount(cmd)
                    Dim customerId As Object = DBNull.Value, partyCode = "", customerName = ""
                    Dim accountId As Integer
                    ' The employee must be undeleted and linked to a customer card. The card's
                    ' CustomerID column becomes the ledger party code, and its ID selects the
                    ' party account.
                    If employeeId.HasValue Then
                        cmd.Parameters.AddWithValue("@employee", employeeId.Value)
                        cmd.CommandText = "SELECT c.ID,c.CustomerID,c.Name FROM dbo.Employee e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.Customer c WITH(UPDLOCK,HOLDLOCK) ON c.ID=e.LinkedCustomerID WHERE e.EmployeeID=@employee AND ISNULL(e.IsDeleted,0)=0"
                        Using r = cmd.ExecuteReader
                            If Not r.Read Then Throw New ApplicationException("اربط الموظف ببطاقة عميل قبل تحميل العجز ليظهر في مديونيته.")
                            customerId = r.GetInt32(0) : partyCode = Convert.ToString(r(1)).Trim : customerName = Convert.ToString(r(2)).Trim
                        End Using
                        If partyCode = "" Then Throw New ApplicationException("كود حساب الموظف غير صالح.")
                        accountId = AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", CInt(customerId))
                    Else
                        ' Without an employee, the method creates CASH-SHORTAGE under root
                        ' category 5, or CASH-SURPLUS under root 4, if missing. The parent is the
                        ' top-level account whose code equals the category number. If that root is
                        ' absent, nothing is inserted and the select finds nothing, so it throws.
                        cmd.Parameters.AddWithValue("@code", If(difference < 0, "CASH-SHORTAGE", "CASH-SURPLUS"))
                        cmd.Parameters.AddWithValue("@name", If(difference < 0, "عجز نقدية معتمد", "زيادة نقدية معتمدة"))
                        cmd.Parameters.AddWithValue("@category", If(difference < 0, 5, 4))
                        cmd.CommandText = "IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) WHERE Code=@code) INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) SELECT @code,@name,AccountID,@category,0,1 FROM dbo.AccountingAccount WHERE Code=CONVERT(nvarchar(30),@category) AND ParentID IS NULL; SELECT AccountID FROM dbo.AccountingAccount WHERE Code=@code AND IsActive=1 AND IsGroup=0 AND Category=@category;"
                        Dim accounting = cmd.ExecuteScalar : If accounting Is Nothing Then Throw New ApplicationException("حساب فروق النقدية غير متاح.")
                        accountId = CInt(accounting)
                    End If
                    ' Example: a -25 shortage credits the holding account 25 and debits the target
                    ' 25. A +40 surplus debits the holding account 40 and credits the target 40.
                    Dim amount = Math.Abs(difference)
                    Dim lines As New List(Of AccountingJournalLine) From {
                        New AccountingJournalLine With {.AccountID = fundId, .Debit = If(difference > 0, amount, 0D), .Credit = If(difference < 0, amount, 0D)},
                        New AccountingJournalLine With {.AccountID = accountId, .Debit = If(difference < 0, amount, 0D), .Credit = If(difference > 0, amount, 0D)}}
                    ' The journal is dated today, not the shift's close date.
                    Dim journalId = PostJournalInTransaction(cn, tx, Date.Today, "تسوية فرق الشيفت " & shiftId.ToString & " — " & reason.Trim, user, lines, False)
                    ' The employee path also writes two LedgerBook rows with the same SHIFT-DIFF
                    ' reference: a debit on the customer and a credit named after the shift's cash
                    ' point. The customer name is cut to 50 characters.
                    If employeeId.HasValue Then
                        cmd.Parameters.AddWithValue("@customerCode", partyCode)
                        cmd.Parameters.AddWithValue("@customerName", customerName.Substring(0, Math.Min(50, customerName.Length)))
                        cmd.Parameters.AddWithValue("@amount", amount)
                        cmd.Parameters.AddWithValue("@reference", "SHIFT-DIFF-" & shiftId.ToString)
                        cmd.CommandText = "INSERT dbo.LedgerBook([Date],Name,LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv) VALUES(GETDATE(),@customerName,@reference,N'تحميل عجز شيفت',@amount,0,@customerCode,@reference)"
                        cmd.ExecuteNonQuery()
                        cmd.Parameters.AddWithValue("@cashName", "نقطة بيع " & shiftPosPointId.ToString)
                        cmd.CommandText = "INSERT dbo.LedgerBook([Date],Name,LedgerNo,Label,Debit,Credit,PartyID,Manual_Inv) VALUES(GETDATE(),@cashName,@reference,N'تحميل عجز شيفت',0,@amount,N'',@reference)"
                        cmd.ExecuteNonQuery()
                    End If
                    ' @employee was already added on the employee path, so DBNull is added only
                    ' otherwise. This keeps the parameter declared exactly once.
                    cmd.Parameters.AddWithValue("@difference", difference) : cmd.Parameters.AddWithValue("@customer", customerId)
                    If Not employeeId.HasValue Then cmd.Parameters.AddWithValue("@employee", DBNull.Value)
                    cmd.Parameters.AddWithValue("@journal", journalId) : cmd.Parameters.AddWithValue("@reason", reason.Trim)
                    cmd.Parameters.AddWithValue("@user", user)
                    ' ViaHolding=1 marks the settlement as taken from the holding account, as the
                    ' schema comments describe.
                    cmd.CommandText = "INSERT dbo.CashDifferenceSettlement(ShiftID,Difference,EmployeeID,CustomerID,JournalID,Reason,CreatedBy,ViaHolding) VALUES(@id,@difference,@employee,@customer,@journal,@reason,@user,1)"
                    cmd.ExecuteNonQuery() : tx.Commit() : Return journalId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Pending rows come first, then newest by CreatedAt. CreatedBy and ResolvedBy are overwritten
    ''' with the display expressions built by DisplayEmployeeSql. Those and the helper columns are
    ''' then removed, each helper column only if present.
    ''' </summary>
    Public Function LoadCashTransit(cs As String) As DataTable
        EnsureCashTransitSchema(cs)
        Dim result = ReadAccountingTable(cs, "SELECT t.*,f.AccountName AS SourceName,d.AccountName AS DestinationName," & DisplayEmployeeSql(cs, "CashTransit", "t", "ByEmployeeID", "t.CreatedBy") & " AS CreatedByShown," & DisplayEmployeeSql(cs, "CashTransit", "t", "TrkResolvedByEmployeeID", "t.ResolvedBy") & " AS ResolvedByShown FROM dbo.CashTransit t JOIN dbo.FinanceAccount f ON f.AccountID=t.SourceAccountID JOIN dbo.FinanceAccount d ON d.AccountID=t.DestinationAccountID ORDER BY CASE WHEN State='PENDING' THEN 0 ELSE 1 END,CreatedAt DESC")
        For Each row As DataRow In result.Rows
            row("CreatedBy") = row("CreatedByShown") : row("ResolvedBy") = row("ResolvedByShown")
        Next
        result.Columns.Remove("CreatedByShown") : result.Columns.Remove("ResolvedByShown")
        For Each helperColumn In {"ByEmployeeID", "TrkResolvedByEmployeeID"}
            If result.Columns.Contains(helperColumn) Then result.Columns.Remove(helperColumn)
        Next : Return result
    End Function

    ''' <summary>
    ''' Approves a pending receipt (cash goes to the destination) or returns it (cash goes to the
    ''' source). Returns the new movement ID. The CashTransit table must already exist, since this
    ''' method does not call EnsureCashTransitSchema.
    ''' </summary>
    Public Function ResolveCashTransit(cs As String, kind As String, id As Integer,
                                       returnToSender As Boolean, user As String,
                                       note As String) As Integer
        RequireCashReviewer(cs, user, False)
        If String.IsNullOrWhiteSpace(note) OrElse note.Length > 500 Then Throw New ApplicationException("اكتب سبب الاعتماد أو الرد (حتى 500 حرف).")
        Using cn As New SqlConnection(cs) : cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlCommand("SELECT * FROM dbo.CashTransit WITH(UPDLOCK,HOLDLOCK) WHERE SourceKind=@k AND SourceID=@id", cn, tx)
                    cmd.Parameters.AddWithValue("@k", kind) : cmd.Parameters.AddWithValue("@id", id)
                    Dim rows As New DataTable
                    Using da As New SqlDataAdapter(cmd) : da.Fill(rows) : End Using
                    ' Zero rows, or a row already APPROVED or RETURNED, are both rejected.
                    If rows.Rows.Count <> 1 OrElse CStr(rows.Rows(0)("State")) <> "PENDING" Then Throw New ApplicationException("الحركة غير معلقة أو تم اعتمادها بالفعل؛ حدّث القائمة.")
                    Dim row = rows.Rows(0), amount = CDec(row("Amount")), transitId = CInt(row("TransitAccountID")), receiverId = CInt(row(If(returnToSender, "SourceAccountID", "DestinationAccountID")))
                    cmd.Parameters.AddWithValue("@transit", transitId) : cmd.Parameters.AddWithValue("@amount", amount)
                    ' The original record must still point at the transit account with the same
                    ' amount. A shift must also still be closed.
                    cmd.CommandText = If(kind = "SHIFT",
                        "SELECT COUNT(*) FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE ShiftID=@id AND Status=1 AND DestinationAccountID=@transit AND TransferAmount=@amount",
                        "SELECT COUNT(*) FROM dbo.FinanceMovement WITH(UPDLOCK,HOLDLOCK) WHERE MovementID=@id AND ToEntityID=@transit AND Amount=@amount")
                    If CInt(cmd.ExecuteScalar) <> 1 Then Throw New ApplicationException("بيانات الحركة الأصلية تغيرت؛ لا يمكن اعتماد الاستلام.")
                    cmd.Parameters.AddWithValue("@receiver", receiverId)
                    cmd.CommandText = "SELECT AccountType,AccountCode,AccountName FROM dbo.FinanceAccount WITH(UPDLOCK,HOLDLOCK) WHERE AccountID=@receiver AND IsActive=1"
                    Dim receiver As New DataTable : Using da As New SqlDataAdapter(cmd) : da.Fill(receiver) : End Using
                    If receiver.Rows.Count <> 1 Then Throw New ApplicationException("حساب الاستلام غير نشط.")
                    Dim selectedShift As Object = DBNull.Value
                    ' AccountType 1 maps to POS_POINT below. It picks an open shift on that cash
                    ' point, preferring this terminal and then the highest ShiftID. If none is
                    ' open, the movement is saved without a shift.
                    If CInt(receiver.Rows(0)(0)) = 1 Then
                        cmd.Parameters.AddWithValue("@term", PosShiftHelper.GetCurrentTerminalName())
                        cmd.CommandText = "SELECT TOP 1 ShiftID FROM dbo.PosShift WITH(UPDLOCK,HOLDLOCK) WHERE CashPointID=@receiver AND Status=0 ORDER BY CASE WHEN TerminalName=@term THEN 0 ELSE 1 END, ShiftID DESC"
                        Using r = cmd.ExecuteReader
                            If r.Read Then selectedShift = r.GetInt32(0)
                        End Using
                    End If
                    ' AccountType indexes the array: 0 SAFE, 1 POS_POINT, 2 BANK, 3 EWALLET. Any
                    ' other value throws IndexOutOfRangeException.
                    Dim request As New FinanceMovementSaveRequest With {.MovementDate = Date.Now, .OperationName = "توريد", .FromTypeKey = "SAFE", .FromEntityId = transitId, .FromEntityCode = TransitCode, .FromEntityName = TransitAccountName, .ToTypeKey = {"SAFE", "POS_POINT", "BANK", "EWALLET"}(CInt(receiver.Rows(0)(0))), .ToEntityId = receiverId, .ToEntityCode = Convert.ToString(receiver.Rows(0)(1)), .ToEntityName = CStr(receiver.Rows(0)(2)), .Amount = amount, .Reason = If(returnToSender, "رد نقدية معلقة إلى المصدر", "اعتماد استلام نقدية معلقة"), .Notes = kind & ":" & id.ToString & " — " & note, .UserId = user}
                    Dim movementId = InsertFinanceMovementRecord(cs, cn, tx, request, If(IsDBNull(selectedShift), New Integer?, CInt(selectedShift)), user, DBNull.Value)
                    ' The reference pads the ID to six digits, e.g. movement 42 becomes FM-000042.
                    SaveLegacyMovementEntries(cn, tx, request, "FM-" & movementId.ToString("000000"))
                    ' The transit balance must cover the amount. Example: a balance of 100 and an
                    ' amount of 150 match no row, so the THROW aborts the whole transaction.
                    ' Otherwise the receiver is credited.
                    cmd.CommandText = "UPDATE dbo.FinanceAccount SET CurrentBalance=CurrentBalance-@amount WHERE AccountID=@transit AND CurrentBalance>=@amount; IF @@ROWCOUNT<>1 THROW 50001,N'رصيد الوسيط لا يكفي للتسوية.',1; UPDATE dbo.FinanceAccount SET CurrentBalance=CurrentBalance+@amount WHERE AccountID=@receiver;" : cmd.ExecuteNonQuery()
                    cmd.Parameters.AddWithValue("@u", user) : cmd.Parameters.AddWithValue("@note", note.Trim) : cmd.Parameters.AddWithValue("@movement", movementId)
                    cmd.Parameters.AddWithValue("@state", If(returnToSender, "RETURNED", "APPROVED"))
                    ' Re-checking State='PENDING' lets only one resolver win, even after the
                    ' earlier locked read.
                    cmd.CommandText = "UPDATE dbo.CashTransit SET State=@state,ResolvedBy=@u,ResolvedAt=GETDATE(),ResolutionNote=@note,ResolutionMovementID=@movement WHERE SourceKind=@k AND SourceID=@id AND State='PENDING'"
                    If cmd.ExecuteNonQuery() <> 1 Then Throw New ApplicationException("تمت معالجة الحركة من مستخدم آخر.")
                    tx.Commit() : Return movementId
                End Using
            End Using
        End Using
    End Function
End Module
