''' <summary>
''' Turns operational records (purchases, returns, finance movements, shift closings, vouchers,
''' stock adjustments, branch transfers, currency cash) into automatic journal revisions, and also
''' posts late opening balances for suppliers and customers. RunAutomaticAccounting checks a pause
''' flag and counts active runs. Its core takes a session application lock, walks AccountingSources,
''' picks pending ids for each kind and sends each id to the sale-cycle reconcilers or to
''' PostOperationalAccounting, then records the outcome in AccountingAutoAttempt.
''' PostOperationalAccounting reads the source row in a serializable transaction, builds lines that
''' sum to zero through one Build routine, and saves them with a snapshot of every table it read.
''' SystemAccount creates fixed accounts on demand under the root account of a category.
''' </summary>
Public Module AccountingOperationalPostingHelper
    Public Const PayrollExpenseItemName As String = "مرتبات الموظفين"
    Public Const CommissionPaymentReason As String = "صرف عمولة"
    Public Const CashDifferenceHoldingCode As String = "CASH-DIFF-PENDING"
    Public Const CashDifferenceHoldingName As String = "فروق تسليم الشيفتات تحت التسوية"
    Public Const AccountNoticeEntityCode As String = "ACCOUNT-NOTIFICATION"
    Public Const AccountNoticePriorErrorReason As String = "خطأ سابق"
    Public Const AccountNoticeReviewCode As String = "NOTICE-PENDING"
    Public Const StockTransitAccountCode As String = "SYS-STOCK-TRANSIT"
    Public Const StockCurrentAccountCode As String = "SYS-STOCK-CURRENT"
    ''' <summary>
    ''' Only PauseAutomaticAccounting writes this, and it always sets True; while it is True,
    ''' RunAutomaticAccounting returns 0 without opening a connection.
    ''' </summary>
    Public AutomaticAccountingPaused As Boolean
    ''' <summary>
    ''' Number of RunAutomaticAccounting calls in progress, changed only through Interlocked and
    ''' read with Volatile, so that PauseAutomaticAccounting can wait for it to reach zero.
    ''' </summary>
    Private _automaticAccountingRuns As Integer
    ''' <summary>
    ''' Each entry is Kind|Table|KeyColumn|DateColumn. The kind becomes SourceKind in the attempt
    ''' and posting tables, the table and key column are spliced into bracketed SQL, and the date
    ''' column is compared with the cutover StartDate. Array order is the order in which the worker
    ''' processes sources in each cycle.
    ''' </summary>
    Friend ReadOnly AccountingSources() As String = {
        "SALE|InvoiceInfo|Inv_ID|InvoiceDate",
        "RETURN|SalesReturn|SR_ID|Date",
        "PURCHASE|Stock|ST_ID|Date",
        "PURCHASERETURN|PurchaseReturn|PR_ID|Date",
        "MOVEMENT|FinanceMovement|MovementID|MovementDate",
        "SHIFT|PosShift|ShiftID|ClosedAt",
        "RECEIPT|Payment_2|TC_ID|Date",
        "PAYMENT|Payment|T_ID|Date",
        "DISCOUNTNOTE|Payment_3|TCD_ID|Date",
        "VOUCHER|Voucher|Id|Date",
        "ADJUSTMENT|StockMovement|MovementID|MovementDate",
        "BRANCHSTOCK|BranchStockTransferPosting|PostingID|PostedAt",
        "FXCASH|CurrencyCashMovement|ID|MovementDate"}

    ''' <summary>
    ''' Category 1 is passed through to SystemAccount, so the holding account is created under the
    ''' root account whose Code is '1'.
    ''' </summary>
    Public Function CashDifferenceHoldingAccount(cmd As SqlClient.SqlCommand) As Integer
        Return SystemAccount(cmd, CashDifferenceHoldingCode, CashDifferenceHoldingName, 1)
    End Function

    ''' <summary>
    ''' Runs in the caller's connection and transaction. UPDLOCK,HOLDLOCK on the existence check
    ''' stops two concurrent callers from both inserting the same code. A new account is placed
    ''' under the parentless row whose Code is the category number as text; for category 5 the
    ''' parent is Code='5'. If no such root exists, the INSERT adds nothing. The final SELECT
    ''' returns an account only when it is active and not a group, so an existing inactive or group
    ''' account with the code makes this throw.
    ''' </summary>
    Public Function SystemAccount(cmd As SqlClient.SqlCommand, code As String,
        name As String, category As Integer) As Integer
        Using find As New SqlClient.SqlCommand(
            "IF NOT EXISTS(SELECT 1 FROM dbo.AccountingAccount WITH(UPDLOCK,HOLDLOCK) WHERE Code=@code)" & vbCrLf &
            " INSERT dbo.AccountingAccount(Code,Name,ParentID,Category,IsGroup,IsActive) " &
            "SELECT TOP(1) @code,@name,AccountID,@category,0,1 FROM dbo.AccountingAccount " &
            "WHERE Code=CONVERT(nvarchar(30),@category) AND ParentID IS NULL;" & vbCrLf &
            "SELECT AccountID FROM dbo.AccountingAccount WHERE Code=@code AND IsActive=1 AND IsGroup=0;",
            cmd.Connection, cmd.Transaction)
            find.Parameters.AddWithValue("@code", code)
            find.Parameters.AddWithValue("@name", name)
            find.Parameters.AddWithValue("@category", category)
            ' The IF/INSERT part produces no result set, so the scalar comes from the final
            ' SELECT; it is Nothing when no qualifying account row exists.
            Dim value = find.ExecuteScalar
            If value Is Nothing OrElse IsDBNull(value) Then Throw New ApplicationException(
                "تعذر تجهيز حساب «" & name & "».")
            Return CInt(value)
        End Using
    End Function

    ''' <summary>
    ''' Chooses the account that stands in for a notice side, checking rules in order. The
    ''' prior-error reason goes to a category 3 opening account. A cash-type party on the other side
    ''' goes to shortage (category 5) when the counter is the debit, otherwise to surplus (category
    ''' 4). Three listed reasons go to loss or gain. Everything else goes to the review account in
    ''' category 1. Example: the To side is a notice and From is SAFE; with counterIsDebit True the
    ''' result is CASH-SHORTAGE.
    ''' </summary>
    Private Function AccountNoticeCounterAccount(cmd As SqlClient.SqlCommand, r As DataRow,
        counterIsDebit As Boolean, partySide As String) As Integer
        Dim reason = Convert.ToString(r("Reason")).Trim
        ' partySide names the opposite side of the movement, so the cash-type test looks at the
        ' real party, not at the notice.
        Dim partyKey = Convert.ToString(r(partySide & "TypeKey")).Trim.ToUpperInvariant
        If reason = AccountNoticePriorErrorReason Then _
            Return SystemAccount(cmd, "OPEN-PENDING", "فروق افتتاحية مؤقتة تحت المراجعة", 3)
        If partyKey = "SAFE" OrElse partyKey = "POS_POINT" OrElse partyKey = "BANK" OrElse
            partyKey = "EWALLET" Then _
            Return If(counterIsDebit, SystemAccount(cmd, "CASH-SHORTAGE", "عجز نقدية معتمد", 5),
                SystemAccount(cmd, "CASH-SURPLUS", "زيادة نقدية معتمدة", 4))
        If reason = "تسوية رصيد" OrElse reason = "فروق مراجعة" OrElse
            reason = "تسوية عهدة" Then _
            Return If(counterIsDebit, SystemAccount(cmd, "ADJ-LOSS", "خسائر تسويات أرصدة", 5),
                SystemAccount(cmd, "ADJ-GAIN", "أرباح تسويات أرصدة", 4))
        Return SystemAccount(cmd, AccountNoticeReviewCode, "إشعارات تحت المراجعة", 1)
    End Function

    ''' <summary>
    ''' True only when the side's TypeKey is OTHER and its EntityCode equals
    ''' AccountNoticeEntityCode. The EntityCode column is checked for existence first, so an older
    ''' table shape yields False instead of throwing.
    ''' </summary>
    Private Function IsAccountNoticeSide(r As DataRow, side As String) As Boolean
        Return Convert.ToString(r(side & "TypeKey")).Trim.ToUpperInvariant = "OTHER" AndAlso
            r.Table.Columns.Contains(side & "EntityCode") AndAlso
            Convert.ToString(r(side & "EntityCode")).Trim = AccountNoticeEntityCode
    End Function

    ''' <summary>
    ''' Returns the difference unchanged unless settlement rows already handle the shift, in which
    ''' case it returns 0. If the settlement table is missing the count is 0. Without a ViaHolding
    ''' column any row for the shift counts. With the column, only rows with ViaHolding=0 count. The
    ''' last branch runs through sp_executesql so the batch still compiles when ViaHolding does not
    ''' exist. Example: difference -12.5 with one settlement row where ViaHolding=1 gives a count of
    ''' 0, so -12.5 is posted.
    ''' </summary>
    Public Function ShiftDifferenceToPost(cmd As SqlClient.SqlCommand, shiftId As Integer,
        difference As Decimal) As Decimal
        ' A zero difference returns before any query runs, so nothing touches the settlement
        ' table.
        If difference = 0 Then Return 0
        Using check As New SqlClient.SqlCommand(
            "IF OBJECT_ID('dbo.CashDifferenceSettlement','U') IS NULL SELECT 0" & vbCrLf &
            "ELSE IF COL_LENGTH('dbo.CashDifferenceSettlement','ViaHolding') IS NULL SELECT COUNT(*) " &
            "FROM dbo.CashDifferenceSettlement WHERE ShiftID=@shift" & vbCrLf &
            "ELSE EXEC sp_executesql N'SELECT COUNT(*) FROM dbo.CashDifferenceSettlement " &
            "WHERE ShiftID=@shift AND ViaHolding=0',N'@shift int',@shift", cmd.Connection, cmd.Transaction)
            check.Parameters.AddWithValue("@shift", shiftId)
            Return If(CInt(check.ExecuteScalar) > 0, 0, difference)
        End Using
    End Function

    ''' <summary>
    ''' Each event adds two lines of equal and opposite amount, positive being the debit. DISPATCH
    ''' moves inventory into transit. RECEIVE adds inventory against the branch current account.
    ''' CONFIRM clears transit against branch current. RETURN brings the goods back from transit
    ''' into inventory. After CONFIRM or RETURN, the transfer's transit balance is back to zero.
    ''' </summary>
    Private Sub BuildBranchStock(cmd As SqlClient.SqlCommand, r As DataRow, lines As List(Of AccountingJournalLine))
        Dim amount = AccountingAutomationHelper.RequiredNumber(r, "Amount")
        ' Zero or negative amounts throw, so every line built below has a strictly positive
        ' magnitude.
        If amount <= 0 Then Throw New ApplicationException("قيمة تحويل بضاعة غير موجبة.")
        Dim transfer = Convert.ToString(r("TransferNo"))
        ' Both fixed accounts are resolved, and created if needed, before the event kind is
        ' checked; the caller's rollback undoes this when the kind turns out unknown.
        Dim transit = SystemAccount(cmd, StockTransitAccountCode, "بضاعة في الطريق بين الفروع", 1)
        Dim branchCurrent = SystemAccount(cmd, StockCurrentAccountCode, "جاري الفروع والإدارة — تحويلات بضاعة", 1)
        Select Case Convert.ToString(r("EventKind")).Trim
            Case "DISPATCH"
                AccountingAutomationHelper.AutoLine(lines, transit, amount, "بضاعة مرسلة في الطريق " & transfer)
                AccountingAutomationHelper.AutoLine(lines,
                    AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"), -amount, "صرف بضاعة بالتحويل " & transfer)
            Case "RECEIVE"
                AccountingAutomationHelper.AutoLine(lines,
                    AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"), amount, "استلام بضاعة بالتحويل " & transfer)
                AccountingAutomationHelper.AutoLine(lines, branchCurrent, -amount, "جاري المكان المرسل " & transfer)
            Case "CONFIRM"
                AccountingAutomationHelper.AutoLine(lines, branchCurrent, amount, "جاري المكان المستلم " & transfer)
                AccountingAutomationHelper.AutoLine(lines, transit, -amount, "تأكيد استلام البضاعة " & transfer)
            Case "RETURN"
                AccountingAutomationHelper.AutoLine(lines,
                    AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"), amount, "رجوع بضاعة لم تُستلم " & transfer)
                AccountingAutomationHelper.AutoLine(lines, transit, -amount, "إقفال البضاعة المرتجعة من الطريق " & transfer)
            Case Else
                Throw New ApplicationException("نوع حركة تحويل بضاعة غير معروف.")
        End Select
    End Sub

    ''' <summary>ينتظر الدورات الجارية قبل إعلان حالة الإيقاف.</summary>
    Public Function PauseAutomaticAccounting(maxWaitSeconds As Integer) As Boolean
        ' The flag is set before waiting so that new runs stop at their first check. A run that
        ' read False just before this line is caught by its second check after incrementing the
        ' counter.
        AutomaticAccountingPaused = True
        ' With maxWaitSeconds 0 the deadline has already passed, so the loop checks the counter
        ' once and returns False if any run is active. On False the flag stays True.
        Dim deadline = DateTime.UtcNow.AddSeconds(maxWaitSeconds)
        While Threading.Volatile.Read(_automaticAccountingRuns) > 0
            If DateTime.UtcNow >= deadline Then Return False
            ' Polls the counter every 200 ms until it reaches zero or the deadline passes.
            Threading.Thread.Sleep(200)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Returns the number of items processed successfully in this cycle; 0 when paused, when
    ''' another session holds the worker lock, or when opening balances are not approved; the
    ''' transfer worker's result when automation is disabled.
    ''' </summary>
    Public Function RunAutomaticAccounting(cs As String) As Integer
        If AutomaticAccountingPaused Then Return 0
        Threading.Interlocked.Increment(_automaticAccountingRuns)
        Try
            ' إشارة احتياطية بعد التسابق، وقفل قاعدة البيانات يبقى المصدر النهائي للتسلسل.
            If AutomaticAccountingPaused Then Return 0
            Return RunAutomaticAccountingCore(cs)
        Finally
            ' Decrementing in Finally keeps an exception from leaving the counter above zero,
            ' which would make every later pause wait until its deadline.
            Threading.Interlocked.Decrement(_automaticAccountingRuns)
        End Try
    End Function

    Private Function RunAutomaticAccountingCore(cs As String) As Integer
        ' Runs before the connection opens so that the AccountingAutomation and related tables
        ' exist for the queries below.
        AccountingAutomationHelper.EnsureAccountingAutomation(cs)
        Dim posted As Integer
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            Using chk As New SqlClient.SqlCommand("SELECT Enabled FROM dbo.AccountingAutomation WHERE ID=1", c)
                ' When automation is disabled, control passes to the transfer worker and its
                ' result is returned; this path never takes the application lock.
                If Not CBool(chk.ExecuteScalar) Then Return AccountingTransferWorker.RunTransferWorker(cs)
                ' Records why nothing was posted in LastResult and returns 0 without taking the
                ' lock.
                If Not AccountingAutomationHelper.AccountingOpeningReady(chk) Then
                    chk.CommandText =
                        "UPDATE dbo.AccountingAutomation SET LastRun=GETDATE()," &
                        "LastResult=N'يلزم تحديد تاريخ البداية واعتماد الأرصدة المنقولة قبل الترحيل التلقائي.' " &
                        "WHERE ID=1"
                    chk.ExecuteNonQuery
                    Return 0
                End If
                ' LockTimeout=0 makes sp_getapplock return a negative code at once if another
                ' session holds the lock, so overlapping cycles are skipped, not queued. Session
                ' ownership keeps the lock outside any transaction, which is why the Finally below
                ' must release it.
                chk.CommandText = "DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'AutomaticAccountingWorker'," &
                    "@LockMode='Exclusive',@LockOwner='Session',@LockTimeout=0; SELECT @r"
                If CInt(chk.ExecuteScalar) < 0 Then Return 0
                Try
                    For Each source In AccountingSources
                        ' Each source gets its own 5-second budget measured from here, so one slow
                        ' kind cannot use up the whole cycle.
                        Dim buildStarted = DateTime.UtcNow
                        Dim parts = source.Split("|"c)
                        ' chk is reused for every statement, and leftover parameters such as @kind
                        ' would collide with the next AddWithValue.
                        chk.Parameters.Clear()
                        chk.CommandText = "SELECT OBJECT_ID('dbo." & parts(1) & "','U')"
                        ' OBJECT_ID returns NULL for a missing table, so that source is skipped.
                        If IsDBNull(chk.ExecuteScalar) Then Continue For
                        chk.Parameters.AddWithValue("@kind", parts(0))
                        ' These filters apply only to the source-table branch of the union:
                        ' ADJUSTMENT takes movement types 5 and 6, SHIFT takes closed shifts with
                        ' a transfer or a difference. Ids already in AccountingAutoPosting are
                        ' still picked up when they no longer match.
                        Dim movementDetail = If(parts(0) = "ADJUSTMENT", " AND s.MovementType IN(5,6)",
                            If(parts(0) = "SHIFT", " AND s.Status=1 AND (s.TransferAmount>0 OR ISNULL(s.DifferenceAmount,0)<>0)", ""))
                        ' SALE and RETURN also include ids from their own posting tables, so
                        ' documents posted there are revisited too.
                        Dim automaticIds = If(parts(0) = "SALE", " UNION SELECT InvoiceID FROM dbo.AccountingSalesPosting",
                            If(parts(0) = "RETURN", " UNION SELECT ReturnID FROM dbo.AccountingReturnPosting", ""))
                        ' Candidates are source rows dated on or after the cutover, plus every id
                        ' already auto-posted for this kind, so edited or deleted documents are
                        ' reconsidered. Ids attempted within the last minute are dropped,
                        ' including POSTED ones. Never-attempted ids have a NULL LastAttempt and
                        ' sort first, then the oldest attempts; at most 15 are taken per source.
                        Dim rows = AccountingAutomationHelper.AutoRead(chk,
                            "SELECT TOP(15) ids.ID FROM (" &
                            "SELECT s.[" & parts(2) & "] AS ID FROM dbo.[" & parts(1) & "] s " &
                            "CROSS JOIN dbo.AccountingCutover c WHERE c.ID=1 AND s.[" & parts(3) &
                            "]>=c.StartDate" & movementDetail &
                            " UNION SELECT SourceID FROM dbo.AccountingAutoPosting WHERE SourceKind=@kind" & automaticIds &
                            ") ids LEFT JOIN dbo.AccountingAutoAttempt a " &
                            "ON a.SourceKind=@kind AND a.SourceID=ids.ID " &
                            "WHERE a.LastAttempt IS NULL OR a.LastAttempt<DATEADD(minute,-1,GETDATE()) " &
                            "ORDER BY a.LastAttempt,ids.ID")
                        For Each failedRow As DataRow In rows.Rows
                            ' المصادر المتبقية تُختبر في الدورة التالية حتى لا يجوع آخر نوع حركة.
                            If (DateTime.UtcNow - buildStarted).TotalSeconds > 5 Then Exit For
                            Dim id = CInt(failedRow(0))
                            ' Stays POSTED unless the call below throws; it also covers documents
                            ' whose revision turns out unchanged.
                            Dim state = "POSTED", message = "تم الترحيل أو المطابقة"
                            Try
                                If parts(0) = "SALE" Then
                                    ' SALE and RETURN go to the sale-cycle helper and all other
                                    ' kinds to PostOperationalAccounting. Each uses its own
                                    ' connection string, so a failure rolls back only that
                                    ' document and the loop continues.
                                    AccountingSaleCycleHelper.ReconcileAutomaticSale(cs, id)
                                ElseIf parts(0) = "RETURN" Then
                                    AccountingSaleCycleHelper.ReconcileAutomaticReturn(cs, id)
                                Else
                                    PostOperationalAccounting(cs, parts(0), id)
                                End If
                                posted += 1
                            Catch ex As Exception
                                ' Any exception becomes an ERROR attempt carrying its message; the
                                ' id is picked up again once its LastAttempt is more than a minute
                                ' old.
                                state = "ERROR" : message = ex.Message
                            End Try
                            ' Upserts the attempt row over a separate connection. The INSERT lists
                            ' no columns, so it depends on the table's column order (kind, id,
                            ' time, state, message). The message is cut to 1000 characters.
                            AccountingJournalHelper.ReadAccountingTable(cs,
                                "UPDATE dbo.AccountingAutoAttempt SET LastAttempt=GETDATE(),State=@state,Message=@message " &
                                "WHERE SourceKind=@kind AND SourceID=@id; " &
                                "IF @@ROWCOUNT=0 INSERT dbo.AccountingAutoAttempt VALUES(@kind,@id,GETDATE(),@state,@message);",
                                New SqlClient.SqlParameter("@kind", parts(0)),
                                New SqlClient.SqlParameter("@id", id),
                                New SqlClient.SqlParameter("@state", state),
                                New SqlClient.SqlParameter("@message", message.Substring(0, Math.Min(1000, message.Length))))
                        Next
                    Next
                    ' أرصدة العملاء والموردين الافتتاحية تُقيد مرة واحدة، وتُعاد قراءة الكرت عند تصحيحه.
                    For Each partyType In {"SUPPLIER", "CUSTOMER"}
                        ' Same per-source 5-second budget as above, applied separately to
                        ' suppliers and to customers.
                        Dim buildStarted = DateTime.UtcNow
                        Dim table = If(partyType = "SUPPLIER", "Supplier", "Customer")
                        Dim kind = AccountingPartyAccountHelper.LatePartyOpeningKind(partyType)
                        chk.Parameters.Clear()
                        ' Yields 0 when the party table or either opening column is missing, and
                        ' the party type is then skipped.
                        chk.CommandText = "SELECT CASE WHEN OBJECT_ID('dbo." & table & "','U') IS NULL " &
                            "OR COL_LENGTH('dbo." & table & "','OpeningBalance') IS NULL " &
                            "OR COL_LENGTH('dbo." & table & "','OpeningBalanceType') IS NULL THEN 0 ELSE 1 END"
                        If CInt(chk.ExecuteScalar) = 0 Then Continue For
                        ' @kind is the late-opening kind from the party helper, not the party
                        ' type, so these attempts are kept apart from the document kinds above.
                        chk.Parameters.AddWithValue("@kind", kind)
                        ' يبقى سجل الربط القديم، ويُضاف بصمة بطاقة حالية إذا صُحح الرصيد.
                        chk.CommandText =
                            "IF OBJECT_ID('dbo.AccountingLateOpeningSeen','U') IS NULL " &
                            "CREATE TABLE dbo.AccountingLateOpeningSeen" &
                            "(SourceKind varchar(20) NOT NULL,SourceID int NOT NULL," &
                            "CardKey nvarchar(100) NOT NULL,SeenAt datetime NOT NULL DEFAULT(GETDATE())," &
                            "PRIMARY KEY(SourceKind,SourceID));"
                        ' Creates the fingerprint table on first use; the primary key allows one
                        ' fingerprint per kind and party.
                        chk.ExecuteNonQuery()
                        ' Fingerprint of the party card: opening balance rounded to two decimals,
                        ' '|', then the trimmed balance type. A NULL balance becomes '-'. Example:
                        ' balance 1500.5 with type 1 gives '1500.50|1'. Because the join to the
                        ' party table is a LEFT JOIN, a deleted party gives '-|'.
                        Const openingKey = "ISNULL(CONVERT(nvarchar(40),CAST(t.OpeningBalance AS decimal(18,2))),N'-')+N'|'+" &
                            "ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(40),t.OpeningBalanceType))),N'')"
                        ' Takes parties with a nonzero opening balance plus those posted before,
                        ' so a balance later cleared to zero is still reconsidered. Parties
                        ' attempted within the last minute are excluded. A party is kept only when
                        ' it was never posted successfully, has no stored fingerprint, or its
                        ' current fingerprint differs from the stored one. At most 100 are taken,
                        ' oldest attempt first.
                        Dim partyRows = AccountingAutomationHelper.AutoRead(chk,
                            "SELECT TOP(100) ids.ID," & openingKey & " AS CardKey FROM (" &
                            "SELECT ID FROM dbo." & table & " WHERE ISNULL(OpeningBalance,0)<>0 " &
                            "UNION SELECT SourceID FROM dbo.AccountingAutoPosting WHERE SourceKind=@kind" &
                            ") ids LEFT JOIN dbo." & table & " t ON t.ID=ids.ID " &
                            "LEFT JOIN dbo.AccountingAutoAttempt a ON a.SourceKind=@kind AND a.SourceID=ids.ID " &
                            "LEFT JOIN dbo.AccountingLateOpeningSeen s ON s.SourceKind=@kind AND s.SourceID=ids.ID " &
                            "WHERE (a.LastAttempt IS NULL OR a.LastAttempt<DATEADD(minute,-1,GETDATE())) " &
                            "AND (a.State IS NULL OR a.State<>'POSTED' OR s.CardKey IS NULL OR s.CardKey<>" & openingKey & ") " &
                            "ORDER BY a.LastAttempt,ids.ID")
                        For Each partyRow As DataRow In partyRows.Rows
                            If (DateTime.UtcNow - buildStarted).TotalSeconds > 5 Then Exit For
                            Dim partyId = CInt(partyRow(0))
                            Dim state = "POSTED", message = "تم الترحيل أو المطابقة"
                            ' The fingerprint is read as the query computed it, so what is stored
                            ' describes the card exactly as the candidate query saw it.
                            Dim cardKey = Convert.ToString(partyRow(1))
                            Try
                                ' Posting happens in the party helper, which uses its own
                                ' connection string.
                                AccountingPartyAccountHelper.PostLatePartyOpening(cs, partyType, partyId)
                                posted += 1
                            Catch ex As Exception
                                state = "ERROR" : message = ex.Message
                            End Try
                            AccountingJournalHelper.ReadAccountingTable(cs,
                                "UPDATE dbo.AccountingAutoAttempt SET LastAttempt=GETDATE(),State=@state,Message=@message " &
                                "WHERE SourceKind=@kind AND SourceID=@id; " &
                                "IF @@ROWCOUNT=0 INSERT dbo.AccountingAutoAttempt VALUES(@kind,@id,GETDATE(),@state,@message);",
                                New SqlClient.SqlParameter("@kind", kind),
                                New SqlClient.SqlParameter("@id", partyId),
                                New SqlClient.SqlParameter("@state", state),
                                New SqlClient.SqlParameter("@message", message.Substring(0, Math.Min(1000, message.Length))))
                            ' The fingerprint is saved only after a successful posting. A failed
                            ' party is retried after a minute, and a posted party whose card is
                            ' unchanged is not selected again.
                            If state = "POSTED" Then AccountingJournalHelper.ReadAccountingTable(cs,
                                "UPDATE dbo.AccountingLateOpeningSeen SET CardKey=@key,SeenAt=GETDATE() " &
                                "WHERE SourceKind=@kind AND SourceID=@id; " &
                                "IF @@ROWCOUNT=0 INSERT dbo.AccountingLateOpeningSeen(SourceKind,SourceID,CardKey) " &
                                "VALUES(@kind,@id,@key);",
                                New SqlClient.SqlParameter("@kind", kind),
                                New SqlClient.SqlParameter("@id", partyId),
                                New SqlClient.SqlParameter("@key", cardKey))
                        Next
                    Next
                    ' The summary counts successes from all sources and parties together; failures
                    ' show only in the attempt table.
                    chk.Parameters.Clear()
                    chk.Parameters.AddWithValue("@result", "تمت معالجة " & posted.ToString & " حركة؛ راجع تقرير حالة الترحيل للحركات المعلقة.")
                    chk.CommandText = "UPDATE dbo.AccountingAutomation SET LastRun=GETDATE(),LastResult=@result WHERE ID=1"
                    chk.ExecuteNonQuery
                Finally
                    ' Runs even when a source throws, so the session lock is always released
                    ' before the connection closes.
                    chk.Parameters.Clear()
                    chk.CommandText = "EXEC sp_releaseapplock @Resource=N'AutomaticAccountingWorker',@LockOwner='Session'"
                    chk.ExecuteNonQuery
                End Try
            End Using
        End Using
        Return posted
    End Function

    ''' <summary>
    ''' Returns the journal id from SaveAutoRevision. SALE and RETURN are rejected here because the
    ''' worker sends them to the sale-cycle helper; unknown kinds are rejected too.
    ''' </summary>
    Public Function PostOperationalAccounting(cs As String, kind As String, id As Integer) As Integer
        Dim source As String() = Nothing
        For Each candidate In AccountingSources
            If candidate.Split("|"c)(0) = kind Then
                source = candidate.Split("|"c)
                Exit For
            End If
        Next
        If source Is Nothing OrElse kind = "SALE" OrElse kind = "RETURN" Then Throw New ArgumentException("مصدر غير صالح.")
        Using c As New SqlClient.SqlConnection(cs)
            c.Open()
            ' Serializable isolation together with the HOLDLOCK hint below keeps the source row
            ' and every table read by the builders unchanged until commit.
            Using t = c.BeginTransaction(IsolationLevel.Serializable)
                Using cmd As New SqlClient.SqlCommand(
                    "SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW;", c, t)
                cmd.ExecuteNonQuery
                ' الفاصل الافتتاحي يظل منفصلا، لكن لا مستند عادي يبدأ إلا بعد اعتماد الأرصدة.
                If Not AccountingAutomationHelper.AccountingOpeningReady(cmd) Then Throw New ApplicationException(
                    "الأرصدة الافتتاحية غير معتمدة.")
                ' Every query run by the builders shares this command, so @id here is the source
                ' id they all filter on. Builders add their own parameters (@purchase, @stock,
                ' @shift, @expenseTo, @expenseFrom) to it as well.
                cmd.Parameters.AddWithValue("@id", id)
                Dim doc = AccountingAutomationHelper.AutoRead(cmd,
                    "SELECT * FROM dbo.[" & source(1) & "] WITH(HOLDLOCK) WHERE [" & source(2) & "]=@id")
                Dim cutoverTable = AccountingAutomationHelper.AutoRead(cmd,
                    "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1")
                ' The cutover row must exist; an empty result makes Rows(0) throw.
                Dim cutover = CDate(cutoverTable.Rows(0)(0))
                ' If the source row is gone, no lines are built and the revision is saved with the
                ' cutover date.
                Dim documentDate = cutover
                Dim lines As New List(Of AccountingJournalLine)
                Dim purchaseHeader = doc
                If kind = "PURCHASE" Then
                    ' A purchase is snapshotted from a copy without these columns, so changing
                    ' only them does not change the snapshot or create a new revision.
                    purchaseHeader = doc.Copy
                    For Each column In {"PurchaseReturnStatus", "StoreID", "StoreName"}
                        If purchaseHeader.Columns.Contains(column) Then _
                            purchaseHeader.Columns.Remove(column)
                    Next
                End If
                ' Every table a builder reads is added here, and the whole set is hashed into the
                ' revision snapshot.
                Dim snapshots As New List(Of DataTable) From {purchaseHeader}
                If doc.Rows.Count = 1 Then
                    Dim r = doc.Rows(0)
                    documentDate = CDate(r(source(3)))
                    ' مستند يسبق بداية المحاسبة هو من الافتتاحي ولا يُرحل مرة ثانية فوق أرقامه.
                    If documentDate < cutover Then Throw New ApplicationException("الحركة تسبق بداية المحاسبة؛ لا تُرحل مرة أخرى فوق الافتتاحي.")
                    Select Case kind
                        Case "PURCHASE" : BuildPurchase(cmd, r, lines, snapshots)
                        Case "PURCHASERETURN" : BuildPurchaseReturn(cmd, r, lines, snapshots)
                        Case "MOVEMENT" : BuildMovement(cmd, r, lines, snapshots)
                        Case "SHIFT"
                            ' Only shifts with Status 1 produce lines; any other status saves an
                            ' empty revision.
                            If CInt(r("Status")) = 1 Then
                                If AccountingAutomationHelper.RequiredNumber(r, "TransferAmount") > 0 Then
                                    ' The destination account is debited and the shift's cash
                                    ' point credited with the same TransferAmount.
                                    AccountingAutomationHelper.AutoLine(lines,
                                        AccountingAutomationHelper.AutoFinance(cmd, CInt(r("DestinationAccountID"))),
                                        AccountingAutomationHelper.RequiredNumber(r, "TransferAmount"), "استلام تسليم الوردية")
                                    AccountingAutomationHelper.AutoLine(lines,
                                        AccountingAutomationHelper.AutoFinance(cmd, CInt(r("CashPointID"))),
                                        -AccountingAutomationHelper.RequiredNumber(r, "TransferAmount"),
                                        "تسليم الوردية")
                                End If
                                ' The cash point takes the signed difference and the holding
                                ' account the opposite. Example: difference -20 puts -20 on the
                                ' cash point and +20 on the holding account; a difference already
                                ' settled directly comes back as 0 and adds no lines.
                                Dim shiftDifference = ShiftDifferenceToPost(cmd, id,
                                    AccountingAutomationHelper.RequiredNumber(r, "DifferenceAmount"))
                                If shiftDifference <> 0 Then
                                    AccountingAutomationHelper.AutoLine(lines,
                                        AccountingAutomationHelper.AutoFinance(cmd, CInt(r("CashPointID"))), shiftDifference,
                                        If(shiftDifference < 0, "عجز الدرج عند تقفيل الوردية", "زيادة الدرج عند تقفيل الوردية"))
                                    AccountingAutomationHelper.AutoLine(lines, CashDifferenceHoldingAccount(cmd),
                                        -shiftDifference, "فرق تسليم وردية تحت التسوية")
                                End If
                            End If
                        Case "ADJUSTMENT" : BuildStockValue(cmd, r, lines, snapshots)
                        Case "BRANCHSTOCK" : BuildBranchStock(cmd, r, lines)
                        Case "FXCASH" : CurrencyAccountingHelper.BuildCurrencyCashJournal(cmd, r, lines, snapshots)
                        Case Else
                            ' Reached by RECEIPT, PAYMENT, DISCOUNTNOTE and VOUCHER, the remaining
                            ' kinds in AccountingSources.
                            BuildLegacyVoucher(cmd, kind, r, lines, snapshots)
                    End Select
                End If
                ' The computed lines are added to the snapshot as well, so a change in account
                ' mapping changes the revision even when the source data does not.
                Dim group As New DataTable
                group.Columns.Add("AccountID", GetType(Integer))
                group.Columns.Add("Debit", GetType(Decimal))
                group.Columns.Add("Credit", GetType(Decimal))
                For Each ln In lines
                    group.Rows.Add(ln.AccountID, ln.Debit, ln.Credit)
                Next
                snapshots.Add(group)
                ' MOVEMENT and SHIFT may already have a journal in the older posting table.
                ' Throwing here rolls everything back and records an ERROR attempt, so the entry
                ' is not posted twice.
                If kind = "MOVEMENT" OrElse kind = "SHIFT" Then
                    cmd.Parameters.AddWithValue("@legacyKind", kind)
                    Dim legacyPosted = AccountingAutomationHelper.AutoRead(cmd,
                        "SELECT JournalID FROM dbo.AccountingSourcePosting WHERE SourceKind=@legacyKind AND SourceID=@id")
                    If legacyPosted.Rows.Count > 0 Then Throw New ApplicationException(
                        "الحركة مرحلة بالمحرك السابق؛ راجعها من شاشة ربط الحسابات، ولن يتكرر القيد.")
                End If
                ' The date is the document date, or the cutover date when the row is missing.
                Dim journalId = AccountingAutomationHelper.SaveAutoRevision(
                    cmd, kind, id, documentDate, lines,
                    AccountingSalesPostingHelper.SalesSnapshot(cutover, snapshots.ToArray))
                ' Commit comes only after SaveAutoRevision succeeds; any earlier exception
                ' disposes the transaction without committing.
                t.Commit : Return journalId
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Adds four kinds of lines that always sum to zero: inventory (net - input), input tax
    ''' (input), finance (-paid) and supplier (paid - net). Example: net 1140, input 140, paid 500
    ''' gives inventory 1000, tax 140, finance -500 and supplier -640.
    ''' </summary>
    Private Sub BuildPurchase(cmd As SqlClient.SqlCommand, h As DataRow,
        lines As List(Of AccountingJournalLine), snapshots As List(Of DataTable))
        Dim draft = h.Table.Columns.Contains("IsDeleted") AndAlso Not IsDBNull(h("IsDeleted")) AndAlso CBool(h("IsDeleted"))
        Dim suspended = h.Table.Columns.Contains("IsSuspended") AndAlso
            Not IsDBNull(h("IsSuspended")) AndAlso CBool(h("IsSuspended"))
        ' When PurchaseSaveState is absent or NULL, the state is derived from IsSuspended: 1 when
        ' suspended, otherwise 0.
        Dim saveState = If(h.Table.Columns.Contains("PurchaseSaveState") AndAlso
            Not IsDBNull(h("PurchaseSaveState")), CInt(h("PurchaseSaveState")), If(suspended, 1, 0))
        ' Deleted or unsaved purchases return with no lines, so any earlier revision is replaced
        ' by an empty one.
        If draft OrElse saveState <> 0 Then Return
        Dim items = AccountingAutomationHelper.AutoRead(cmd, "SELECT * FROM dbo.Stock_Product WHERE StockID=@id")
        snapshots.Add(items)
        If items.Rows.Count = 0 Then Throw New ApplicationException("شراء بلا أصناف.")
        ' tax begins with the header VATAmt and then adds each item's VATAmount.
        Dim gross As Decimal = 0, tax = AccountingAutomationHelper.RequiredNumber(h, "VATAmt")
        For Each p As DataRow In items.Rows
            ' Each item needs positive quantities and a non-negative total; a zero-value line is
            ' allowed.
            If AccountingAutomationHelper.RequiredNumber(p, "BaseQty") <= 0 OrElse AccountingAutomationHelper.RequiredNumber(p, "UnitQty") <= 0 OrElse AccountingAutomationHelper.RequiredNumber(p, "TotalAmount") < 0 Then Throw New ApplicationException("كمية أو قيمة شراء غير صالحة.")
            gross += AccountingAutomationHelper.RequiredNumber(p, "TotalAmount")
            tax += AccountingAutomationHelper.RequiredNumber(p, "VATAmount")
        Next
        ' PreviousDue is subtracted so the supplier's earlier balance, carried in GrandTotal, is
        ' not posted again.
        Dim net = AccountingAutomationHelper.RequiredNumber(h, "GrandTotal") - AccountingAutomationHelper.RequiredNumber(h, "PreviousDue")
        ' Rebuilds the payable from item totals and header adjustments; it must match net within
        ' 0.01 after rounding. Example: gross 1000, discount 50, freight 20, VAT 140 gives 1110,
        ' so net must lie within 1109.99 to 1110.01.
        Dim lineTotal = gross - AccountingAutomationHelper.RequiredNumber(h, "Discount") + AccountingAutomationHelper.RequiredNumber(h, "FreightCharges") + AccountingAutomationHelper.RequiredNumber(h, "OtherCharges") + AccountingAutomationHelper.RequiredNumber(h, "VATAmt") + AccountingAutomationHelper.RequiredNumber(h, "RoundOff")
        If Math.Abs(net - Decimal.Round(lineTotal, 2, MidpointRounding.AwayFromZero)) > 0.01D Then Throw New ApplicationException("صافي شراء لا يطابق التفاصيل والخصم والشحن والضريبة؛ راجع الفاتورة.")
        If net <= 0 Then Throw New ApplicationException("قيمة شراء غير موجبة؛ راجع البونص وتقييم المخزون.")
        ' input is the configured recoverable tax; whatever part of the tax is not recoverable
        ' stays in inventory cost.
        Dim input = PurchaseRecoverable(cmd, CInt(h("ST_ID")), tax, snapshots), paid = AccountingAutomationHelper.RequiredNumber(h, "TotalPayment")
        If paid < 0 Then Throw New ApplicationException("دفعة شراء سالبة.")
        AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"), net - input, "تكلفة اقتناء المخزون بعد الخصم")
        If input > 0 Then AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "INPUTTAX"), input, "ضريبة مدخلات معتمدة للخصم")
        If paid > 0 Then AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoFinance(cmd, CInt(h("FinanceAccountID"))), -paid, "سداد الشراء")
        AccountingAutomationHelper.AutoLine(lines, AccountingPartyAccountHelper.PartyAccount(cmd, "SUPPLIER", SupplierOf(h)), paid - net, "حساب المورد؛ الرصيد السابق لا يعاد قيده")
        Dim moves = AccountingAutomationHelper.AutoRead(cmd, "SELECT * FROM dbo.StockMovement WHERE MovementType=3 AND ReferenceID=@id")
        ' Purchase stock movements (type 3) must add exactly the item base quantities for each
        ' product.
        snapshots.Add(moves) : MatchStock(items, "BaseQty", moves, 1)
    End Sub

    ''' <summary>
    ''' Returns the recoverable input tax configured for the purchase. The setup table is
    ''' snapshotted before the zero-tax shortcut, so editing it still changes the revision. Example:
    ''' tax 140 with setup 100 returns 100, setup 0 loads the whole tax onto cost, and setup 150
    ''' throws.
    ''' </summary>
    Private Function PurchaseRecoverable(cmd As SqlClient.SqlCommand, stock As Integer, tax As Decimal, snapshots As List(Of DataTable)) As Decimal
        If tax < 0 Then Throw New ApplicationException("ضريبة شراء سالبة.")
        ' The parameter is reused when it already exists, because a purchase return also reaches
        ' here on the same command.
        If Not cmd.Parameters.Contains("@stock") Then cmd.Parameters.Add("@stock", SqlDbType.Int)
        cmd.Parameters("@stock").Value = stock
        Dim setup = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT * FROM dbo.AccountingPurchaseTax WHERE StockID=@stock")
        snapshots.Add(setup)
        If tax = 0 Then Return 0
        If setup.Rows.Count <> 1 Then Throw New ApplicationException(
            "شراء عليه ضريبة: حدد مبلغ المدخلات القابل للخصم من إعداد المحاسبة؛ صفر يعني تحميل كامل الضريبة على التكلفة.")
        Dim recoverable = CDec(setup.Rows(0)("RecoverableAmount"))
        If recoverable > tax Then Throw New ApplicationException("الضريبة القابلة للخصم تتجاوز ضريبة الفاتورة.")
        Return recoverable
    End Function

    ''' <summary>
    ''' Allocates the original purchase cost and recoverable tax to this return as value fractions.
    ''' Cumulative rounding is used so that successive returns add up to the fully rounded
    ''' originals, and a STOCKLOSS line absorbs the gap against the return's GrandTotal.
    ''' </summary>
    Private Sub BuildPurchaseReturn(cmd As SqlClient.SqlCommand, h As DataRow, lines As List(Of AccountingJournalLine), snapshots As List(Of DataTable))
        cmd.Parameters.AddWithValue("@purchase", CInt(h("PurchaseID")))
        Dim purchase = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT * FROM dbo.Stock WHERE ST_ID=@purchase AND IsDeleted=0 AND IsSuspended=0")
        Dim purchaseItems = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT * FROM dbo.Stock_Product WHERE StockID=@purchase")
        Dim returnItems = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT * FROM dbo.PurchaseReturn_Join WHERE PurchaseReturnID=@id")
        Dim returnMoves = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT * FROM dbo.StockMovement WHERE MovementType=4 AND ReferenceID=@id")
        snapshots.Add(purchase) : snapshots.Add(purchaseItems) : snapshots.Add(returnItems) : snapshots.Add(returnMoves)
        If purchase.Rows.Count <> 1 OrElse returnItems.Rows.Count = 0 Then Throw New ApplicationException("أصل شراء المرتجع غير متاح.")
        ' Return stock movements (type 4) must remove exactly the returned base quantities, hence
        ' direction -1.
        MatchStock(returnItems, "BaseReturnQty", returnMoves, -1)
        Dim invCredit As Decimal = 0, originalGross As Decimal = 0
        ' The original tax is computed the same way as in BuildPurchase (header VAT plus item
        ' VAT), so the same recoverable limit applies.
        Dim originalTax = AccountingAutomationHelper.RequiredNumber(purchase.Rows(0), "VATAmt")
        For Each row As DataRow In purchaseItems.Rows
            originalGross += AccountingAutomationHelper.RequiredNumber(row, "TotalAmount")
            originalTax += AccountingAutomationHelper.RequiredNumber(row, "VATAmount")
        Next
        Dim recoverable = PurchaseRecoverable(cmd, CInt(h("PurchaseID")), originalTax, snapshots)
        Dim originalDue = AccountingAutomationHelper.RequiredNumber(purchase.Rows(0), "GrandTotal") -
            AccountingAutomationHelper.RequiredNumber(purchase.Rows(0), "PreviousDue")
        If originalGross <= 0 OrElse originalDue <= 0 Then Throw New ApplicationException("لا يمكن توزيع تكلفة أصل الشراء.")
        Dim returnedCost As Decimal = 0
        For Each r As DataRow In returnItems.Rows
            Dim totalQty As Decimal = 0, totalValue As Decimal = 0
            For Each p As DataRow In purchaseItems.Rows
                ' Items match by product and by expiry compared with Equals on the field values,
                ' so two NULL expiries match each other.
                If CInt(p("ProductID")) = CInt(r("ProductID")) AndAlso Equals(p("ExpiryDate"), r("ExpiryDate")) Then
                    totalQty += AccountingAutomationHelper.RequiredNumber(p, "BaseQty")
                    totalValue += AccountingAutomationHelper.RequiredNumber(p, "TotalAmount")
                End If
            Next
            If totalQty <= 0 OrElse AccountingAutomationHelper.RequiredNumber(r, "BaseReturnQty") <= 0 OrElse
                AccountingAutomationHelper.RequiredNumber(r, "BaseReturnQty") > totalQty Then Throw New ApplicationException("كمية المرتجع لا تطابق أصل الشراء.")
            ' The fraction of the whole purchase returned for this line is the item group's value
            ' share times its returned quantity share. Example: a group worth 400 of a 1000 gross,
            ' 10 bought and 5 returned, gives 0.4 × 0.5 = 0.2.
            returnedCost += totalValue / originalGross * AccountingAutomationHelper.RequiredNumber(r, "BaseReturnQty") / totalQty
        Next
        ' Sums every return of this purchase, this one and later ones included, by product and
        ' expiry so that over-returning is caught across documents.
        Dim priors = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT d.ProductID,d.ExpiryDate,SUM(d.BaseReturnQty) Qty FROM dbo.PurchaseReturn h " &
            "JOIN dbo.PurchaseReturn_Join d ON d.PurchaseReturnID=h.PR_ID WHERE h.PurchaseID=@purchase " &
            "GROUP BY d.ProductID,d.ExpiryDate")
        For Each r As DataRow In priors.Rows
            Dim originalQty As Decimal = 0
            For Each p As DataRow In purchaseItems.Rows
                If CInt(p("ProductID")) = CInt(r("ProductID")) AndAlso
                    Equals(p("ExpiryDate"), r("ExpiryDate")) Then originalQty += AccountingAutomationHelper.RequiredNumber(p, "BaseQty")
            Next
            If CDec(r("Qty")) > originalQty Then Throw New ApplicationException(
                "إجمالي المرتجعات يتجاوز كمية الشراء.")
        Next
        ' Only returns with a smaller PR_ID count as earlier; their fraction sets where this
        ' return's rounding window starts.
        Dim priorArticles = AccountingAutomationHelper.AutoRead(cmd,
            "SELECT d.* FROM dbo.PurchaseReturn h JOIN dbo.PurchaseReturn_Join d " &
            "ON d.PurchaseReturnID=h.PR_ID WHERE h.PurchaseID=@purchase AND h.PR_ID<@id")
        snapshots.Add(priorArticles)
        Dim returnedInput As Decimal = 0
        For Each prior As DataRow In priorArticles.Rows
            Dim originalQty As Decimal = 0, originalValue As Decimal = 0
            For Each original As DataRow In purchaseItems.Rows
                If CInt(original("ProductID")) = CInt(prior("ProductID")) AndAlso _
                    Equals(original("ExpiryDate"), prior("ExpiryDate")) Then
                    originalQty += AccountingAutomationHelper.RequiredNumber(original, "BaseQty")
                    originalValue += AccountingAutomationHelper.RequiredNumber(original, "TotalAmount")
                End If
            Next
            If originalQty <= 0 Then Throw New ApplicationException("مرتجع سابق لا يطابق أصل الشراء.")
            returnedInput += originalValue / originalGross * AccountingAutomationHelper.RequiredNumber(prior, "BaseReturnQty") / originalQty
        Next
        ' invCredit is round(base × (earlier + current)) minus round(base × earlier). Example:
        ' base 1000 with earlier and current fractions of one third each gives 666.67 - 333.33 =
        ' 333.34, so three such returns total exactly 1000.
        invCredit = Decimal.Round((originalDue - recoverable) * (returnedInput + returnedCost), 2,
            MidpointRounding.AwayFromZero) - Decimal.Round((originalDue - recoverable) * returnedInput, 2,
            MidpointRounding.AwayFromZero)
        ' Same windowed rounding applied to the recoverable tax; with recoverable 110 and the
        ' thirds above, 73.33 - 36.67 = 36.66.
        Dim taxCredit = Decimal.Round(recoverable * (returnedInput + returnedCost), 2,
            MidpointRounding.AwayFromZero) - Decimal.Round(recoverable * returnedInput, 2,
            MidpointRounding.AwayFromZero)
        Dim net = AccountingAutomationHelper.RequiredNumber(h, "GrandTotal")
        If net <= 0 Then Throw New ApplicationException("صافي مرتجع الشراء غير موجب.")
        Dim mode = Convert.ToString(h("PaymentMode")).Trim, counter As Integer
        ' The listed payment-mode texts settle against the supplier's account; any other mode
        ' needs a finance account.
        If mode = "آجل" OrElse mode = "اجل" OrElse mode = "أجل" OrElse mode = "تعاقد" Then
            counter = AccountingPartyAccountHelper.PartyAccount(cmd, "SUPPLIER", SupplierOf(purchase.Rows(0)))
        ElseIf Not IsDBNull(h("FinanceAccountID")) Then
            counter = AccountingAutomationHelper.AutoFinance(cmd, CInt(h("FinanceAccountID")))
        Else
            Throw New ApplicationException("حدد حساب استلام مرتجع الشراء أو السداد الآجل.")
        End If
        ' The counter account takes the positive return total; inventory and input tax are
        ' reduced; the STOCKLOSS line makes the four lines sum to zero.
        AccountingAutomationHelper.AutoLine(lines, counter, net, "تسوية مرتجع الشراء")
        AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"),
            -invCredit, "استبعاد تكلفة البضاعة المرتجعة")
        If taxCredit > 0 Then AccountingAutomationHelper.AutoLine(lines,
            AccountingAutomationHelper.AutoRole(cmd, "INPUTTAX"), -taxCredit, "عكس المدخلات المرتجعة")
        AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "STOCKLOSS"),
            invCredit + taxCredit - net, "فرق تسوية تكلفة مرتجع شراء")
    End Sub

    ''' <summary>
    ''' Returns 0 when the column is missing or NULL. Val reads only the leading numeric part of the
    ''' text, so non-numeric text also gives 0.
    ''' </summary>
    Private Function SupplierOf(r As DataRow) As Integer
        If Not r.Table.Columns.Contains("SupplierID") OrElse IsDBNull(r("SupplierID")) Then Return 0
        Return CInt(Val(Convert.ToString(r("SupplierID"))))
    End Function

    ''' <summary>
    ''' A positive EntityID wins. Otherwise the party is looked up by EntityCode, and when neither
    ''' is usable the result is 0.
    ''' </summary>
    Private Function MovementPartyId(cmd As SqlClient.SqlCommand, r As DataRow, side As String, partyType As String) As Integer
        If r.Table.Columns.Contains(side & "EntityID") AndAlso
            Not IsDBNull(r(side & "EntityID")) AndAlso CInt(r(side & "EntityID")) > 0 Then Return CInt(r(side & "EntityID"))
        If Not r.Table.Columns.Contains(side & "EntityCode") OrElse
            IsDBNull(r(side & "EntityCode")) Then Return 0
        Return AccountingPartyAccountHelper.PartyIdByCode(cmd, partyType, Convert.ToString(r(side & "EntityCode")))
    End Function

    ''' <summary>
    ''' CustomerID is treated as a customer code and resolved through the party helper, not used as
    ''' an id.
    ''' </summary>
    Private Function VoucherCustomerId(cmd As SqlClient.SqlCommand, r As DataRow) As Integer
        If Not r.Table.Columns.Contains("CustomerID") OrElse
            IsDBNull(r("CustomerID")) Then Return 0
        Return AccountingPartyAccountHelper.PartyIdByCode(cmd, "CUSTOMER", Convert.ToString(r("CustomerID")))
    End Function

    ''' <summary>
    ''' Compares per-product totals of the document quantity times direction with the summed
    ''' SignedQty of the movements. Equality must be exact and the product sets identical. Example:
    ''' lines of 4 and 6 for product 7 expect +10 on a purchase and -10 on a return.
    ''' </summary>
    Private Sub MatchStock(items As DataTable, field As String, moves As DataTable, direction As Decimal)
        Dim expected As New Dictionary(Of Integer, Decimal)
        Dim actual As New Dictionary(Of Integer, Decimal)
        For Each r As DataRow In items.Rows
            Dim product = CInt(r("ProductID"))
            If Not expected.ContainsKey(product) Then expected.Add(product, 0)
            expected(product) += AccountingAutomationHelper.RequiredNumber(r, field) * direction
        Next
        For Each r As DataRow In moves.Rows
            Dim product = CInt(r("ProductID"))
            If Not actual.ContainsKey(product) Then actual.Add(product, 0)
            actual(product) += AccountingAutomationHelper.RequiredNumber(r, "SignedQty")
        Next
        If expected.Count <> actual.Count Then Throw New ApplicationException("أصناف المخزون لا تطابق المستند.")
        For Each p In expected
            If Not actual.ContainsKey(p.Key) OrElse actual(p.Key) <> p.Value Then Throw New ApplicationException("كميات المخزون لا تطابق المستند.")
        Next
    End Sub

    Private Sub BuildMovement(cmd As SqlClient.SqlCommand, r As DataRow,
        lines As List(Of AccountingJournalLine), snapshots As List(Of DataTable))
        ' Movements touching a currency side return with no lines here; FXCASH is its own source
        ' in AccountingSources.
        If Convert.ToString(r("FromTypeKey")).Trim.ToUpperInvariant = "CURRENCY" OrElse Convert.ToString(r("ToTypeKey")).Trim.ToUpperInvariant = "CURRENCY" Then Return
        Dim purchase = AccountingAutomationHelper.AutoRead(cmd, "SELECT ST_ID FROM dbo.Stock WHERE FinanceMovementID=@id")
        snapshots.Add(purchase)
        ' A movement linked to a purchase is the purchase payment, already posted by
        ' BuildPurchase, so it adds no lines.
        If purchase.Rows.Count > 0 Then Return
        If Convert.ToString(r("Reason")).StartsWith("فاتورة مشتريات رقم ", StringComparison.Ordinal) Then _
            Throw New ApplicationException("دفعة شراء لم يكتمل ربطها بفاتورتها؛ لن تقيد كمصروف.")
        Dim amount = AccountingAutomationHelper.RequiredNumber(r, "Amount")
        ' The amount must be positive and have no more than two decimals; 10.005 fails because
        ' rounding changes it.
        If amount <= 0 OrElse Decimal.Round(amount, 2) <> amount Then _
            Throw New ApplicationException("مبلغ الحركة يجب أن يكون موجبًا بمنزلتين.")
        ' A notice on the To side is replaced by a counter account chosen from the From party as
        ' debit; a notice on the From side is replaced using the To party as credit. Example: From
        ' SAFE to a notice debits CASH-SHORTAGE and credits the cash account.
        Dim priorNotice = IsAccountNoticeSide(r, "To")
        Dim priorNoticeCounter = If(priorNotice, AccountNoticeCounterAccount(cmd, r, True, "From"), 0)
        Dim receivingAccount = If(priorNotice, priorNoticeCounter, MovementSide(cmd, r, "To"))
        Dim priorNoticeSource = IsAccountNoticeSide(r, "From")
        Dim priorNoticeSourceCounter = If(priorNoticeSource, AccountNoticeCounterAccount(cmd, r, False, "To"), 0)
        Dim sourceAccount = If(priorNoticeSource, priorNoticeSourceCounter, MovementSide(cmd, r, "From"))
        AccountingAutomationHelper.AutoLine(lines, receivingAccount, amount, Convert.ToString(r("Reason")))
        AccountingAutomationHelper.AutoLine(lines, sourceAccount, -amount, Convert.ToString(r("Reason")))
    End Sub

    ''' <summary>
    ''' Maps one side of a movement to an account. Cash types use the finance account of the entity
    ''' id, customers and suppliers their party accounts, and employees payroll, commission or the
    ''' employee role. OTHER must name exactly one operating expense. Unknown types throw.
    ''' </summary>
    Friend Function MovementSide(cmd As SqlClient.SqlCommand, r As DataRow, side As String) As Integer
        Select Case Convert.ToString(r(side & "TypeKey")).Trim.ToUpperInvariant
            Case "SAFE", "POS_POINT", "BANK", "EWALLET"
                Return AccountingAutomationHelper.AutoFinance(cmd, CInt(r(side & "EntityID")))
            Case "CUSTOMER"
                Return AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", MovementPartyId(cmd, r, side, "CUSTOMER"))
            Case "SUPPLIER"
                Return AccountingPartyAccountHelper.PartyAccount(cmd, "SUPPLIER", MovementPartyId(cmd, r, side, "SUPPLIER"))
            Case "EMPLOYEE"
                ' Salary payment and salary settlement go to the PAYROLL role, and the commission
                ' reason to a category 5 system account; other employee movements use the EMPLOYEE
                ' role.
                If Convert.ToString(r("Reason")) = "صرف مرتب" OrElse Convert.ToString(r("OperationName")) = "تسوية مرتب" Then Return AccountingAutomationHelper.AutoRole(cmd, "PAYROLL")
                If Convert.ToString(r("Reason")).Trim = CommissionPaymentReason Then _
                    Return SystemAccount(cmd, "COMMISSION-EXP", "عمولات المناديب", 5)
                Return AccountingAutomationHelper.AutoRole(cmd, "EMPLOYEE")
            Case "OTHER"
                ' The parameter name carries the side, so both sides of a movement can be resolved
                ' on the same command without a duplicate-parameter error.
                cmd.Parameters.AddWithValue("@expense" & side, Convert.ToString(r(side & "EntityName")))
                cmd.CommandText = "SELECT COUNT(*) FROM dbo.OperatingExpense WHERE ExpenseName=@expense" & side
                If CInt(cmd.ExecuteScalar) <> 1 Then Throw New ApplicationException(
                    "طرف أخرى غير معرف كمصروف؛ يلزم قيد يدوي بتصنيفه الصحيح.")
                ' The payroll expense item name is redirected to the PAYROLL role, not to its own
                ' expense account.
                If Convert.ToString(r(side & "EntityName")).Trim = PayrollExpenseItemName Then
                    Return AccountingAutomationHelper.AutoRole(cmd, "PAYROLL")
                End If
                Dim expenseAccount = AccountingPartyAccountHelper.ExpenseIdByName(cmd,
                    Convert.ToString(r(side & "EntityName")))
                If expenseAccount <= 0 Then Throw New ApplicationException(
                    "بند المصروف غير موجود: " & Convert.ToString(r(side & "EntityName")))
                Return AccountingPartyAccountHelper.PartyAccount(cmd, "EXPENSE", expenseAccount)
            Case Else
                Throw New ApplicationException("حركة بلا طرف محاسبي معروف؛ راجع إشعار الإضافة أو الخصم.")
        End Select
    End Function


    ''' <summary>
    ''' Builds two-line entries for DISCOUNTNOTE, RECEIPT, PAYMENT and VOUCHER. The cash account
    ''' comes from the document's shift cash point. A RECEIPT debits cash and credits the customer;
    ''' PAYMENT and VOUCHER credit cash and debit the supplier or the expense account with id 0.
    ''' Example: a payment of 300 gives cash -300 and supplier +300.
    ''' </summary>
    Private Sub BuildLegacyVoucher(cmd As SqlClient.SqlCommand, kind As String, r As DataRow,
        lines As List(Of AccountingJournalLine), snapshots As List(Of DataTable))
        If kind = "DISCOUNTNOTE" Then
            Dim discountAmount = AccountingAutomationHelper.RequiredNumber(r, "Amount")
            If discountAmount <= 0 Then Throw New ApplicationException("قيمة إشعار الخصم غير موجبة.")
            ' الخصم المسموح لا يحدث حركة صندوق، فيُقيد مصروقا مقابل تخفيض المديونية.
            AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "DISCOUNT"),
                discountAmount, "خصم مسموح به للعميل")
            ' No cash or shift is involved, so the note returns before the shift checks below.
            AccountingAutomationHelper.AutoLine(lines,
                AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", VoucherCustomerId(cmd, r)),
                -discountAmount, "تخفيض مديونية العميل دون حركة نقدية")
            Return
        End If
        If kind = "PAYMENT" OrElse kind = "RECEIPT" Then
            Dim paymentMode = Convert.ToString(r("PaymentMode")).Trim
            ' Only the listed cash payment-mode texts are accepted, because the cash account is
            ' taken from the shift, not from the document.
            If paymentMode <> "نقدا" AndAlso paymentMode <> "نقدي" AndAlso paymentMode <> "نقدى" Then _
                Throw New ApplicationException("السند غير نقدي؛ يلزم تحديد الحساب المالي بدل افتراض حساب الوردية.")
        End If
        If IsDBNull(r("ShiftID")) Then Throw New ApplicationException("السند بلا وردية تحدد الحساب النقدي.")
        cmd.Parameters.AddWithValue("@shift", CInt(r("ShiftID")))
        Dim shift = AccountingAutomationHelper.AutoRead(cmd, "SELECT CashPointID FROM dbo.PosShift WHERE ShiftID=@shift")
        snapshots.Add(shift)
        If shift.Rows.Count <> 1 Then Throw New ApplicationException("وردية السند غير موجودة.")
        Dim cash = AccountingAutomationHelper.AutoFinance(cmd, CInt(shift.Rows(0)(0)))
        ' VOUCHER uses GrandTotal; the other kinds use Amount.
        Dim amount = AccountingAutomationHelper.RequiredNumber(r, If(kind = "VOUCHER", "GrandTotal", "Amount"))
        If amount <= 0 Then Throw New ApplicationException("مبلغ سند غير موجب.")
        Dim direction = If(kind = "RECEIPT", 1D, -1D)
        Dim counter = If(kind = "PAYMENT", AccountingPartyAccountHelper.PartyAccount(cmd, "SUPPLIER", SupplierOf(r)),
            If(kind = "RECEIPT", AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", VoucherCustomerId(cmd, r)),
            AccountingPartyAccountHelper.PartyAccount(cmd, "EXPENSE", 0)))
        AccountingAutomationHelper.AutoLine(lines, cash, amount * direction, "الحساب النقدي للسند")
        AccountingAutomationHelper.AutoLine(lines, counter, -amount * direction, "الطرف المقابل للسند")
    End Sub

    ''' <summary>
    ''' Values a stock adjustment from its saved valuation. Movements already inside the counted
    ''' opening and migration opening references are skipped. The inventory change is set against
    ''' CAPITAL for type 6, and otherwise against STOCKLOSS or STOCKGAIN. Example: SignedQty -3 with
    ''' value -45 gives inventory -45 and STOCKLOSS +45.
    ''' </summary>
    Private Sub BuildStockValue(cmd As SqlClient.SqlCommand, r As DataRow,
        lines As List(Of AccountingJournalLine), snapshots As List(Of DataTable))
        If AccountingAutomationHelper.RequiredNumber(r, "SignedQty") = 0 Then Return
        ' Counts the movement when it falls within the counted opening: type 5 or 6, not after
        ' LastMovementID, and dated before the day after StartDate, so the whole start day is
        ' included.
        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingCountOpening','U') IS NULL SELECT 0 ELSE SELECT COUNT(*) " &
            "FROM dbo.AccountingCountOpening o JOIN dbo.StockMovement s ON s.MovementID=@id " &
            "WHERE o.ID=1 AND s.MovementID<=o.LastMovementID AND s.MovementType IN(5,6) " &
            "AND s.MovementDate<DATEADD(day,1,o.StartDate)"
        If CInt(cmd.ExecuteScalar) > 0 Then Return
        If CInt(r("MovementType")) = 6 Then
            If r.Table.Columns.Contains("ReferenceNo") Then
                Dim reference = Convert.ToString(r("ReferenceNo"))
                If reference = "DATA-MIGRATION-OPENING" OrElse
                    reference.StartsWith("LEGACY-TEMP-STOCK", StringComparison.Ordinal) Then Return
            End If
            ' Other type 6 movements post as capital only when ZeroOpening is set; otherwise they
            ' throw so the opening stock is not posted twice.
            cmd.CommandText = "SELECT ZeroOpening FROM dbo.AccountingAutomation WHERE ID=1"
            If Not CBool(cmd.ExecuteScalar) Then Throw New ApplicationException(
                "افتتاحي المخزون يعالج ضمن الأرصدة المنقولة؛ لا يرحل كرأس مال مرة ثانية.")
        End If
        Dim values = AccountingAutomationHelper.AutoRead(cmd, "SELECT * FROM dbo.AccountingStockValue WHERE MovementID=@id")
        snapshots.Add(values)
        If values.Rows.Count <> 1 Then Throw New ApplicationException(
            "حركة مخزون بلا تقييم محفوظ وقت التنفيذ؛ يلزم مراجعة تكلفة التسوية.")
        Dim value = CDec(values.Rows(0)("SignedValue"))
        ' A zero value, or a sign that differs from the quantity's, throws instead of posting.
        If value = 0 OrElse Math.Sign(value) <> Math.Sign(AccountingAutomationHelper.RequiredNumber(r, "SignedQty")) Then _
            Throw New ApplicationException("تقييم المخزون لا يطابق اتجاه الكمية.")
        AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, "INVENTORY"), value, "تقييم حركة المخزون")
        Dim counter = If(CInt(r("MovementType")) = 6, "CAPITAL", If(value < 0, "STOCKLOSS", "STOCKGAIN"))
        AccountingAutomationHelper.AutoLine(lines, AccountingAutomationHelper.AutoRole(cmd, counter), -value,
            If(counter = "CAPITAL", "إدخال مخزون كرأس مال", "فرق جرد المخزون"))
    End Sub
End Module
