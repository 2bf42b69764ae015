' Wizard dialog that builds the item lines for a stock transfer request from a requesting
' warehouse to a supplying warehouse. Page 1 chooses which products qualify: at or below the
' reorder point, below a balance threshold, open shortage entries, or sold in a date range,
' narrowed by company, category, drug and stopped filters. Page 2 chooses how the quantity is
' computed and rounded. On Finish, FinishAsync reads the controls, runs QueryCandidates off the UI
' thread and turns each positive quantity into a RequestLine through NewLine, collecting them in
' Result before closing with OK. BuildLine is a shared entry that makes one line for a known
' product and quantity without going through the pages.
Imports System.Data.SqlClient

Partial Public Class frmRequestItemsWizard
    Inherits Form

    Private ReadOnly _requesterId As Integer
    Private ReadOnly _supplierId As Integer

    ''' <summary>الملخص اللي هيتضاف لطلب التحويل.</summary>
    Friend ReadOnly Property Result As List(Of frmStockTransferRequest.RequestLine) = New List(Of frmStockTransferRequest.RequestLine)()

    Public Sub New(requesterId As Integer, requesterName As String, supplierWarehouseId As Integer)
        _requesterId = requesterId
        _supplierId = supplierWarehouseId
        ' The title carries the requester's name so the dialog shows which warehouse the request
        ' is for.
        Text = "استرجاع أصناف لطلب تحويل — " & requesterName
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(640, 500)
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False

        ' ----- page 1 layout -----
        Dim gbLines As New GroupBox() With {.Text = "تحديد أصناف طلب التحويل بناءً على", .Dock = DockStyle.Top, .Height = 190}
        Dim flLines As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
                                                   .WrapContents = False, .Padding = New Padding(6)}
        flLines.Controls.Add(rbReorder)
        flLines.Controls.Add(Row(rbLessThan, nudLessThan))
        flLines.Controls.Add(rbShortage)
        flLines.Controls.Add(Row(rbSales, dtpSalesFrom, StockVoucherCommon.VoucherCaption("إلى"), dtpSalesTo))
        flLines.Controls.Add(chkHandled)
        gbLines.Controls.Add(flLines)

        Dim gbFilter As New GroupBox() With {.Text = "تصفية", .Dock = DockStyle.Top, .Height = 120}
        Dim flFilter As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
                                                    .WrapContents = False, .Padding = New Padding(6)}
        flFilter.Controls.Add(Row(StockVoucherCommon.VoucherCaption("الشركة المنتجة"), cmbCompany, chkDrugs, chkNonDrugs))
        flFilter.Controls.Add(Row(StockVoucherCommon.VoucherCaption("المجموعة"), cmbCategory, chkStopped))
        gbFilter.Controls.Add(flFilter)

        page1.Controls.Add(gbFilter)
        page1.Controls.Add(gbLines)

        ' ----- page 2 layout -----
        Dim gbQty As New GroupBox() With {.Text = "تحديد الكمية المطلوبة (بالوحدة الكبرى)", .Dock = DockStyle.Top, .Height = 200}
        Dim flQty As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown,
                                                 .WrapContents = False, .Padding = New Padding(6)}
        flQty.Controls.Add(Row(rbFixed, nudFixed))
        flQty.Controls.Add(Row(rbReorderPlus, nudReorderPlus))
        flQty.Controls.Add(Row(rbCover, nudCoverDays, StockVoucherCommon.VoucherCaption("بناءً على معدل البيع خلال"), nudRateDays, StockVoucherCommon.VoucherCaption("يوم قبل"), dtpRateTo))
        Dim lblQtyNote As New Label() With {.AutoSize = True, .ForeColor = Color.DimGray, .Margin = New Padding(4, 8, 4, 0),
                                            .Text = "«حد الطلب +» و«تكفي لمدة» بيطرحوا الرصيد الحالي للمخزن الطالب."}
        flQty.Controls.Add(lblQtyNote)
        gbQty.Controls.Add(flQty)

        Dim gbRound As New GroupBox() With {.Text = "الكمية", .Dock = DockStyle.Top, .Height = 70}
        gbRound.Controls.Add(Row(rbUp, rbDown, rbNearest, StockVoucherCommon.VoucherCaption("مضاف إليها"), nudAdd))
        ' Row returns an auto-sized panel; docking it to Fill makes the rounding row span the
        ' whole group box.
        CType(gbRound.Controls(0), FlowLayoutPanel).Dock = DockStyle.Fill
        page2.Controls.Add(gbRound)
        page2.Controls.Add(gbQty)

        ' ----- buttons -----
        Dim bar As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 48, .Padding = New Padding(8, 7, 8, 0)}
        bar.Controls.AddRange({btnBack, btnNext, btnCancel})

        Controls.Add(page1)
        Controls.Add(page2)
        Controls.Add(bar)
        Controls.Add(lblStep)

        ' The sales window defaults to the last 30 days; ending at 23:59 today lets the inclusive
        ' <= test in mode 4 take in all of today's invoices.
        dtpSalesFrom.Value = Today.AddDays(-30)
        dtpSalesTo.Value = Today.AddDays(1).AddMinutes(-1)
        ' The rate end date is stored as a plain date; FinishAsync adds one day so the picked day
        ' itself is counted.
        dtpRateTo.Value = Today

        ' Most choices sit in rows of their own, and a radio button only clears the others of its
        ' own container, so each group is made exclusive here.
        MakeExclusive(rbReorder, rbLessThan, rbShortage, rbSales)
        MakeExclusive(rbFixed, rbReorderPlus, rbCover)

        ' Starts on page 1 with Back disabled.
        ShowPage(1)

        AddHandler btnBack.Click, Sub() ShowPage(1)
        ' Next only advances while page 1 is visible; on page 2 the same button runs the finish
        ' step, so its text is switched by ShowPage.
        AddHandler btnNext.Click, Async Sub()
                                      If page1.Visible Then
                                          ShowPage(2)
                                          Return
                                      End If
                                      Await FinishAsync()
                                  End Sub
        ' Setting DialogResult closes a modal form, so Cancel needs no explicit Close.
        AddHandler btnCancel.Click, Sub() DialogResult = DialogResult.Cancel
        ' Any failure while filling the company and category combos is swallowed, so the dialog
        ' still opens, only with those filters left unfilled.
        AddHandler Load, Sub()
                             Try
                                 ReportProductFilters.SetupCompanyCombo(cmbCompany, cs)
                                 ReportProductFilters.SetupCategoryCombo(cmbCategory, cs)
                             Catch
                             End Try
                         End Sub
    End Sub

    ''' <summary>
    ''' Each handler acts only when its sender becomes checked. Unchecking the other buttons raises
    ''' their own CheckedChanged with Checked False, which returns at once, so the handlers do not
    ''' cascade.
    ''' </summary>
    Private Shared Sub MakeExclusive(ParamArray group As RadioButton())
        For Each choice In group
            AddHandler choice.CheckedChanged, Sub(sender, e)
                                                  If Not DirectCast(sender, RadioButton).Checked Then Return
                                                  For Each other In group
                                                      If other IsNot sender Then other.Checked = False
                                                  Next
                                              End Sub
        Next
    End Sub

    ''' <summary>لف عناصر في صف بنمط موحد.</summary>
    Private Shared Function Row(ParamArray controls() As Control) As FlowLayoutPanel
        ' GrowAndShrink with no wrapping sizes the row to its controls, keeping each choice and
        ' its inputs on one line.
        Dim fl As New FlowLayoutPanel() With {.AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .WrapContents = False, .Margin = New Padding(0, 2, 0, 2)}
        For Each ctrl In controls
            ' Every control's margin is overwritten so rows built from different controls line up
            ' the same way.
            ctrl.Margin = New Padding(4, 4, 4, 2)
            fl.Controls.Add(ctrl)
        Next
        Return fl
    End Function

    ''' <summary>
    ''' Both pages stay in the form and only their visibility changes, so values entered on page 1
    ''' survive going to page 2 and back.
    ''' </summary>
    Private Sub ShowPage(page As Integer)
        page1.Visible = (page = 1)
        page2.Visible = (page = 2)
        btnBack.Enabled = (page = 2)
        btnNext.Text = If(page = 1, "التالي >", "إنهاء")
        lblStep.Text = If(page = 1,
                          "تحديد الأصناف" & vbCrLf & "اختار الأصناف اللي هتتطلب",
                          "تحديد الكمية" & vbCrLf & "حدد كمية الأصناف اللي هتتطلب")
    End Sub

    ''' <summary>يبني سطر استرجاع لصنف واحد بكمية معلومة (مستخدم من صفحة البحث).</summary>
    Friend Shared Function BuildLine(connectionString As String, productId As Integer,
                                     requesterId As Integer, supplierId As Integer, qty As Decimal) As frmStockTransferRequest.RequestLine
        ' Balances are summed from StockMovement in base units, one subquery for the requester
        ' (@W) and one for the supplier (@SW).
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim brand As String = ""
            ' brand is spliced into FROM right after the product table, so whatever text it holds
            ' after this call becomes part of the join that companyExpr relies on.
            Dim companyExpr As String = PurchaseReportCommon.ProducerCompanySql(cn, brand)
            Using cmd As New SqlCommand("
SELECT p.PID, RTRIM(ISNULL(p.ProductCode, N'')) AS Code, RTRIM(ISNULL(p.ProductName, N'')) AS Name, " & companyExpr & " AS Company,
       CAST(ISNULL(p.ReorderPoint, 0) AS DECIMAL(18,4)) AS ReorderPoint,
       (SELECT CAST(ISNULL(SUM(SignedQty), 0) AS DECIMAL(18,4)) FROM dbo.StockMovement WHERE ProductID = p.PID AND WarehouseID = @W) AS Balance,
       (SELECT CAST(ISNULL(SUM(SignedQty), 0) AS DECIMAL(18,4)) FROM dbo.StockMovement WHERE ProductID = p.PID AND WarehouseID = @SW) AS SupplierBalance
FROM dbo.Product p " & brand & " WHERE p.PID = @P", cn)
                cmd.Parameters.AddWithValue("@P", productId)
                cmd.Parameters.AddWithValue("@W", requesterId)
                cmd.Parameters.AddWithValue("@SW", supplierId)
                Using dr = cmd.ExecuteReader()
                    ' An unknown product ID returns Nothing instead of a line, so callers must
                    ' check the result.
                    If Not dr.Read() Then Return Nothing
                    ' With no supplier warehouse (ID zero or less), the supplier balance is passed
                    ' as Nothing rather than the zero the subquery would give.
                    Return NewLine(connectionString, productId,
                                   Convert.ToString(dr("Code")), Convert.ToString(dr("Name")), Convert.ToString(dr("Company")),
                                   Convert.ToDecimal(dr("ReorderPoint")), Convert.ToDecimal(dr("Balance")),
                                   If(supplierId <= 0, CType(Nothing, Decimal?), New Decimal?(Convert.ToDecimal(dr("SupplierBalance")))), qty)
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds a RequestLine in the level-1 unit. Balances stay in base units, and Factor converts
    ''' between them.
    ''' </summary>
    Private Shared Function NewLine(connectionString As String, productId As Integer, code As String, name As String,
                                    company As String, reorder As Decimal, balanceBase As Decimal,
                                    supplierBase As Decimal?, qty As Decimal) As frmStockTransferRequest.RequestLine
        ' Unit info is loaded per product here, so each line costs extra lookups beyond the main
        ' query.
        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Return New frmStockTransferRequest.RequestLine() With {
            .ProductId = productId, .Code = code.Trim(), .Name = name.Trim(), .Company = company.Trim(),
            .UnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1),
            .Factor = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(info, 1)),
            .Qty = qty, .BalanceBase = balanceBase, .SupplierBalanceBase = supplierBase, .ReorderPoint = reorder,
            .BaseCost = BranchStockTransferHelper.GetProductBaseCost(connectionString, productId)
        }
    End Function

    ''' <summary>يجيب الأصناف المرشحة حسب شروط الصفحة الأولى.</summary>
    Private Function QueryCandidates(connectionString As String, mode As Integer, lessThan As Decimal,
                                     handledOnly As Boolean, drugs As Boolean, nonDrugs As Boolean, stopped As Boolean,
                                     company As String, category As String, salesFrom As Date, salesTo As Date,
                                     rateTo As Date, rateDays As Integer) As DataTable
        Dim dt As New DataTable()
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            Dim brand As String = ""
            Dim companyExpr As String = PurchaseReportCommon.ProducerCompanySql(cn, brand)
            ' Converts the base-unit balance to bigger units for the filters, e.g. 120 base with
            ' SmallUnitQty 12 gives 10. NULLIF turns a zero SmallUnitQty into NULL, so that
            ' product's comparison fails instead of raising a divide error.
            Dim balExpr As String = "(ISNULL(bal.Qty, 0) / NULLIF(ISNULL(p.SmallUnitQty, 1), 0))"

            Dim sql As String =
"
SELECT TOP 3000 p.PID, RTRIM(ISNULL(p.ProductCode, N'')) AS Code, RTRIM(ISNULL(p.ProductName, N'')) AS Name, " & companyExpr & " AS Company,
       CAST(ISNULL(p.ReorderPoint, 0) AS DECIMAL(18,4)) AS ReorderPoint,
       CAST(ISNULL(bal.Qty, 0) AS DECIMAL(18,4)) AS Balance, CAST(ISNULL(sup.Qty, 0) AS DECIMAL(18,4)) AS SupplierBalance,
       CAST(ISNULL(rate.Qty, 0) AS DECIMAL(18,4)) AS RateSold
FROM dbo.Product p
LEFT JOIN (SELECT ProductID, SUM(SignedQty) AS Qty FROM dbo.StockMovement WHERE WarehouseID = @W GROUP BY ProductID) bal ON bal.ProductID = p.PID
LEFT JOIN (SELECT ProductID, SUM(SignedQty) AS Qty FROM dbo.StockMovement WHERE WarehouseID = @SW GROUP BY ProductID) sup ON sup.ProductID = p.PID
LEFT JOIN (SELECT ip.ProductID, SUM(ip.Qty) AS Qty FROM dbo.Invoice_Product ip JOIN dbo.InvoiceInfo ii ON ii.Inv_ID = ip.InvoiceID
           WHERE ii.InvoiceStatus = 1 AND ISNULL(ii.StoreID, 0) = @W AND ii.InvoiceDate >= @RateFrom AND ii.InvoiceDate < @RateTo GROUP BY ip.ProductID) rate ON rate.ProductID = p.PID
" & brand & " LEFT JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID LEFT JOIN dbo.Category cat ON cat.CategoryID = sc.CategoryID 
WHERE 1 = 1"

            ' mode comes from FinishAsync: 1 reorder point, 2 less-than, 3 open shortage entries,
            ' 4 sales in range. Any other value adds no line filter.
            Select Case mode
                ' Products without a positive reorder point are skipped in mode 1, so a zero
                ' reorder point does not pull in every product with zero or negative stock.
                Case 1 : sql &= " AND ISNULL(p.ReorderPoint, 0) > 0 AND " & balExpr & " <= p.ReorderPoint"
                Case 2 : sql &= " AND " & balExpr & " < @LessThan"
                ' A shortage entry with no warehouse counts for every requester, besides entries
                ' for this warehouse.
                Case 3 : sql &= " AND EXISTS (SELECT 1 FROM dbo.ShortageNotebook sn WHERE sn.ProductID = p.PID AND ISNULL(sn.IsClosed, 0) = 0 AND (sn.WarehouseID IS NULL OR sn.WarehouseID = @W))"
                Case 4 : sql &= " AND EXISTS (SELECT 1 FROM dbo.Invoice_Product ip2 JOIN dbo.InvoiceInfo ii2 ON ii2.Inv_ID = ip2.InvoiceID
                                              WHERE ip2.ProductID = p.PID AND ii2.InvoiceStatus = 1 AND ISNULL(ii2.StoreID, 0) = @W
                                                AND ii2.InvoiceDate >= @SalesFrom AND ii2.InvoiceDate <= @SalesTo)"
            End Select
            ' Limits candidates to products that have at least one movement in the requesting
            ' warehouse.
            If handledOnly Then sql &= " AND EXISTS (SELECT 1 FROM dbo.StockMovement hm WHERE hm.ProductID = p.PID AND hm.WarehouseID = @W)"
            ' Checking both drug boxes or neither adds no drug filter; only one box alone narrows
            ' the list.
            If drugs AndAlso Not nonDrugs Then sql &= " AND ISNULL(p.IsDrugProduct, 0) = 1"
            If nonDrugs AndAlso Not drugs Then sql &= " AND ISNULL(p.IsDrugProduct, 0) = 0"
            If Not stopped Then sql &= " AND ISNULL(p.IsStopped, 0) = 0"
            If Not String.IsNullOrEmpty(company) Then sql &= " AND " & companyExpr & " = @Company"
            If category <> "" Then sql &= " AND LTRIM(RTRIM(ISNULL(cat.CategoryName, ISNULL(sc.Category, N'')))) = @Category"
            sql &= " ORDER BY p.ProductName"

            Using cmd As New SqlCommand(sql, cn)
                cmd.CommandTimeout = 120
                ' Every parameter is added whatever filters were appended. Parameters the SQL text
                ' does not reference are simply unused.
                cmd.Parameters.AddWithValue("@W", _requesterId)
                cmd.Parameters.AddWithValue("@SW", _supplierId)
                ' With rateTo already moved one day past the picked date, this covers exactly
                ' rateDays whole days. For example, picking the 30th with 30 days spans the 1st
                ' through the 30th.
                cmd.Parameters.AddWithValue("@RateFrom", rateTo.AddDays(-rateDays))
                cmd.Parameters.AddWithValue("@RateTo", rateTo)
                cmd.Parameters.AddWithValue("@LessThan", lessThan)
                cmd.Parameters.AddWithValue("@SalesFrom", salesFrom)
                cmd.Parameters.AddWithValue("@SalesTo", salesTo)
                ' A null company is sent as an empty string so the parameter always carries a
                ' value.
                cmd.Parameters.AddWithValue("@Company", If(company, ""))
                cmd.Parameters.AddWithValue("@Category", category)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    Private Async Function FinishAsync() As Task
        ' Control values are copied into locals on the UI thread, because QueryCandidates runs
        ' inside Task.Run and must not read controls from a worker thread.
        Dim connectionString As String = cs
        Dim company As String = ReportProductFilters.SelectedCompany(cmbCompany)
        ' Index 0 of the category combo is treated as no category filter.
        Dim category As String = If(cmbCategory.SelectedIndex > 0, Convert.ToString(cmbCategory.SelectedItem), "")
        ' When none of the first three choices is checked, mode falls through to 4 (sales in
        ' range).
        Dim mode As Integer = If(rbReorder.Checked, 1, If(rbLessThan.Checked, 2, If(rbShortage.Checked, 3, 4)))
        Dim lessThan As Decimal = nudLessThan.Value
        Dim handledOnly As Boolean = chkHandled.Checked
        Dim drugs As Boolean = chkDrugs.Checked
        Dim nonDrugs As Boolean = chkNonDrugs.Checked
        Dim stopped As Boolean = chkStopped.Checked
        Dim salesFrom As Date = dtpSalesFrom.Value
        Dim salesTo As Date = dtpSalesTo.Value
        Dim rateTo As Date = dtpRateTo.Value.Date.AddDays(1)
        Dim rateDays As Integer = Convert.ToInt32(nudRateDays.Value)

        ' Disabling Next blocks a second finish while the query is running; Finally turns it back
        ' on.
        btnNext.Enabled = False
        Cursor = Cursors.WaitCursor
        Try
            Dim dt As DataTable = Await Task.Run(Function() QueryCandidates(connectionString, mode, lessThan, handledOnly,
                                                                             drugs, nonDrugs, stopped, company, category,
                                                                             salesFrom, salesTo, rateTo, rateDays))
            ' Clearing first keeps lines from an earlier attempt, such as one that found nothing,
            ' from piling up.
            Result.Clear()
            For Each r As DataRow In dt.Rows
                Dim pid As Integer = Convert.ToInt32(r("PID"))
                Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(pid)
                Dim factor As Decimal = Math.Max(1D, ProductUnitHelper.GetFactorToSmall(info, 1))
                ' The query's Balance is in base units. Dividing by the level-1 factor gives
                ' bigger units, matching the quantities on page 2.
                Dim balanceBigger As Decimal = Convert.ToDecimal(r("Balance")) / factor

                Dim qty As Decimal
                If rbFixed.Checked Then
                    qty = nudFixed.Value
                ElseIf rbReorderPlus.Checked Then
                    ' Example: reorder 10 plus extra 5 minus balance 6 gives 9.
                    qty = Convert.ToDecimal(r("ReorderPoint")) + nudReorderPlus.Value - balanceBigger
                Else
                    ' Example: 300 base sold with factor 10 over 30 days is 1 per day. Covering 14
                    ' days with a balance of 6 gives 14 - 6 = 8.
                    Dim dailyRate As Decimal = (Convert.ToDecimal(r("RateSold")) / factor) / rateDays
                    qty = dailyRate * nudCoverDays.Value - balanceBigger
                End If
                ' Products already covered by their balance are skipped before rounding, so adding
                ' a margin cannot revive them.
                If qty <= 0 Then Continue For
                ' Rounding happens before nudAdd is added. For example, 7.3 rounds to 8 up, 7 down
                ' and 7 nearest, then the margin is added.
                qty = If(rbUp.Checked, Math.Ceiling(qty), If(rbDown.Checked, Math.Floor(qty), Math.Round(qty, MidpointRounding.AwayFromZero))) + nudAdd.Value
                ' A negative nudAdd can push a rounded quantity to zero or below, and such
                ' products are dropped as well.
                If qty <= 0 Then Continue For

                Result.Add(NewLine(connectionString, pid, Convert.ToString(r("Code")), Convert.ToString(r("Name")),
                                   Convert.ToString(r("Company")), Convert.ToDecimal(r("ReorderPoint")),
                                   Convert.ToDecimal(r("Balance")),
                                   If(_supplierId <= 0, CType(Nothing, Decimal?), New Decimal?(Convert.ToDecimal(r("SupplierBalance")))), qty))
            Next

            ' With no qualifying lines the dialog stays open with its settings, so the user can go
            ' back and change the conditions.
            If Result.Count = 0 Then
                MessageBox.Show("مفيش أصناف محتاجة طلب بالشروط دي (" & dt.Rows.Count.ToString() & " صنف اتراجع، وكلهم الكمية المحسوبة صفر).",
                                Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ' Query or conversion errors are shown and the dialog stays open; Result may then hold
            ' only the lines added before the error.
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
            btnNext.Enabled = True
        End Try
    End Function

End Class
