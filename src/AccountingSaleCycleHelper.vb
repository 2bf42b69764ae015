' Re-aligns the accounting entries of one sale invoice and its returns with the current source
' data, working as an automatic user inside one serializable transaction. A return is first
' resolved to its invoice, and then the whole invoice family is reconciled. The sale method takes
' a per-invoice application lock, reads the invoice, its returns and the latest posted revisions,
' and hashes a snapshot of the source tables. It stops early when the stored family hash still
' matches. Otherwise it reverses the sale and the return postings, reposts what is still complete,
' and stores the new hash; an exception leaves the transaction uncommitted, so the work is rolled
' back.
Imports System.Data.SqlClient

Public Module AccountingSaleCycleHelper
    ''' <summary>
    ''' AutoUser marks reversals made by this module; a reversal recorded by any other user blocks
    ''' the automatic path.
    ''' </summary>
    Const AutoUser As String = "AUTO-ACCOUNTING", CorrectionReason As String = "مطابقة تلقائية لتعديل أو إلغاء البيع ومرتجعاته"
    Public Sub ReconcileAutomaticReturn(cs As String, returnId As Integer)
        ' UNION removes duplicates, so the lookup yields one row when the return table and the
        ' posting record agree on the invoice, and two rows when they disagree. Two rows and no
        ' rows are both rejected.
        Dim v = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT SalesID AS InvoiceID FROM dbo.SalesReturn WHERE SR_ID=@id UNION SELECT InvoiceID FROM dbo.AccountingReturnPosting WHERE ReturnID=@id", New SqlParameter("@id", returnId))
        If v.Rows.Count <> 1 Then Throw New ApplicationException("مصدر المرتجع غير موجود أو تغيرت الفاتورة المرتبطة به؛ يلزم مراجعة الربط.")
        ReconcileAutomaticSale(cs, CInt(v.Rows(0)(0)))
    End Sub
    Public Sub ReconcileAutomaticSale(cs As String, invoiceId As Integer)
        If invoiceId <= 0 Then Throw New ArgumentException("معرف فاتورة غير صالح.")
        Using cn As New SqlConnection(cs)
            ' The lock is keyed on the invoice and owned by the transaction. Concurrent
            ' reconciliations of the same invoice wait up to three seconds and then fail instead
            ' of interleaving, and the lock is released on commit or rollback.
            cn.Open() : Using tx = cn.BeginTransaction(IsolationLevel.Serializable) : Using c = New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW; DECLARE @r int; EXEC @r=sp_getapplock @Resource=@lock,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000; IF @r<0 THROW 50001,N'الفاتورة قيد المعالجة.',1;", cn, tx)
                c.Parameters.AddWithValue("@lock", "AccountingSale:" & invoiceId.ToString()) : c.ExecuteNonQuery()
                If Not AccountingAutomationHelper.AccountingOpeningReady(c) Then Throw New ApplicationException("اعتمد بداية المحاسبة أولًا.")
                c.Parameters.AddWithValue("@invoice", invoiceId)
                Dim invoice = AccountingAutomationHelper.AutoRead(c, "SELECT * FROM dbo.InvoiceInfo WHERE Inv_ID=@invoice")
                Dim returns = AccountingAutomationHelper.AutoRead(c, "SELECT * FROM dbo.SalesReturn WHERE SalesID=@invoice ORDER BY SR_ID")
                ' The original posting counts as revision 1 and is merged with the corrections.
                ' TOP(1) by descending revision keeps only the newest, together with any reversal
                ' journal and who created it and when.
                Dim saleHistory = AccountingAutomationHelper.AutoRead(c, "SELECT TOP(1) p.*,r.ReversalJournalID,j.EntryDate,rj.CreatedBy AS ReversedBy,rj.EntryDate AS ReversedAt FROM (SELECT InvoiceID,1 AS RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesPosting UNION ALL SELECT InvoiceID,RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrection) p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID LEFT JOIN (SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesReversal UNION ALL SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrectionReversal) r ON r.OriginalJournalID=p.JournalID LEFT JOIN dbo.AccountingJournal rj ON rj.JournalID=r.ReversalJournalID WHERE p.InvoiceID=@invoice ORDER BY p.RevisionNo DESC")
                ' NOT EXISTS keeps, per ReturnID, only the revision with no higher one, so each
                ' return contributes its latest posting and any reversal of it.
                Dim returnHistory = AccountingAutomationHelper.AutoRead(c, "SELECT p.*,r.ReversalJournalID,j.EntryDate,rj.CreatedBy AS ReversedBy,rj.EntryDate AS ReversedAt FROM (SELECT v.* FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) v WHERE NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo)) p JOIN dbo.AccountingJournal j ON j.JournalID=p.JournalID LEFT JOIN (SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal) r ON r.OriginalJournalID=p.JournalID LEFT JOIN dbo.AccountingJournal rj ON rj.JournalID=r.ReversalJournalID WHERE p.InvoiceID=@invoice ORDER BY p.ReturnID DESC")
                ' These tables go to the snapshot in this order, followed by the six queries
                ' below. Reordering them would change every computed hash, so every invoice would
                ' stop matching its stored family hash.
                Dim snapshotTables As New List(Of DataTable) From {invoice, returns}
                Dim snapshotQueries = {"SELECT i.*,p.IsServiceProduct AS CurrentIsService FROM dbo.Invoice_Product i LEFT JOIN dbo.Product p ON p.PID=i.ProductID WHERE i.InvoiceID=@invoice",
                    "SELECT p.*,m.AccountID AS MappedAccountID FROM dbo.Invoice_Payment p LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=p.FinanceAccountID WHERE InvoiceID=@invoice",
                    "SELECT d.* FROM dbo.SalesReturn_Join d JOIN dbo.SalesReturn r ON r.SR_ID=d.SalesReturnID WHERE r.SalesID=@invoice",
                    "SELECT m.* FROM dbo.StockMovement m WHERE (m.MovementType=1 AND m.ReferenceID=@invoice) OR (m.MovementType=2 AND m.ReferenceID IN(SELECT SR_ID FROM dbo.SalesReturn WHERE SalesID=@invoice))",
                    "SELECT m.RoleKey,COALESCE(al.OriginalAccountID,m.AccountID) AS AccountID,a.IsActive,CASE WHEN m.RoleKey IN('SUPPLIERS','CUSTOMERS','EXPENSE') THEN CAST(0 AS bit) ELSE a.IsGroup END AS IsGroup,a.Category FROM dbo.AccountingSalesMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID LEFT JOIN dbo.AccountingPartyRoleAlias al ON al.RoleKey=m.RoleKey",
                    "SELECT m.*,a.IsActive,a.IsGroup,a.Category FROM dbo.AccountingFinanceMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID"}
                For Each q In snapshotQueries
                    snapshotTables.Add(AccountingAutomationHelper.AutoRead(c, q))
                Next
                ' Expects the cutover row ID=1 to exist; its start date is part of the hashed
                ' snapshot.
                Dim cut = AccountingAutomationHelper.AutoRead(c, "SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1")
                Dim saleHash = AccountingSalesPostingHelper.SalesSnapshotHash(AccountingSalesPostingHelper.SalesSnapshot(CDate(cut.Rows(0)(0)), snapshotTables.ToArray()))
                ' UPDLOCK with HOLDLOCK keeps the family row, or the range where it would be,
                ' locked until the transaction ends.
                Dim family = AccountingAutomationHelper.AutoRead(c, "SELECT SourceHash FROM dbo.AccountingSaleFamily WITH(UPDLOCK,HOLDLOCK) WHERE InvoiceID=@invoice")
                ' Manual reversals are checked before the hash shortcut, so such an invoice fails
                ' even when its data is unchanged.
                For Each hist In {saleHistory, returnHistory}
                    For Each h As DataRow In hist.Rows
                        If Not IsDBNull(h("ReversalJournalID")) AndAlso Convert.ToString(h("ReversedBy")) <> AutoUser Then Throw New ApplicationException("يوجد عكس يدوي؛ استكمل اعتماده يدويًا قبل المطابقة التلقائية.")
                    Next
                Next
                ' When the snapshot is unchanged there is nothing to redo, and the commit only
                ' ends the transaction and releases its locks.
                If family.Rows.Count = 1 AndAlso CStr(family.Rows(0)(0)) = saleHash Then tx.Commit() : Return
                ' A missing invoice or workflow state 2 means nothing should stay posted. State 1
                ' is reposted, and any other state throws.
                Dim nonePosted = invoice.Rows.Count = 0
                If Not nonePosted Then
                    Dim ws = AccountingAutomationHelper.RequiredNumber(invoice.Rows(0), "WorkflowState") : nonePosted = ws = 2 : If ws <> 1 AndAlso Not nonePosted Then Throw New ApplicationException("البيع غير مكتمل؛ لن تعكس قيوده أثناء التحرير أو التعليق.")
                End If
                ' The effective day is the latest of today, every existing journal and reversal
                ' date, the invoice date and every return date, so new entries are never dated
                ' before what they undo. For example, today on the 10th with a sale journal dated
                ' the 12th gives the 12th.
                Dim effective = Date.Today
                For Each h In {saleHistory, returnHistory}
                    For Each i As DataRow In h.Rows
                        effective = LaterDay(effective, CDate(i("EntryDate"))) : If Not IsDBNull(i("ReversedAt")) Then effective = LaterDay(effective, CDate(i("ReversedAt")))
                    Next
                Next
                If invoice.Rows.Count = 1 Then effective = LaterDay(effective, CDate(invoice.Rows(0)("InvoiceDate")))
                For Each ret As DataRow In returns.Rows : effective = LaterDay(effective, CDate(ret("Date"))) : Next
                Dim saleResult As DataTable = Nothing
                ' This call passes no hash, user or reversal, and its result carries the current
                ' SourceHash in ExtendedProperties. That hash decides below whether the sale must
                ' be redone and is then passed back when reposting.
                If Not nonePosted Then saleResult = AccountingSalesReviewHelper.ProcessAccountingSaleInTransaction(cn, tx, invoiceId, True, True, Nothing, Nothing, 0, Nothing, Nothing, True)
                ' This is true when there is no sale history, when nothing should stay posted, or
                ' when the latest posting was reversed or its hash differs from the fresh one.
                ' Only an unreversed posting with a matching hash leaves it false.
                Dim salePostedBySystem = If(saleHistory.Rows.Count = 0, True, nonePosted)
                If Not nonePosted AndAlso saleHistory.Rows.Count = 1 Then salePostedBySystem = Not IsDBNull(saleHistory.Rows(0)("ReversalJournalID")) OrElse CStr(saleHistory.Rows(0)("SourceHash")) <> CStr(saleResult.ExtendedProperties("SourceHash"))
                Dim returnReversals As New Dictionary(Of Integer, Integer)
                For Each r As DataRow In returnHistory.Rows
                    ' Every return's latest posting is reversed on the effective day, or its
                    ' existing reversal is reused. The reversal journal is kept per return to pass
                    ' when reposting.
                    Dim returnId = CInt(r("ReturnID")) : returnReversals.Add(returnId, If(IsDBNull(r("ReversalJournalID")), AccountingReturnReversalHelper.ReverseReturnInTransaction(cn, tx, returnId, CInt(r("JournalID")), effective, CorrectionReason, AutoUser), CInt(r("ReversalJournalID"))))
                Next
                Dim saleReversal As Integer = 0
                If saleHistory.Rows.Count = 1 AndAlso salePostedBySystem Then
                    ' Reverses the sale's latest posting unless it already has a reversal, whose
                    ' journal is then reused.
                    Dim s = saleHistory.Rows(0) : saleReversal = If(IsDBNull(s("ReversalJournalID")), AccountingSalesPostingHelper.ReverseSaleInTransaction(cn, tx, invoiceId, CInt(s("JournalID")), effective, CorrectionReason, AutoUser), CInt(s("ReversalJournalID")))
                End If
                If Not nonePosted Then
                    ' Reposts the sale with the fresh hash and the reversal journal; the effective
                    ' day is passed only when a reversal exists.
                    If salePostedBySystem Then AccountingSalesReviewHelper.ProcessAccountingSaleInTransaction(cn, tx, invoiceId, True, True, CStr(saleResult.ExtendedProperties("SourceHash")), AutoUser, saleReversal, If(saleReversal > 0, effective, CType(Nothing, Date?)), CorrectionReason, True)
                    For Each ret As DataRow In returns.Rows
                        Dim returnId = CInt(ret("SR_ID")), child As Integer = 0
                        returnReversals.TryGetValue(returnId, child)
                        ' The base day is the sale journal's day, or the invoice date when the
                        ' sale was never posted.
                        Dim baseDay = If(saleHistory.Rows.Count = 0, CDate(invoice.Rows(0)("InvoiceDate")).Date, CDate(saleHistory.Rows(0)("EntryDate")).Date)
                        ' A return keeps its own dating (null postDay) only when neither it nor
                        ' the sale was reversed and it is not dated before the base day. Otherwise
                        ' it posts on the effective day.
                        Dim postDay = If(child <= 0 AndAlso saleReversal <= 0 AndAlso CDate(ret("Date")).Date >= baseDay, CType(Nothing, Date?), effective)
                        ' The same two-step pattern as for the sale: the first call yields the
                        ' SourceHash that the second call posts with.
                        Dim returnResult = AccountingReturnReviewHelper.ProcessAccountingReturnInTransaction(cn, tx, returnId, True, True, Nothing, Nothing, 0, postDay, Nothing)
                        AccountingReturnReviewHelper.ProcessAccountingReturnInTransaction(cn, tx, returnId, True, True, CStr(returnResult.ExtendedProperties("SourceHash")), AutoUser, child, postDay, CorrectionReason)
                    Next
                End If
                ' The stored hash is the one computed before reposting, so the next call with
                ' unchanged data returns at the shortcut.
                c.Parameters.AddWithValue("@hash", saleHash)
                c.CommandText = "UPDATE dbo.AccountingSaleFamily SET SourceHash=@hash,LastReconciled=GETDATE() WHERE InvoiceID=@invoice; IF @@ROWCOUNT=0 INSERT dbo.AccountingSaleFamily(InvoiceID,SourceHash) VALUES(@invoice,@hash);"
                c.ExecuteNonQuery() : tx.Commit()
            End Using : End Using
        End Using
    End Sub
    ''' <summary>
    ''' Compares date parts only and returns the later date without its time; on a tie the first
    ''' argument's date is returned.
    ''' </summary>
    Private Function LaterDay(a As Date, b As Date) As Date
        Return If(a.Date >= b.Date, a.Date, b.Date)
    End Function
End Module
