''' <summary>
''' Checks a sales return against its original sale, stock movements and cutover date, and turns it
''' into a review table or a posted return journal. The three public entry points funnel into
''' ProcessAccountingReturn, which opens a serializable transaction and runs
''' ProcessAccountingReturnInTransaction on one shared SqlCommand whose parameters build up step by
''' step. That method first builds check rows with ReviewReturnSnapshot. When allocation is asked
''' for, it replaces them with an allocation from the approved sale journal. In journal-preview mode
''' it then builds the journal and a source hash; when a reviewer is given, it saves the journal
''' only if the hash matches the one the reviewer saw.
''' </summary>
Public Module AccountingReturnReviewHelper

    ''' <summary>
    ''' Asking for a journal preview forces allocation on, because the journal is built from the
    ''' allocation. The reviewer is Nothing here, so no application lock is taken and nothing is
    ''' saved.
    ''' </summary>
    Public Function ReadAccountingReturnReview(ByVal cs As String, ByVal returnId As Integer, Optional ByVal allocateFromApprovedSale As Boolean = False, Optional ByVal journalPreview As Boolean = False) As DataTable
        Return ProcessAccountingReturn(cs, returnId, allocateFromApprovedSale OrElse journalPreview, journalPreview, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Posting needs the hash from an earlier preview. It returns the new journal ID, which the
    ''' save step places in the result's ExtendedProperties.
    ''' </summary>
    Public Function PostReviewedAccountingReturn(ByVal cs As String, ByVal returnId As Integer, ByVal expectedHash As String, ByVal reviewer As String, ByVal reviewed As Boolean) As Integer
        If Not reviewed OrElse String.IsNullOrWhiteSpace(expectedHash) Then Throw New ApplicationException("اعرض قيد المرتجع وراجع التوزيع وطريقة رد المبلغ أولًا.")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Return CInt(ProcessAccountingReturn(cs, returnId, True, True, expectedHash, reviewer).ExtendedProperties("JournalID"))
    End Function

    ''' <summary>
    ''' Same path as posting, plus the previous reversal ID, correction date and reason. A
    ''' correction date also replaces the return's own date in the check against the sale journal
    ''' date.
    ''' </summary>
    Public Function CorrectReviewedAccountingReturn(ByVal cs As String, ByVal returnId As Integer, ByVal expectedHash As String, ByVal previousReversalId As Integer, ByVal correctionDate As Date, ByVal reason As String, ByVal reviewer As String, ByVal reviewed As Boolean) As Integer
        If Not reviewed OrElse String.IsNullOrWhiteSpace(expectedHash) Then Throw New ApplicationException("راجع معاينة القيد المصحح أولًا.")
        If previousReversalId <= 0 Then Throw New ApplicationException("اعرض آخر قيد عكس أولًا.")
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim.Length > 500 Then Throw New ApplicationException("اكتب سبب التصحيح حتى 500 حرف.")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Return CInt(ProcessAccountingReturn(cs, returnId, True, True, expectedHash, reviewer, previousReversalId, correctionDate, reason).ExtendedProperties("JournalID"))
    End Function

    ''' <summary>
    ''' The transaction is committed even for a read-only preview. If any step throws before Commit,
    ''' disposing the transaction rolls back every write and releases the application lock.
    ''' </summary>
    Private Function ProcessAccountingReturn(ByVal cs As String, ByVal returnId As Integer, ByVal allocateFromApprovedSale As Boolean, ByVal journalPreview As Boolean, ByVal expectedHash As String, ByVal reviewer As String, Optional ByVal previousReversalId As Integer = 0, Optional ByVal correctionDate As Date? = Nothing, Optional ByVal correctionReason As String = Nothing) As DataTable
        If returnId <= 0 Then Throw New ApplicationException("أدخل المعرف الداخلي للمرتجع.")
        Using cn As New SqlClient.SqlConnection(cs)
            cn.Open()
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim table = ProcessAccountingReturnInTransaction(cn, tx, returnId, allocateFromApprovedSale, journalPreview, expectedHash, reviewer, previousReversalId, correctionDate, correctionReason)
                tx.Commit()
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Callers must supply an open connection and its active transaction. A non-Nothing reviewer
    ''' switches on locking and saving.
    ''' </summary>
    Friend Function ProcessAccountingReturnInTransaction(ByVal cn As SqlClient.SqlConnection, ByVal tx As SqlClient.SqlTransaction, ByVal returnId As Integer, ByVal allocateFromApprovedSale As Boolean, ByVal journalPreview As Boolean, ByVal expectedHash As String, ByVal reviewer As String, Optional ByVal previousReversalId As Integer = 0, Optional ByVal correctionDate As Date? = Nothing, Optional ByVal correctionReason As String = Nothing) As DataTable
        If returnId <= 0 Then Throw New ApplicationException("أدخل المعرف الداخلي للمرتجع.")
            ' LOCK_TIMEOUT and DEADLOCK_PRIORITY stay in force on the session for every later
            ' statement reusing this command. The cutover row must exist before anything else
            ' runs.
            Using cmd As New SqlClient.SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW; SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1", cn, tx)
                cmd.CommandTimeout = 15
                Dim start = cmd.ExecuteScalar()
                If start Is Nothing Then Throw New ApplicationException("احفظ خطة البداية أولًا.")
                cmd.Parameters.AddWithValue("@id", returnId)
                ' Locking per sale, not per return, makes all returns of one invoice post one at a
                ' time. Their cumulative allocation and prefix hashes depend on each other.
                If reviewer IsNot Nothing Then
                    cmd.CommandText = "SELECT SalesID FROM dbo.SalesReturn WHERE SR_ID=@id"
                    Dim saleKey = cmd.ExecuteScalar()
                    If saleKey Is Nothing Then Throw New ApplicationException("المرتجع غير موجود.")
                    cmd.Parameters.AddWithValue("@lock", "AccountingSale:" & Convert.ToString(saleKey))
                    ' A negative result from sp_getapplock (timeout or deadlock) is turned into
                    ' error 50001. The lock is owned by the transaction, so it lasts until commit
                    ' or rollback.
                    cmd.CommandText = "DECLARE @r int; EXEC @r=sp_getapplock @Resource=@lock,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000; IF @r<0 THROW 50001,N'الفاتورة قيد المعالجة في جلسة أخرى.',1;"
                    cmd.ExecuteNonQuery()
                End If
                cmd.CommandText = "SELECT h.*,a.AccountID AS MappedAccountID,a.IsActive AS MappedActive,a.IsGroup AS MappedGroup,a.Category AS MappedCategory,f.IsActive AS FinanceActive FROM dbo.SalesReturn h LEFT JOIN dbo.FinanceAccount f ON f.AccountID=h.FinanceAccountID LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=f.AccountID LEFT JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID WHERE h.SR_ID=@id"
                Dim header = ReadReturnTable(cmd)
                If header.Rows.Count <> 1 Then Throw New ApplicationException("المرتجع غير موجود.")
                cmd.Parameters.AddWithValue("@sale", ReturnNumber(header.Rows(0), "SalesID"))
                ' A return already posted against a different invoice is refused rather than
                ' re-reviewed under the new sale.
                cmd.CommandText = "SELECT COUNT(*) FROM dbo.AccountingReturnPosting WHERE ReturnID=@id AND InvoiceID<>@sale"
                If CInt(cmd.ExecuteScalar()) > 0 Then Throw New ApplicationException("تغيرت فاتورة البيع المرتبطة بالمرتجع المعتمد؛ يلزم مراجعة مستقلة.")
                cmd.CommandText = "SELECT * FROM dbo.InvoiceInfo WHERE Inv_ID=@sale"
                Dim sale = ReadReturnTable(cmd)
                If sale.Rows.Count <> 1 Then Throw New ApplicationException("فاتورة البيع الأصلية غير موجودة.")
                cmd.CommandText = "SELECT d.*,p.IsServiceProduct AS CurrentIsService FROM dbo.SalesReturn_Join d LEFT JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.SalesReturnID=@id"
                Dim details = ReadReturnTable(cmd)
                cmd.CommandText = "SELECT * FROM dbo.Invoice_Product WHERE InvoiceID=@sale"
                Dim soldDetails = ReadReturnTable(cmd)
                ' Totals are per product and expiry across every return of this sale, including
                ' this one. If any line lacks BaseReturnQty, the CASE yields NULL, and
                ' ReturnNumber later throws instead of comparing a partial sum.
                cmd.CommandText = "SELECT d.ProductID,d.ExpiryDate,CASE WHEN COUNT(*)=COUNT(d.BaseReturnQty) THEN SUM(d.BaseReturnQty) ELSE NULL END AS ReturnedBase FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@sale GROUP BY d.ProductID,d.ExpiryDate"
                Dim cumulativeReturns = ReadReturnTable(cmd)
                ' Only movement type 2 rows that reference this return are compared with its
                ' lines.
                cmd.CommandText = "SELECT * FROM dbo.StockMovement WHERE MovementType=2 AND ReferenceID=@id"
                Dim returnMovements = ReadReturnTable(cmd)
                Dim review = ReviewReturnSnapshot(header.Rows(0), sale.Rows(0), details, soldDetails, cumulativeReturns, returnMovements, CDate(start))
                ' The original posting counts as revision 1 and corrections carry higher numbers,
                ' so TOP(1) with descending order picks the latest sale journal and any reversal
                ' of it.
                cmd.CommandText = "SELECT TOP(1) p.JournalID,r.ReversalJournalID FROM (SELECT InvoiceID,1 AS RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesPosting UNION ALL SELECT InvoiceID,RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrection) p LEFT JOIN (SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesReversal UNION ALL SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrectionReversal) r ON r.OriginalJournalID=p.JournalID WHERE p.InvoiceID=@sale ORDER BY p.RevisionNo DESC"
                Dim postings = ReadReturnTable(cmd)
                ' The sale is active only when a latest journal exists and has no reversal.
                Dim saleActive = postings.Rows.Count = 1 AndAlso IsDBNull(postings.Rows(0)("ReversalJournalID"))
                review.Rows.Add("قيد البيع الأصلي", If(saleActive, "موجود", "يحتاج مراجعة"), If(saleActive, "آخر قيد بيع: " & Convert.ToString(postings.Rows(0)("JournalID")) & ". يلزم مطابقة توزيع المرتجع مع بيانات القيد المعتمد.", "لا يوجد قيد بيع نشط؛ لا يُنشأ مرتجع آلي فوق افتتاحي أو قيد معكوس."))
                review.Rows.Add("النتيجة", "لم يُنشأ قيد", "الفحص لبيانات التشغيل الحالية. توزيع الخصم والضريبة وتكلفة المرتجع على القيد الأصلي يحتاج مراجعة قبل الترحيل.")
                ' The two rows just added never hold the needs-review status, so only the
                ' snapshot's own failures can block here. The discount/tax row always needs
                ' review, so it and the cost row are allowed through for the allocation to
                ' resolve.
                If allocateFromApprovedSale Then
                    If Not saleActive Then Throw New ApplicationException("توزيع المرتجع يحتاج قيد بيع معتمدًا غير معكوس.")
                    For Each row As DataRow In review.Rows
                        If Convert.ToString(row("الحالة")) = "يحتاج مراجعة" AndAlso Convert.ToString(row("الفحص")) <> "توزيع الخصم والضريبة" AndAlso Convert.ToString(row("الفحص")) <> "تكلفة المرتجع" Then
                            Throw New ApplicationException("راجع نتيجة الفحص أولًا: " & Convert.ToString(row("الفحص")))
                        End If
                    Next
                    Dim basis As DataSet = AccountingReturnAllocationHelper.ReadSalesReturnBasis(cmd, CInt(postings.Rows(0)("JournalID")))
                    cmd.CommandText = "SELECT h.SR_ID AS ReturnID,d.* FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@sale"
                    Dim allReturns = ReadReturnTable(cmd)
                    ' From here, review holds the allocation result rather than the check rows.
                    review = AccountingReturnAllocationHelper.AllocateReturnFromBasis(basis, allReturns, returnId)
                    review.ExtendedProperties("SaleJournalID") = CInt(postings.Rows(0)("JournalID"))

                    If journalPreview Then
                        Dim saleJournalId As Integer = CInt(postings.Rows(0)("JournalID"))
                        Dim basisHeader = basis.Tables("Header").Rows(0)
                        ' Customer and store must match between the approved sale journal basis
                        ' and the current sale and return headers.
                        If ReturnNumber(basisHeader, "CustomerID") <> ReturnNumber(sale.Rows(0), "CustomerID") OrElse ReturnNumber(basisHeader, "StoreID") <> ReturnNumber(header.Rows(0), "StoreID") Then Throw New ApplicationException("عميل أو مخزن المرتجع لا يطابق البيع المعتمد.")
                        cmd.CommandText = "SELECT EntryDate FROM dbo.AccountingJournal WHERE JournalID=@basisJournal"
                        ' The date compared is the correction date if given, else the return date.
                        ' Example: a return dated the 3rd against a sale journal entered on the
                        ' 5th fails.
                        If (If(correctionDate.HasValue, correctionDate.Value.Date, CDate(header.Rows(0)("Date")).Date)) < CDate(cmd.ExecuteScalar()).Date Then Throw New ApplicationException("المرتجع يسبق تاريخ قيد البيع المعتمد.")

                        cmd.CommandText = "SELECT COUNT(*) FROM dbo.Customer WHERE ID=@customer"
                        cmd.Parameters.AddWithValue("@customer", ReturnNumber(basisHeader, "CustomerID"))
                        If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("عميل البيع المعتمد غير موجود.")
                        ' This may rewrite the CUSTOMERS account in the basis Maps table. That
                        ' change then feeds the journal and the hashed snapshot below.
                        UseReturnCustomerAccount(cmd, header.Rows(0), basisHeader, basis.Tables("Maps"))
                        cmd.CommandText = "SELECT SR_ID AS ReturnID,h.* FROM dbo.SalesReturn h WHERE SalesID=@sale"
                        Dim allReturnHeaders = ReadReturnTable(cmd)
                        cmd.CommandText = "SELECT h.SR_ID AS ReturnID,m.* FROM dbo.SalesReturn h JOIN dbo.StockMovement m ON m.ReferenceID=h.SR_ID AND m.MovementType=2 WHERE h.SalesID=@sale"
                        Dim allStockMovements = ReadReturnTable(cmd)
                        ' For each return of this sale, keeps only its highest revision, then
                        ' drops any whose journal has been reversed. What remains is each return's
                        ' currently active posting.
                        cmd.CommandText = "SELECT p.ReturnID,p.PrefixHash FROM (SELECT v.* FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) v WHERE NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo)) p WHERE p.InvoiceID=@sale AND NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal) r WHERE r.OriginalJournalID=p.JournalID)"
                        Dim activeReturnPostings = ReadReturnTable(cmd)
                        For Each activePosting As DataRow In activeReturnPostings.Rows
                            Dim otherReturnId = CInt(activePosting("ReturnID"))
                            ' Each active posting stored a prefix hash over the returns before it.
                            ' Recomputing it from current data and finding a difference means an
                            ' earlier return changed after its allocation was fixed.
                            If Convert.ToString(activePosting("PrefixHash")) <> AccountingReturnPostingHelper.ReturnPrefixHash(CDate(start), otherReturnId, allReturnHeaders, allReturns, allStockMovements) Then Throw New ApplicationException("تغير مرتجع ضمن توزيع معتمد سابقًا؛ يلزم تسوية قبل اعتماد مرتجع آخر.")
                        Next
                        ' Every return of this sale with a lower ID must already hold an active
                        ' posting. For example, return 12 cannot post while return 10 is unposted,
                        ' which keeps the cumulative allocation in ID order.
                        For Each priorHeader As DataRow In allReturnHeaders.Rows
                            Dim priorId = CInt(priorHeader("ReturnID"))
                            If priorId < returnId AndAlso activeReturnPostings.Select("ReturnID=" & priorId.ToString()).Length = 0 Then Throw New ApplicationException("اعتمد المرتجع السابق رقم " & priorId.ToString() & " أولًا لتثبيت التوزيع التراكمي.")
                        Next
                        Dim allocation = review
                        review = AccountingReturnPostingHelper.BuildReturnJournal(header.Rows(0), basis, allocation)
                        Dim prefix = AccountingReturnPostingHelper.ReturnPrefixHash(CDate(start), returnId, allReturnHeaders, allReturns, allStockMovements)
                        ' The snapshot chains the prefix hash, the sale journal ID and the
                        ' serialized header, allocation, journal and maps. Any change to these
                        ' gives a different SourceHash.
                        Dim reviewedSnapshot = prefix & ":" & saleJournalId.ToString() & ":" & AccountingSalesPostingHelper.SalesSnapshot(CDate(start), {header, allocation, review, basis.Tables("Maps")})
                        review.ExtendedProperties("SourceHash") = AccountingSalesPostingHelper.SalesSnapshotHash(reviewedSnapshot)
                        review.ExtendedProperties("SaleJournalID") = saleJournalId
                        ' Saving compares expectedHash with the hash built from current data
                        ' inside the locked transaction, so a preview made against older data is
                        ' refused.
                        If reviewer IsNot Nothing Then
                            review.ExtendedProperties("JournalID") = AccountingReturnPostingHelper.SaveReviewedReturn(cmd, header.Rows(0), review, saleJournalId, reviewedSnapshot, prefix, expectedHash, reviewer, previousReversalId, correctionDate, correctionReason)
                        Else
                            ' In preview mode, reports the return's current posting (latest
                            ' revision with any reversal) without writing anything.
                            cmd.CommandText = "SELECT p.JournalID,p.SourceHash,p.RevisionNo,r.ReversalJournalID FROM (SELECT v.* FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) v WHERE NOT EXISTS(SELECT 1 FROM (SELECT ReturnID,InvoiceID,SaleJournalID,1 AS RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnPosting UNION ALL SELECT ReturnID,InvoiceID,SaleJournalID,RevisionNo,JournalID,SourceHash,PrefixHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrection) n WHERE n.ReturnID=v.ReturnID AND n.RevisionNo>v.RevisionNo)) p LEFT JOIN (SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnReversal UNION ALL SELECT ReturnID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingReturnCorrectionReversal) r ON r.OriginalJournalID=p.JournalID WHERE p.ReturnID=@id"
                            Dim posted = ReadReturnTable(cmd)
                            If posted.Rows.Count = 1 Then
                                review.ExtendedProperties("JournalID") = CInt(posted.Rows(0)("JournalID"))
                                review.ExtendedProperties("RevisionNo") = CInt(posted.Rows(0)("RevisionNo"))
                                If Not IsDBNull(posted.Rows(0)("ReversalJournalID")) Then review.ExtendedProperties("ReversalJournalID") = CInt(posted.Rows(0)("ReversalJournalID"))
                                ' True when the stored hash differs from the one rebuilt now,
                                ' meaning the source data changed after posting.
                                review.ExtendedProperties("ChangedAfterPosting") = Convert.ToString(posted.Rows(0)("SourceHash")) <> Convert.ToString(review.ExtendedProperties("SourceHash"))
                            End If
                        End If
                    End If
                End If
                Return review
            End Using
    End Function

    ''' <summary>
    ''' Acts only for the two credit payment modes and only when exactly one CUSTOMERS map row
    ''' exists. Otherwise the map is left as it came.
    ''' </summary>
    Private Sub UseReturnCustomerAccount(ByVal cmd As SqlClient.SqlCommand, ByVal returnHeader As DataRow, ByVal saleHeader As DataRow, ByVal maps As DataTable)
        Dim mode = Convert.ToString(returnHeader("PaymentMode")).Trim()
        If mode <> "أجل" AndAlso mode <> "تعاقد" Then Return
        Dim found = maps.Select("RoleKey='CUSTOMERS'")
        If found.Length <> 1 Then Return
        ' The command is shared with the caller, so the parameter is added only once and then
        ' reassigned.
        If Not cmd.Parameters.Contains("@frozenCustomerAccount") Then cmd.Parameters.Add("@frozenCustomerAccount", SqlDbType.Int)
        cmd.Parameters("@frozenCustomerAccount").Value = CInt(found(0)("AccountID"))
        cmd.CommandText = "SELECT IsGroup FROM dbo.AccountingAccount WHERE AccountID=@frozenCustomerAccount"
        Dim group = cmd.ExecuteScalar()
        If group Is Nothing Then Return
        ' A plain account that is not a converted role account is kept. Group or converted
        ' accounts are swapped for the customer's own party account.
        If Not CBool(group) AndAlso Not AccountingPartyAccountHelper.IsConvertedRoleAccount(cmd, CInt(found(0)("AccountID"))) Then Return
        Dim platformCustomerId As Integer = 0
        ' PlatformCustomerID wins when it is present and positive. Otherwise the sale's CustomerID
        ' is used.
        If saleHeader.Table.Columns.Contains("PlatformCustomerID") AndAlso Not IsDBNull(saleHeader("PlatformCustomerID")) Then platformCustomerId = CInt(saleHeader("PlatformCustomerID"))
        If platformCustomerId <= 0 Then platformCustomerId = Convert.ToInt32(ReturnNumber(saleHeader, "CustomerID"))
        found(0)("AccountID") = AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", platformCustomerId)
    End Sub

    Private Function ReadReturnTable(ByVal cmd As SqlClient.SqlCommand) As DataTable
        Dim table = New DataTable
        Using da As New SqlClient.SqlDataAdapter(cmd) : da.Fill(table) : End Using
        Return table
    End Function

    ''' <summary>
    ''' False both when the column is absent and when it holds DBNull.
    ''' </summary>
    Private Function ReturnHas(ByVal row As DataRow, ByVal name As String) As Boolean
        Return row.Table.Columns.Contains(name) AndAlso Not IsDBNull(row(name))
    End Function

    ''' <summary>
    ''' Throws, naming the column, rather than defaulting to zero. So any check that reaches a
    ''' missing value stops the whole review instead of just failing.
    ''' </summary>
    Private Function ReturnNumber(ByVal row As DataRow, ByVal name As String) As Decimal
        If Not ReturnHas(row, name) Then Throw New ApplicationException("بيانات المرتجع ناقصة: " & name)
        Return Convert.ToDecimal(row(name))
    End Function

    ''' <summary>
    ''' Lots match on ProductID and ExpiryDate. A null expiry matches only another null, and tables
    ''' lacking the ExpiryDate column throw.
    ''' </summary>
    Private Function SameLot(ByVal a As DataRow, ByVal b As DataRow) As Boolean
        If ReturnNumber(a, "ProductID") <> ReturnNumber(b, "ProductID") Then Return False
        If Not a.Table.Columns.Contains("ExpiryDate") OrElse Not b.Table.Columns.Contains("ExpiryDate") Then Throw New ApplicationException("تاريخ صلاحية الصنف غير متاح للمطابقة.")
        If IsDBNull(a("ExpiryDate")) OrElse IsDBNull(b("ExpiryDate")) Then Return IsDBNull(a("ExpiryDate")) AndAlso IsDBNull(b("ExpiryDate"))
        Return CDate(a("ExpiryDate")) = CDate(b("ExpiryDate"))
    End Function

    ''' <summary>
    ''' Builds check, status and detail columns, one row per check. Per-line flags start false when
    ''' there are no detail lines, so an empty return never passes.
    ''' </summary>
    Public Function ReviewReturnSnapshot(ByVal header As DataRow, ByVal source As DataRow, ByVal details As DataTable, ByVal sold As DataTable, ByVal cumulative As DataTable, ByVal movements As DataTable, ByVal startDate As Date) As DataTable
        Dim t = New DataTable
        t.Columns.Add("الفحص") : t.Columns.Add("الحالة") : t.Columns.Add("التفاصيل")
        Dim add = Sub(name As String, matched As Boolean, detail As String)
                      t.Rows.Add(name, If(matched, "مطابق", "يحتاج مراجعة"), detail)
                  End Sub
        ' The return date must be on or after the cutover date (compared by day) and on or after
        ' the invoice date.
        add("تاريخ المرتجع", ReturnHas(header, "Date") AndAlso CDate(header("Date")) >= startDate.Date AndAlso ReturnHas(source, "InvoiceDate") AndAlso CDate(header("Date")) >= CDate(source("InvoiceDate")), "المرتجع لا يسبق البداية أو فاتورة البيع.")
        ' Only a sale in workflow state 1 passes.
        add("حالة البيع", ReturnNumber(source, "WorkflowState") = 1, "يجب مراجعة أي بيع ملغى أو غير مكتمل.")
        Dim net As Decimal = 0
        Dim netOk As Boolean = details.Rows.Count > 0
        Dim qtyOk As Boolean = details.Rows.Count > 0
        Dim costOk As Boolean = details.Rows.Count > 0
        For Each row As DataRow In details.Rows
            Dim amount As Decimal = ReturnNumber(row, "TotalAmount")
            Dim baseQty As Decimal = ReturnNumber(row, "BaseReturnQty")
            Dim unitQty As Decimal = ReturnNumber(row, "UnitQty")
            net += amount
            netOk = netOk AndAlso amount >= 0
            ' Example: 3 returned units of 12 base units each must show a BaseReturnQty of exactly
            ' 36.
            qtyOk = qtyOk AndAlso baseQty > 0 AndAlso unitQty > 0 AndAlso ReturnNumber(row, "ReturnQty") * unitQty = baseQty

            Dim lots As New List(Of DataRow)
            For Each soldRow As DataRow In sold.Rows
                If SameLot(row, soldRow) Then lots.Add(soldRow)
            Next
            If lots.Count = 0 Then
                qtyOk = False
                costOk = False
            End If
            ' Both the return line and every sold line in the lot must use pricing version 2.
            If unitQty <= 0 OrElse ReturnNumber(row, "CostPrice") <= 0 OrElse ReturnNumber(row, "UnitPricingVersion") <> 2 Then
                costOk = False
            Else
                For Each soldRow As DataRow In lots
                    Dim soldUnit As Decimal = ReturnNumber(soldRow, "UnitQty")
                    ' Costs are compared per base unit. For example, 120 over 12 and 60 over 6
                    ' both give 10 and match. A lot sold at two different unit costs fails.
                    If soldUnit <= 0 OrElse ReturnNumber(soldRow, "UnitPricingVersion") <> 2 OrElse ReturnNumber(row, "CostPrice") / unitQty <> ReturnNumber(soldRow, "CostPrice") / soldUnit Then costOk = False
                Next
            End If

            ' Signed movement quantity for the lot is compared with the sum over all return lines
            ' of that lot. Two lines of the same lot are therefore checked together against their
            ' movements.
            Dim movementQty As Decimal = 0
            For Each movement As DataRow In movements.Rows
                If SameLot(row, movement) Then movementQty += ReturnNumber(movement, "SignedQty")
            Next
            Dim detailQty As Decimal = 0
            For Each detail As DataRow In details.Rows
                If SameLot(row, detail) Then detailQty += ReturnNumber(detail, "BaseReturnQty")
            Next
            qtyOk = qtyOk AndAlso movementQty = detailQty
            ' A product that is now a service, or has no matching product row, fails the cost
            ' check.
            If Not ReturnHas(row, "CurrentIsService") OrElse CBool(row("CurrentIsService")) Then costOk = False
        Next

        ' Example: a lot sold as 24 base units with 30 returned in total across all returns fails
        ' the quantity check.
        For Each row As DataRow In cumulative.Rows
            Dim soldBase As Decimal = 0
            For Each soldRow As DataRow In sold.Rows
                If SameLot(row, soldRow) Then soldBase += ReturnNumber(soldRow, "BaseQty")
            Next
            qtyOk = qtyOk AndAlso ReturnNumber(row, "ReturnedBase") >= 0 AndAlso ReturnNumber(row, "ReturnedBase") <= soldBase
        Next

        ' Every movement must belong to some return lot, enter the return's store, and carry a
        ' positive quantity equal to its signed quantity.
        For Each movement As DataRow In movements.Rows
            Dim matched = False
            For Each detail As DataRow In details.Rows
                If SameLot(detail, movement) Then matched = True
            Next
            qtyOk = qtyOk AndAlso matched AndAlso ReturnNumber(movement, "WarehouseID") = ReturnNumber(header, "StoreID") AndAlso ReturnNumber(movement, "Qty") > 0 AndAlso ReturnNumber(movement, "SignedQty") = ReturnNumber(movement, "Qty")
        Next
        add("صافي المرتجع", netOk AndAlso net = ReturnNumber(header, "GrandTotal"), "مجموع السطور: " & net.ToString("N2") & "؛ يُستخدم الصافي المحفوظ دون إعادة حسابه.")
        add("الكميات والصلاحية والمخزن", qtyOk, "مطابقة حركة الدخول وإجمالي المرتجع لكل صنف وصلاحية مع الكمية المباعة، دون تغيير المخزون.")
        add("تكلفة المرتجع", costOk, "مطابقة تكلفة الوحدة الصغرى مع تفاصيل البيع الحالية. اختلاف التكلفة أو تعدد تكاليف نفس الصنف يحتاج مراجعة؛ الخدمات تحتاج معالجة مستقلة.")

        ' A missing payment mode becomes an empty string, which matches neither the credit modes
        ' nor the cash list.
        Dim mode As String = If(ReturnHas(header, "PaymentMode"), Convert.ToString(header("PaymentMode")).Trim(), "")
        Dim credit As Boolean = mode = "أجل" OrElse mode = "تعاقد"
        If credit Then
            ' Credit returns reduce the customer's balance, so they pass only when no finance
            ' account is set (null or 0).
            add("تسوية المرتجع", Not ReturnHas(header, "FinanceAccountID") OrElse ReturnNumber(header, "FinanceAccountID") = 0, "تخفيض حساب العميل؛ ليس رد نقدية. راجع رصيد العميل وربط حسابه.")
        Else
            Dim cashMode As Boolean = {"نقدي", "توصيل منزلي", "فيزا", "انستاباى", "محفظة", "مختلط"}.Contains(mode)
            ' The mapped account must be positive, active, not a group and in category 1, and its
            ' finance account must be active. A null category throws through ReturnNumber.
            Dim cashOk As Boolean = ReturnHas(header, "MappedAccountID") AndAlso ReturnNumber(header, "MappedAccountID") > 0 AndAlso ReturnHas(header, "MappedActive") AndAlso CBool(header("MappedActive")) AndAlso ReturnHas(header, "MappedGroup") AndAlso Not CBool(header("MappedGroup")) AndAlso ReturnNumber(header, "MappedCategory") = 1 AndAlso ReturnHas(header, "FinanceActive") AndAlso CBool(header("FinanceActive"))
            add("تسوية المرتجع", cashMode AndAlso cashOk, "طريقة الرد: " & mode & "؛ يجب الربط بالحساب الذي صُرف منه المبلغ فعلًا.")
        End If

        ' Added unconditionally with the needs-review status. The allocation path exempts this row
        ' and resolves it from the original journal.
        t.Rows.Add("توزيع الخصم والضريبة", "يحتاج مراجعة", "صافي المرتجع يتضمن أثر خصم الفاتورة. لا تُنسخ حقول الخصم والضريبة من سطر البيع كأنها تخص الكمية المرتجعة؛ يلزم توزيع مرتبط بالقيد الأصلي.")
        Return t
    End Function

End Module
