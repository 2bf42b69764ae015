' Checks a saved sales invoice against accounting rules, builds its revenue and cost journal
' preview, and, when a reviewer or automatic label is given, posts that journal. The public and
' Friend entry points validate their arguments and call ProcessAccountingSale, which opens a
' serializable transaction around ProcessAccountingSaleInTransaction. That method reads the
' accounting start date, locks the invoice when posting, and loads the header, items, payments and
' return count. It then runs ReviewSalesSnapshot, and in preview mode builds revenue lines, cost
' lines and a source hash. Results reach callers through the returned DataTable and its
' ExtendedProperties (SourceHash, JournalID, RevisionNo and others).
Imports System.Data.SqlClient

Public Module AccountingSalesReviewHelper
    ''' <summary>
    ''' Runs a cost-inclusive preview with no reviewer, so nothing is saved and the existing posting
    ''' state is reported instead. The automatic flag makes linked sales returns not block the
    ''' checks.
    ''' </summary>
    Friend Function ReadAutomaticAccountingSale(cs As String, invoiceId As Integer) As DataTable
        Return ProcessAccountingSale(cs, invoiceId, True, True, Nothing, Nothing, automatic:=True)
    End Function
    ''' <summary>
    ''' The hash and the fixed reviewer label make ProcessAccountingSaleInTransaction take the
    ''' invoice lock and call SaveReviewedSalesJournal. The journal ID comes back through
    ''' ExtendedProperties.
    ''' </summary>
    Friend Function PostAutomaticAccountingSale(cs As String, invoiceId As Integer, hash As String) As Integer
        Return CInt(ProcessAccountingSale(cs, invoiceId, True, True, hash, "AUTO-ACCOUNTING", automatic:=True).ExtendedProperties("JournalID"))
    End Function
    ''' <summary>
    ''' Read-only because the reviewer is Nothing. With preview False the result is only the check
    ''' table from ReviewSalesSnapshot. includeCost matters only when preview is True, and
    ''' SourceHash is set only when both are True.
    ''' </summary>
    Public Function ReadAccountingSalesReview(cs As String, invoiceId As Integer, Optional preview As Boolean = False, Optional includeCost As Boolean = False) As DataTable
        Return ProcessAccountingSale(cs, invoiceId, preview, includeCost, Nothing, Nothing)
    End Function
    ''' <summary>
    ''' These guards run before any database work. expectedHash is the SourceHash returned by an
    ''' earlier cost-inclusive preview, and it is passed with the freshly computed snapshot to
    ''' SaveReviewedSalesJournal.
    ''' </summary>
    Public Function PostReviewedAccountingSale(cs As String, invoiceId As Integer, expectedHash As String, reviewer As String, costsAndClassificationReviewed As Boolean) As Integer
        If Not costsAndClassificationReviewed Then Throw New ApplicationException("راجع تكلفة الفاتورة وتصنيف الخدمات قبل الاعتماد.")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        If String.IsNullOrWhiteSpace(expectedHash) Then Throw New ApplicationException("اعرض معاينة الإيراد والتكلفة أولًا.")
        Dim dt = ProcessAccountingSale(cs, invoiceId, True, True, expectedHash, reviewer)
        Return CInt(dt.ExtendedProperties("JournalID"))
    End Function

    ''' <summary>
    ''' Same path as posting, but it also forwards the previous reversal journal, the correction
    ''' date and the reason. The reason is length-checked after trimming, while a whitespace-only
    ''' reason is rejected.
    ''' </summary>
    Public Function CorrectReviewedAccountingSale(cs As String, invoiceId As Integer, expectedHash As String, previousReversalId As Integer, correctionDate As DateTime, reason As String, reviewer As String, costsAndClassificationReviewed As Boolean) As Integer
        If Not costsAndClassificationReviewed OrElse String.IsNullOrWhiteSpace(expectedHash) Then Throw New ApplicationException("اعرض القيد المعدل وراجع التكلفة وتصنيف الخدمات أولًا.")
        If previousReversalId <= 0 Then Throw New ApplicationException("حدد قيد عكس الإصدار السابق من المعاينة.")
        If String.IsNullOrWhiteSpace(reason) OrElse reason.Trim().Length > 500 Then Throw New ApplicationException("أدخل سبب التصحيح حتى 500 حرف.")
        If String.IsNullOrWhiteSpace(reviewer) OrElse reviewer.Length > 150 Then Throw New ApplicationException("اسم المراجع غير صالح.")
        Dim dt = ProcessAccountingSale(cs, invoiceId, True, True, expectedHash, reviewer, previousReversalId, correctionDate, reason)
        Return CInt(dt.ExtendedProperties("JournalID"))
    End Function
    ''' <summary>
    ''' A commit happens only if the inner call returns normally. If an exception escapes, the
    ''' transaction is disposed without a commit and its work is rolled back. Pure previews also
    ''' commit, which releases their locks.
    ''' </summary>
    Private Function ProcessAccountingSale(cs As String, invoiceId As Integer, preview As Boolean, includeCost As Boolean, expectedHash As String, reviewer As String, Optional previousReversalId As Integer = 0, Optional correctionDate As DateTime? = Nothing, Optional correctionReason As String = Nothing, Optional automatic As Boolean = False) As DataTable
        If invoiceId <= 0 Then Throw New ApplicationException("أدخل المعرف الداخلي الصحيح للفاتورة.")
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Serializable isolation keeps the rows read for the snapshot stable until commit, so
            ' the hash that is saved describes the data that was posted.
            Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                Dim dt = ProcessAccountingSaleInTransaction(cn, tx, invoiceId, preview, includeCost, expectedHash, reviewer, previousReversalId, correctionDate, correctionReason, automatic)
                tx.Commit()
                Return dt
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Callers that already own a transaction use this directly. The order of steps matters: start
    ''' date, then the lock, then the reads, so all reads happen under the lock when posting.
    ''' </summary>
    Friend Function ProcessAccountingSaleInTransaction(cn As SqlConnection, tx As SqlTransaction, invoiceId As Integer, preview As Boolean, includeCost As Boolean, expectedHash As String, reviewer As String, Optional previousReversalId As Integer = 0, Optional correctionDate As DateTime? = Nothing, Optional correctionReason As String = Nothing, Optional automatic As Boolean = False) As DataTable
        If invoiceId <= 0 Then Throw New ApplicationException("أدخل المعرف الداخلي الصحيح للفاتورة.")
        ' The SET options make this session give up after 3000 ms on a blocked lock and volunteer
        ' as the deadlock victim. Because the same connection is reused, they stay in force for
        ' every later statement here. The start date comes from the single cutover row with ID 1.
        Using cmd As New SqlCommand("SET LOCK_TIMEOUT 3000; SET DEADLOCK_PRIORITY LOW; SELECT StartDate FROM dbo.AccountingCutover WHERE ID=1", cn, tx)
            cmd.CommandTimeout = 15
            Dim start = cmd.ExecuteScalar()
            ' ExecuteScalar yields Nothing when the row is absent and DBNull when StartDate is
            ' null. Both stop the process.
            If start Is Nothing OrElse IsDBNull(start) Then Throw New ApplicationException("احفظ تاريخ بداية المحاسبة أولًا.")
            ' One command object carries every later query, so @id is added once and reused.
            ' Parameters added later (@lock, @customer, @ownCustomerAccount) accumulate on the
            ' same command.
            cmd.Parameters.AddWithValue("@id", invoiceId)
            If reviewer IsNot Nothing Then
                ' Taken only on posting paths. The lock name is per invoice, so two posts of the
                ' same invoice run one after the other while other invoices proceed. The lock is
                ' owned by the transaction and released at commit or rollback. A negative result,
                ' such as a timeout, raises error 50001.
                cmd.CommandText = "DECLARE @r int; EXEC @r=sp_getapplock @Resource=@lock,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=3000; IF @r<0 THROW 50001,N'الفاتورة قيد الاعتماد في جلسة أخرى؛ أعد المحاولة.',1;"
                cmd.Parameters.AddWithValue("@lock", "AccountingSale:" & invoiceId.ToString())
                cmd.ExecuteNonQuery()
            End If
            cmd.CommandText = "SELECT * FROM dbo.InvoiceInfo WHERE Inv_ID=@id"
            Dim invoice = SalesReadTable(cmd)
            If invoice.Rows.Count <> 1 Then Throw New ApplicationException("الفاتورة غير موجودة.")
            cmd.CommandText = "SELECT * FROM dbo.Invoice_Product WHERE InvoiceID=@id"
            Dim items = SalesReadTable(cmd)
            ' The finance account is the explicit FinanceAccountID or, for method codes 1 or 2
            ' (null counts as 0), the cash point of the invoice's POS shift when that table
            ' exists. The LEFT JOINs keep unmapped payments with null Mapped columns, and
            ' ReviewSalesSnapshot then marks them as needing review.
            cmd.CommandText = "SELECT p.*,a.AccountID AS MappedAccountID,a.IsActive AS MappedActive,a.IsGroup AS MappedGroup,a.Category AS MappedCategory,f.IsActive AS FinanceActive FROM dbo.Invoice_Payment p LEFT JOIN dbo.FinanceAccount f ON f.AccountID=COALESCE(p.FinanceAccountID,CASE WHEN ISNULL(p.PaymentMethodCode,0) IN(1,2) AND OBJECT_ID('dbo.PosShift','U') IS NOT NULL THEN (SELECT ps.CashPointID FROM dbo.InvoiceInfo ii JOIN dbo.PosShift ps ON ps.ShiftID=ii.ShiftID WHERE ii.Inv_ID=p.InvoiceID) END) LEFT JOIN dbo.AccountingFinanceMap m ON m.FinanceAccountID=f.AccountID LEFT JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID WHERE p.InvoiceID=@id"
            Dim payments = SalesReadTable(cmd)
            cmd.CommandText = "SELECT COUNT(*) FROM dbo.SalesReturn WHERE SalesID=@id"
            Dim returns As Integer = CInt(cmd.ExecuteScalar())
            ' For automatic callers, returns are counted as zero so the linked-returns check
            ' passes.
            If automatic Then returns = 0
            ' When preview is False this check table is the whole result.
            Dim dt = ReviewSalesSnapshot(invoice.Rows(0), items, payments, CDate(start), returns)
            If preview Then
                cmd.CommandText = "SELECT m.RoleKey,a.* FROM dbo.AccountingSalesMap m JOIN dbo.AccountingAccount a ON a.AccountID=m.AccountID"
                Dim maps = SalesReadTable(cmd)
                ' A positive balance means a credit sale, so the customer row must exist before a
                ' receivable line can be built.
                If Number(invoice.Rows(0), "Balance") > 0 Then
                    cmd.CommandText = "SELECT COUNT(*) FROM dbo.Customer WHERE ID=@customer"
                    cmd.Parameters.AddWithValue("@customer", Number(invoice.Rows(0), "CustomerID"))
                    If CInt(cmd.ExecuteScalar()) <> 1 Then Throw New ApplicationException("عميل الفاتورة الآجلة غير موجود؛ راجع بيانات العميل.")
                End If
                ' This may replace the CUSTOMERS mapping in memory, so it must run before the
                ' revenue preview reads maps.
                UseInvoiceCustomerAccount(cmd, invoice.Rows(0), maps)
                ' BuildSalesRevenuePreview runs ReviewSalesSnapshot again and throws on any row
                ' needing review. The check table is then replaced by journal lines.
                dt = BuildSalesRevenuePreview(invoice.Rows(0), items, payments, CDate(start), returns, maps)
                If includeCost Then
                    ' CurrentIsService comes from the current product row. The LEFT JOIN leaves it
                    ' null for missing products, which CalculateMatchedSalesCost rejects.
                    cmd.CommandText = "SELECT i.*,p.IsServiceProduct AS CurrentIsService FROM dbo.Invoice_Product i LEFT JOIN dbo.Product p ON p.PID=i.ProductID WHERE i.InvoiceID=@id"
                    Dim productCores = SalesReadTable(cmd)
                    ' Movement type 1 rows that reference this invoice are the sale's stock
                    ' issues, and they are matched item by item against the invoice.
                    cmd.CommandText = "SELECT * FROM dbo.StockMovement WHERE MovementType=1 AND ReferenceID=@id"
                    Dim movements = SalesReadTable(cmd)
                    AppendSalesCostPreview(dt, invoice.Rows(0), productCores, movements, maps)
                    ' The snapshot holds every input table plus the built preview. A change in
                    ' invoice data, mappings, movements or computed lines therefore changes
                    ' SourceHash.
                    Dim snapshot = AccountingSalesPostingHelper.SalesSnapshot(CDate(start), New DataTable() {invoice, items, payments, maps, productCores, movements, dt})
                    dt.ExtendedProperties("SourceHash") = AccountingSalesPostingHelper.SalesSnapshotHash(snapshot)
                    dt.ExtendedProperties("InvoiceID") = invoiceId
                    If reviewer IsNot Nothing Then
                        dt.ExtendedProperties("JournalID") = AccountingSalesPostingHelper.SaveReviewedSalesJournal(cmd, invoiceId, CDate(invoice.Rows(0)("InvoiceDate")), dt, snapshot, expectedHash, reviewer, previousReversalId, correctionDate, correctionReason)
                        ' The return allocation basis is stored only when the save marks that a
                        ' new journal was created.
                        If dt.ExtendedProperties.ContainsKey("NewJournalCreated") Then AccountingReturnAllocationHelper.SaveSalesReturnBasis(cmd, CInt(dt.ExtendedProperties("JournalID")), invoice, productCores, maps, dt)
                    Else
                        ' The first branch unions the original postings (revision 1) with
                        ' corrections, and the second joins any reversal of each journal. The
                        ' highest revision comes first. If the posting table does not exist, no
                        ' result set comes back and state stays empty.
                        cmd.CommandText = "IF OBJECT_ID('dbo.AccountingSalesPosting','U') IS NOT NULL SELECT TOP(1) p.JournalID,p.SourceHash,p.RevisionNo,r.ReversalJournalID FROM (SELECT InvoiceID,1 AS RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesPosting UNION ALL SELECT InvoiceID,RevisionNo,JournalID,SourceHash,SourceSnapshot,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrection) p LEFT JOIN (SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesReversal UNION ALL SELECT InvoiceID,OriginalJournalID,ReversalJournalID,Reason,ReviewedBy,ReviewedAt FROM dbo.AccountingSalesCorrectionReversal) r ON r.OriginalJournalID=p.JournalID WHERE p.InvoiceID=@id ORDER BY p.RevisionNo DESC"
                        Dim state = SalesReadTable(cmd)
                        If state.Rows.Count > 0 Then
                            dt.ExtendedProperties("JournalID") = CInt(state.Rows(0)("JournalID"))
                            dt.ExtendedProperties("RevisionNo") = CInt(state.Rows(0)("RevisionNo"))
                            ' True when the stored hash differs from the one computed now, meaning
                            ' the invoice or its mappings changed since posting.
                            dt.ExtendedProperties("ChangedAfterPosting") = CStr(state.Rows(0)("SourceHash")) <> CStr(dt.ExtendedProperties("SourceHash"))
                            If Not IsDBNull(state.Rows(0)("ReversalJournalID")) Then dt.ExtendedProperties("ReversalJournalID") = CInt(state.Rows(0)("ReversalJournalID"))
                        End If
                    End If
                End If
            End If
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' Cost of goods is computed from the cost saved on each invoice line, and stock movements must
    ''' match it. Service lines are skipped but must carry zero cost. Stock lines need pricing
    ''' version 2, positive quantities, Qty equal to BaseQty and a positive cost. Each outgoing
    ''' movement in the invoice store is summed per product, and the sums must equal the invoice
    ''' base quantities exactly.
    ''' </summary>
    Public Function CalculateMatchedSalesCost(header As DataRow, items As DataTable, movements As DataTable) As Decimal
        Dim storeId As Decimal = Number(header, "StoreID")
        If storeId <= 0 Then Throw New ApplicationException("مخزن الفاتورة غير محدد.")
        Dim stocked As New Dictionary(Of Integer, Decimal)
        Dim moved As New Dictionary(Of Integer, Decimal)
        Dim total As Decimal = 0D
        If items.Rows.Count = 0 Then Throw New ApplicationException("الفاتورة بلا أصناف.")
        For Each item As DataRow In items.Rows
            Dim productId As Integer = CInt(Number(item, "ProductID"))
            If productId <= 0 OrElse Not HasValue(item, "CurrentIsService") Then Throw New ApplicationException("الصنف غير موجود أو تصنيفه كخدمة غير محدد.")
            If CBool(item("CurrentIsService")) Then
                If Number(item, "CostPrice") <> 0 Then Throw New ApplicationException("الخدمة لها تكلفة محفوظة؛ يلزم تحديد معالجة تكلفتها بدل تحميلها على المخزون.")
                Continue For
            End If
            Dim baseQty As Decimal = Number(item, "BaseQty")
            Dim unitQty As Decimal = Number(item, "UnitQty")
            Dim cost As Decimal = Number(item, "CostPrice")
            If Number(item, "UnitPricingVersion") <> 2D OrElse unitQty <= 0 OrElse baseQty <= 0 OrElse Number(item, "Qty") <> baseQty OrElse cost <= 0D Then Throw New ApplicationException("وحدات أو تكلفة الصنف غير صالحة للمطابقة؛ التكلفة الصفرية تحتاج مراجعة.")
            If Not stocked.ContainsKey(productId) Then stocked.Add(productId, 0D)
            stocked(productId) += baseQty
            ' Example: CostPrice 12 with UnitQty 6 and BaseQty 3 adds 12 × 3 / 6 = 6. Rounding
            ' happens once, on the total.
            total += cost * baseQty / unitQty
        Next
        For Each move As DataRow In movements.Rows
            Dim productId As Integer = CInt(Number(move, "ProductID"))
            Dim qty As Decimal = Number(move, "Qty")
            ' A sale movement must be outgoing: SignedQty has to be exactly minus a positive Qty,
            ' in the invoice's own store.
            If Number(move, "WarehouseID") <> storeId OrElse qty <= 0D OrElse Number(move, "SignedQty") <> -qty Then Throw New ApplicationException("اتجاه أو كمية أو مخزن حركة البيع غير مطابق للفاتورة.")
            If Not stocked.ContainsKey(productId) Then Throw New ApplicationException("توجد حركة مخزون لصنف خارج أصناف الفاتورة المخزنية، أو لصنف مصنف حاليًا كخدمة.")
            If Not moved.ContainsKey(productId) Then moved.Add(productId, 0D)
            moved(productId) += qty
        Next
        ' moved only ever holds stocked keys, so this loop also proves that both sides cover the
        ' same products.
        For Each product In stocked
            If Not moved.ContainsKey(product.Key) OrElse moved(product.Key) <> product.Value Then Throw New ApplicationException("كمية حركة المخزون لا تطابق الفاتورة للصنف " & product.Key.ToString())
        Next
        Return Decimal.Round(total, 2, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Adds a balanced two-line cost entry to the preview: debit COGS and credit inventory for the
    ''' matched cost. Both roles need exactly one active, non-group mapping, in category 5 for COGS
    ''' and 1 for inventory. The pair is validated before the rows are added in the preview's column
    ''' order (account, label, debit, credit).
    ''' </summary>
    Public Sub AppendSalesCostPreview(preview As DataTable, header As DataRow, items As DataTable, movements As DataTable, maps As DataTable)
        Dim cost = CalculateMatchedSalesCost(header, items, movements)
        ' A zero cost, for instance when every line is a service, adds no cost lines.
        If cost = 0D Then Return
        Dim account As New Dictionary(Of String, Integer)
        For Each key In {"COGS", "INVENTORY"}
            Dim rows = maps.Select("RoleKey='" & key & "'")
            If rows.Length <> 1 Then Throw New ApplicationException("اربط حساب " & If(key = "COGS", "تكلفة المبيعات", "المخزون"))
            Dim row = rows(0)
            If Not CBool(row("IsActive")) OrElse CBool(row("IsGroup")) OrElse CInt(row("Category")) <> If(key = "COGS", 5, 1) Then Throw New ApplicationException("ربط حساب التكلفة أو المخزون غير صالح.")
            account.Add(key, CInt(row("AccountID")))
        Next
        Dim lines As New List(Of AccountingJournalLine) From {New AccountingJournalLine With {.AccountID = account("COGS"), .Debit = cost}, New AccountingJournalLine With {.AccountID = account("INVENTORY"), .Credit = cost}}
        AccountingJournalHelper.ValidateJournal("معاينة تكلفة المبيعات", lines)
        preview.Rows.Add(account("COGS"), "تكلفة المبيعات — بالتكلفة المحفوظة في الفاتورة", cost, 0D)
        preview.Rows.Add(account("INVENTORY"), "المخزون — كمية مطابقة في مخزن الفاتورة", 0D, cost)
    End Sub

    ''' <summary>
    ''' Refuses to build while any check needs review. Debits are each positive payment to its
    ''' mapped account, the unpaid balance to customers, and the discounts. Credits are net sales,
    ''' line VAT, extra charges and delivery. Zero lines are dropped, and the whole set must pass
    ''' ValidateJournal.
    ''' </summary>
    Public Function BuildSalesRevenuePreview(header As DataRow, items As DataTable, payments As DataTable, startDate As DateTime, returnCount As Integer, maps As DataTable) As DataTable
        Dim dt = ReviewSalesSnapshot(header, items, payments, startDate, returnCount)
        For Each row As DataRow In dt.Rows
            If CStr(row("الحالة")) = "يحتاج مراجعة" Then Throw New ApplicationException("لا يمكن معاينة القيد قبل معالجة: " & CStr(row("الفحص")))
        Next
        Dim preview As New DataTable()
        preview.Columns.Add("الحساب", GetType(Integer))
        preview.Columns.Add("البيان")
        preview.Columns.Add("مدين", GetType(Decimal))
        preview.Columns.Add("دائن", GetType(Decimal))
        Dim lines As New List(Of AccountingJournalLine)
        ' Every line goes both to the visible preview and to the list that ValidateJournal checks,
        ' so the two stay identical.
        Dim addLine = Sub(id As Integer, label As String, debit As Decimal, credit As Decimal)
                          If debit = 0D AndAlso credit = 0D Then Return
                          preview.Rows.Add(id, label, debit, credit)
                          lines.Add(New AccountingJournalLine With {.AccountID = id, .Debit = debit, .Credit = credit, .Description = label})
                      End Sub
        ' The role definition supplies the label and the required category. The mapping for that
        ' role must be a single active, non-group account of that category.
        Dim resolve = Sub(key As String, debit As Decimal, credit As Decimal)
                          If debit = 0D AndAlso credit = 0D Then Return
                          Dim def = AccountingSalesMapHelper.SalesAccountRoles().Select("RoleKey='" & key & "'")
                          Dim rows = maps.Select("RoleKey='" & key & "'")
                          If rows.Length <> 1 Then Throw New ApplicationException("اربط حساب: " & CStr(def(0)("Name")))
                          Dim row = rows(0)
                          If Not CBool(row("IsActive")) OrElse CBool(row("IsGroup")) OrElse CInt(row("Category")) <> CInt(def(0)("Category")) Then Throw New ApplicationException("ربط غير صالح: " & CStr(def(0)("Name")))
                          addLine(CInt(row("AccountID")), CStr(def(0)("Name")) & " — " & CStr(row("Name")), debit, credit)
                      End Sub
        Dim money = Function(v As Decimal) Decimal.Round(v, 2, MidpointRounding.AwayFromZero)
        Dim total = Number(header, "Balance")
        If total > 0D AndAlso (Not HasValue(header, "CustomerID") OrElse Number(header, "CustomerID") <= 0D) Then Throw New ApplicationException("حدد عميل الفاتورة الآجلة.")
        Dim grossItems As Decimal = 0D, discounts As Decimal = Number(header, "InvoiceDiscountAmount"), itemVat As Decimal = 0D
        For Each item As DataRow In items.Rows
            grossItems += Number(item, "Amount")
            discounts += Number(item, "Discount")
            itemVat += Number(item, "VAT")
        Next
        Dim extra = money(Number(header, "ExtraCharges"))
        Dim delivery = money(Number(header, "DeliveryCharges"))
        ' collected is the total of the debit side: balance plus discounts plus every positive
        ' payment, each rounded to 2 places.
        Dim collected As Decimal = money(Math.Max(total, 0D)) + money(Math.Max(discounts, 0D))
        For Each payment As DataRow In payments.Rows
            Dim paid = Number(payment, "TotalPaid")
            If paid > 0D Then collected += money(paid)
        Next
        ' Net sales is the credit that balances the entry. Example: Amount 100, line discount 10,
        ' VAT 13.5, extra 5, fully paid 108.5 gives collected 118.5 and salesNet 118.5 − 13.5 − 5
        ' = 100.
        Dim salesNet = collected - money(Math.Max(itemVat, 0D)) - Math.Max(extra, 0D) - Math.Max(delivery, 0D)
        ' The tolerance is one cent per payment and item plus four cents. Beyond it, the sales
        ' credit falls back to the sum of item Amounts, and ValidateJournal checks the resulting
        ' lines.
        If Math.Abs(salesNet - money(grossItems)) > 0.01D * (payments.Rows.Count + items.Rows.Count + 4) Then salesNet = grossItems
        For Each payment As DataRow In payments.Rows
            Dim paid = Number(payment, "TotalPaid")
            If paid > 0D Then addLine(CInt(payment("MappedAccountID")), "تحصيل بالحساب المالي " & Convert.ToString(payment("FinanceAccountID")), money(paid), 0D)
        Next
        resolve("CUSTOMERS", money(total), 0D)
        resolve("DISCOUNT", money(discounts), 0D)
        resolve("SALES", 0D, salesNet)
        resolve("TAX", 0D, money(itemVat))
        resolve("EXTRA", 0D, extra)
        resolve("DELIVERY", 0D, delivery)
        AccountingJournalHelper.ValidateJournal("معاينة قيد إيراد المبيعات فقط - دون التكلفة", lines)
        Return preview
    End Function

    ''' <summary>
    ''' Clears IsGroup on party role rows in memory so they pass the non-group checks, then applies
    ''' role aliases. For credit invoices it looks up the customer's own party account, using
    ''' PlatformCustomerID when present and positive and CustomerID otherwise. If that account
    ''' exists and differs from the CUSTOMERS mapping, it copies that account's columns over the
    ''' CUSTOMERS row, so the receivable posts to the customer account. The database mapping is
    ''' never changed.
    ''' </summary>
    Private Sub UseInvoiceCustomerAccount(cmd As SqlCommand, header As DataRow, maps As DataTable)
        For Each row As DataRow In maps.Rows
            If Array.IndexOf(AccountingPartyAccountHelper.PartyRoleKeys, CStr(row("RoleKey"))) >= 0 Then row("IsGroup") = False
        Next
        AccountingPartyAccountHelper.ApplyRoleAliases(cmd, maps)
        If Number(header, "Balance") <= 0D Then Return
        Dim platformCustomerId As Integer = 0
        If header.Table.Columns.Contains("PlatformCustomerID") AndAlso Not IsDBNull(header("PlatformCustomerID")) Then platformCustomerId = CInt(header("PlatformCustomerID"))
        If platformCustomerId <= 0 AndAlso HasValue(header, "CustomerID") Then platformCustomerId = Convert.ToInt32(Number(header, "CustomerID"))
        Dim customerAccount = AccountingPartyAccountHelper.PartyAccount(cmd, "CUSTOMER", platformCustomerId)
        Dim rows = maps.Select("RoleKey='CUSTOMERS'")
        If customerAccount <= 0 OrElse rows.Length <> 1 OrElse CInt(rows(0)("AccountID")) = customerAccount Then Return
        ' Added only once because the same command may be reused, and adding a duplicate parameter
        ' name would fail.
        If Not cmd.Parameters.Contains("@ownCustomerAccount") Then cmd.Parameters.Add("@ownCustomerAccount", SqlDbType.Int)
        cmd.Parameters("@ownCustomerAccount").Value = customerAccount
        cmd.CommandText = "SELECT * FROM dbo.AccountingAccount WHERE AccountID=@ownCustomerAccount"
        Dim account = SalesReadTable(cmd)
        If account.Rows.Count <> 1 Then Return
        For Each column As DataColumn In account.Columns
            If maps.Columns.Contains(column.ColumnName) Then rows(0)(column.ColumnName) = account.Rows(0)(column)
        Next
    End Sub

    ''' <summary>
    ''' The adapter runs on the command's already-open connection and transaction, so reads stay
    ''' inside the caller's transaction.
    ''' </summary>
    Private Function SalesReadTable(cmd As SqlCommand) As DataTable
        Dim table As New DataTable()
        Using adapter As New SqlDataAdapter(cmd)
            adapter.Fill(table)
        End Using
        Return table
    End Function

    Private Function HasValue(row As DataRow, name As String) As Boolean
        Return row.Table.Columns.Contains(name) AndAlso Not IsDBNull(row(name))
    End Function

    ''' <summary>
    ''' A missing column or DBNull throws instead of counting as zero, so incomplete invoices stop
    ''' the process.
    ''' </summary>
    Private Function Number(row As DataRow, name As String) As Decimal
        If Not HasValue(row, name) Then Throw New ApplicationException("بيانات الفاتورة ناقصة: " & name & ". لا يمكن افتراض قيمة صفر.")
        Return Convert.ToDecimal(row(name))
    End Function

    ''' <summary>
    ''' Builds the check table: each check becomes a row with a matching or needs-review status and
    ''' a detail. Business mismatches are recorded rather than thrown, but required fields read
    ''' through Number still throw when missing. The last two rows carry fixed statuses that never
    ''' equal needs-review, so they never block the revenue preview.
    ''' </summary>
    Public Function ReviewSalesSnapshot(header As DataRow, items As DataTable, payments As DataTable, startDate As DateTime, returnCount As Integer) As DataTable

        Dim dt As New DataTable()
        dt.Columns.Add("الفحص")
        dt.Columns.Add("الحالة")
        dt.Columns.Add("التفاصيل")

        Dim add = Sub(name As String, valid As Boolean, detail As String)
                      dt.Rows.Add(name, If(valid, "مطابق", "يحتاج مراجعة"), detail)
                  End Sub

        ' Only WorkflowState 1 passes.
        add("حالة الحفظ", HasValue(header, "WorkflowState") AndAlso Number(header, "WorkflowState") = 1D, "يُقبل للفحص المحاسبي الحفظ المكتمل فقط.")
        ' The invoice date is compared with the date part of the start date, so invoices on the
        ' start day pass.
        add("تاريخ الفاتورة", HasValue(header, "InvoiceDate") AndAlso CDate(header("InvoiceDate")) >= startDate.Date, "الفواتير السابقة للبداية تظل تحت المراجعة؛ لا تضاف تلقائيًا فوق الافتتاحي.")

        Dim total As Decimal = Number(header, "GrandTotal")
        Dim paid As Decimal = Number(header, "TotalPaid")
        Dim due As Decimal = Number(header, "Balance")
        Dim headerDiscount As Decimal = Number(header, "InvoiceDiscountAmount")
        Dim extraCharges As Decimal = Number(header, "ExtraCharges")
        Dim deliveryCharges As Decimal = Number(header, "DeliveryCharges")
        ' Requires exact decimal equality paid + due = total, with all three non-negative.
        add("الإجمالي والمدفوع والمتبقي", total >= 0D AndAlso paid >= 0D AndAlso due >= 0D AndAlso paid + due = total, "الصافي: " & total.ToString("N2") & " | المدفوع: " & paid.ToString("N2") & " | المتبقي: " & due.ToString("N2"))

        Dim grossItems As Decimal = 0D, lineVat As Decimal = 0D, referenceCost As Decimal = 0D, linesValid As Boolean = items.Rows.Count > 0, canCostPreview As Boolean = items.Rows.Count > 0
        For Each item As DataRow In items.Rows
            Dim amount As Decimal = Number(item, "Amount"), discount As Decimal = Number(item, "Discount"), vat As Decimal = Number(item, "VAT"), lineTotal As Decimal = Number(item, "TotalAmount")
            ' Each line must satisfy amount − discount + vat = lineTotal exactly. grossItems sums
            ' line totals here, whereas BuildSalesRevenuePreview sums Amount.
            linesValid = linesValid AndAlso amount >= 0D AndAlso discount >= 0D AndAlso vat >= 0D AndAlso lineTotal >= 0D AndAlso amount - discount + vat = lineTotal : grossItems += lineTotal : lineVat += vat
            ' Uses the same formula as CalculateMatchedSalesCost but allows zero cost and ignores
            ' services and movements, so it is only an indicative figure. One unusable line
            ' disables it.
            If HasValue(item, "UnitPricingVersion") AndAlso Number(item, "UnitPricingVersion") = 2D AndAlso HasValue(item, "UnitQty") AndAlso Number(item, "UnitQty") > 0D AndAlso HasValue(item, "BaseQty") AndAlso Number(item, "BaseQty") > 0D AndAlso HasValue(item, "CostPrice") AndAlso Number(item, "CostPrice") >= 0D Then referenceCost += Number(item, "CostPrice") * Number(item, "BaseQty") / Number(item, "UnitQty") Else canCostPreview = False
        Next
        add("تفاصيل الأصناف", linesValid, "مطابقة المبلغ والخصم والضريبة والإجمالي المحفوظ لكل سطر، دون تغييرها.")
        ' The header must reconcile exactly: sum of line totals − invoice discount + extra +
        ' delivery = GrandTotal.
        add("صافي الفاتورة", linesValid AndAlso headerDiscount >= 0D AndAlso extraCharges >= 0D AndAlso deliveryCharges >= 0D AndAlso grossItems - headerDiscount + extraCharges + deliveryCharges = total, "إجمالي السطور: " & grossItems.ToString("N2") & " | خصم الفاتورة: " & headerDiscount.ToString("N2") & " | إضافات: " & extraCharges.ToString("N2") & " | توصيل: " & deliveryCharges.ToString("N2"))
        add("وحدات التكلفة المحفوظة", canCostPreview, If(canCostPreview, "قيمة مرشحة للمراجعة: " & Decimal.Round(referenceCost, 2, MidpointRounding.AwayFromZero).ToString("N2") & "؛ يلزم فصل الخدمات ومطابقة حركة المخزون قبل قيد التكلفة.", "تكلفة أو وحدة أو إصدار تسعير غير موثوق. لا تُستبدل بتكلفة الصنف الحالية."))

        Dim paymentTotal As Decimal = 0D, paymentsComplete As Boolean = True
        For Each pay As DataRow In payments.Rows
            Dim amount As Decimal = Number(pay, "TotalPaid")
            paymentTotal += amount
            If amount < 0D Then paymentsComplete = False
            If amount > 0D Then
                ' A positive payment counts as mapped only if its accounting account is present,
                ' active, non-group and in category 1, and its finance account is active.
                Dim mapped As Boolean = HasValue(pay, "MappedAccountID") AndAlso HasValue(pay, "MappedActive") AndAlso CBool(pay("MappedActive")) AndAlso HasValue(pay, "MappedGroup") AndAlso Not CBool(pay("MappedGroup")) AndAlso HasValue(pay, "MappedCategory") AndAlso Number(pay, "MappedCategory") = 1D AndAlso HasValue(pay, "FinanceActive") AndAlso CBool(pay("FinanceActive"))
                paymentsComplete = paymentsComplete AndAlso mapped
                add("حساب دفعة " & Convert.ToString(If(HasValue(pay, "FinanceAccountID"), pay("FinanceAccountID"), "غير محدد")), mapped, "القيمة: " & amount.ToString("N2") & "؛ يجب ربط الحساب الفعلي الذي استلم الدفعة.")
            End If
        Next
        ' Zero and negative payments are included in the total. Any negative payment fails this
        ' check.
        add("مجموع الدفعات", paymentsComplete AndAlso paymentTotal = paid, "دفعات محفوظة: " & paymentTotal.ToString("N2") & " | مدفوع الفاتورة: " & paid.ToString("N2"))
        add("المرتجعات المرتبطة", returnCount = 0, "عدد المرتجعات: " & returnCount.ToString() & ". وجود مرتجع يحتاج مراجعة دورة الفاتورة والمرتجع معًا.")
        ' The check passes only when the AppOrderEnabled column exists and is false.
        add("طلبات التطبيقات", HasValue(header, "AppOrderEnabled") AndAlso Not CBool(header("AppOrderEnabled")), "طلبات التطبيقات تحتاج ربط حساب المنصة وتسويتها بصورة مستقلة.")
        ' These rows use fixed statuses that are not needs-review, so they are informational only.
        dt.Rows.Add("الضريبة والإضافات", "مراجعة تصنيف", "ضريبة السطور المحفوظة: " & lineVat.ToString("N2") & ". يلزم تحديد حسابات الضريبة والخصم والتوصيل والإضافات قبل الترحيل.")


        dt.Rows.Add("نتيجة الفحص", "لم يُنشأ قيد", "هذه مطابقة للبيانات المحفوظة وليست اعتمادًا محاسبيًا. ترحيل المبيعات غير مفعّل حتى اكتمال ربط الحسابات والتكلفة والمرتجعات.")
        Return dt
    End Function
End Module
