''' <summary>
''' Lets the user build a stock transfer request from one of their warehouses to another warehouse,
''' a branch or head office, and lets them decide on requests in a second tab. On Shown,
''' LoadAllAsync fetches the node id, warehouses, destinations and requests in one worker call, then
''' binds the combos and grids on the UI thread. Draft lines live in _lines in the chosen unit; they
''' become base quantities (Qty × Factor) for totals and at save, and RefreshLines rebuilds
''' gridLines from them. In the list tab, each row's Tag holds its DataRow, and selecting a row
''' loads its lines under a version counter and fills _requestLineUnits. DecideAsync reads approved
''' quantities back through _requestLineUnits, calls the helper and then reloads the list.
''' </summary>
Public Class frmStockTransferRequest
    Inherits Form

    ''' <summary>
    ''' Empty unless the caller sets it; it is passed unchanged as the acting user to the save,
    ''' approve, reject and cancel helper calls.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    ' ===== الحالة =====
    Private ReadOnly _lines As New List(Of RequestLine)
    ''' <summary>
    ''' Warehouses the requester can pick from, bound to cmbRequester; a copy feeds cmbSupplyFrom,
    ''' and the rows also make up the warehouse part of the supplier list.
    ''' </summary>
    Private _warehouses As DataTable
    ''' <summary>
    ''' Branch and head-office destinations, appended to cmbSupplier after the warehouses; NodeID 0
    ''' is shown as head office.
    ''' </summary>
    Private _nodes As New List(Of BranchNodeInfo)
    ''' <summary>
    ''' Last loaded request table, kept so PendingForMe can count waiting requests without querying
    ''' again.
    ''' </summary>
    Private _requests As DataTable
    ''' <summary>
    ''' This installation's node id; IsIncoming and IsOutgoing compare the request's node columns
    ''' against it.
    ''' </summary>
    Private _myNode As Integer
    ''' <summary>
    ''' True while LoadAllAsync sets the DataSources, so the cmbRequester SelectedIndexChanged
    ''' handler neither rebuilds suppliers nor clears lines during binding.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' One entry per gridRequestLines row, in the same order: line number, display unit and
    ''' requested base quantity. DecideAsync uses Item2.Factor to turn the approved cell back into
    ''' base units and keys the result by Item1.
    ''' </summary>
    Private _requestLineUnits As New List(Of Tuple(Of Integer, StockVoucherCommon.UnitChoice, Decimal))
    ''' <summary>
    ''' Bumped by every LoadRequestLinesAsync call; a load whose captured version no longer matches
    ''' drops its result, so a slow earlier query cannot overwrite the lines of a newer selection.
    ''' </summary>
    Private _linesLoadVersion As Integer

    ''' <summary>
    ''' All paths report through this one label, with the colour marking the kind of message: grey
    ''' for info, orange for warning, green for success, dark red for failure.
    ''' </summary>
    Private Sub ShowStatus(text As String, color As Color)
        lblStatus.ForeColor = color
        lblStatus.Text = text
    End Sub

    ''' <summary>
    ''' Supplier combo item. It is either a warehouse (Node is Nothing, WarehouseID set) or a
    ''' branch/head-office node (Node set, WarehouseID left 0). ToString returns Text, so the combo
    ''' displays it and FillSuppliers can reselect an item by text.
    ''' </summary>
    Private Class Place
        Public Property WarehouseID As Integer
        Public Property Node As BranchNodeInfo
        Public Property Text As String = ""

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' One draft line. Qty is in the chosen unit, while BalanceBase, SupplierBalanceBase and
    ''' BaseCost are per base unit, and Factor is base units per chosen unit. Example: with Factor
    ''' 12, Qty 2 saves 24 base units, and a BalanceBase of 60 is displayed as 5.
    ''' </summary>
    Friend Class RequestLine
        Public ProductId As Integer
        Public Code As String = "", Name As String = "", Company As String = "", UnitName As String = ""
        Public Factor As Decimal = 1D
        Public Qty As Decimal
        Public BalanceBase As Decimal
        ''' <summary>
        ''' Nothing leaves the colSupplier cell empty instead of showing a number.
        ''' </summary>
        Public SupplierBalanceBase As Decimal?   ' رصيد المطلوب منه
        Public ReorderPoint As Decimal
        Public BaseCost As Decimal
    End Class

    Public Sub New()
        Text = "طلب تحويل أصناف"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1200, 700)
        StartPosition = FormStartPosition.CenterParent
        BackColor = Color.White

        BuildNewTab()
        BuildListTab()

        tabs.TabPages.Add(tabNew)
        tabs.TabPages.Add(tabList)

        Controls.Add(tabs)
        Controls.Add(lblStatus)
        Controls.Add(StockVoucherCommon.VoucherTitle("طلب تحويل أصناف"))
        tabs.BringToFront()

        ' Loading starts on Shown rather than in the constructor, so the form is already visible
        ' while the first queries run; LoadAllAsync catches its own exceptions.
        AddHandler Shown, Async Sub() Await LoadAllAsync()
    End Sub

    ' جاهز للفتح كل مرة — لا حاجة لحفظ مسودة
    Public Sub Reset()
    End Sub

    ' ====================================================================
    ' تحميل كل البيانات مرة واحدة (Async): المخازن والفروع والطلبات
    ' ====================================================================

    Private Async Function LoadAllAsync() As Task
        ' The connection string is read on the UI thread and captured by the worker lambda.
        Dim cs = ModCS.cs
        ShowStatus("جاري التحميل...", Color.DimGray)
        Try
            ' The schema check runs first in the same worker call, ahead of the queries. All four
            ' results come back in one anonymous object, so every control assignment happens after
            ' the await on the UI thread.
            Dim data = Await Task.Run(Function()
                                          ' مخازن الطلب (المجموعات اللي أنا مدير مخزنها) + الفروع والرئيسية كوجهات
                                          BranchStockRequestHelper.EnsureBranchStockRequestSchema(cs)
                                          Return New With {
                                              .Node = BranchCashTransferHelper.GetMyNodeId(cs),
                                              .Warehouses = BranchStockTransferHelper.GetMyStockWarehouses(cs),
                                              .Nodes = BranchCashTransferHelper.GetTransferDestinations(cs),
                                              .Requests = BranchStockRequestHelper.LoadBranchStockRequests(cs)}
                                      End Function)
            ' Setting DataSource raises SelectedIndexChanged, which the _loading flag makes the
            ' requester handler ignore.
            _loading = True
            _myNode = data.Node
            _warehouses = data.Warehouses
            _nodes = data.Nodes
            cmbRequester.DisplayMember = "WarehouseName"
            cmbRequester.ValueMember = "WarehouseID"
            cmbRequester.DataSource = _warehouses
            ' نسخة مستقلة لقايمة صرف قرار الإدارة
            cmbSupplyFrom.DisplayMember = "WarehouseName"
            cmbSupplyFrom.ValueMember = "WarehouseID"
            ' A copy, because two combos bound to the same DataTable on one form share a
            ' CurrencyManager. With a shared table, choosing a supply warehouse would also move
            ' the requester selection.
            cmbSupplyFrom.DataSource = _warehouses.Copy()
            _loading = False
            ' Runs after cmbRequester is bound, because the supplier list excludes whichever
            ' warehouse is selected there.
            FillSuppliers()
            FillRequests(data.Requests)
            ' The number of requests waiting for this node's decision chooses both the status text
            ' and its colour.
            Dim pending = PendingForMe()
            ShowStatus(
                If(pending > 0,
                   pending.ToString() & " طلب مستني موافقتك (في «الطلبات»).",
                   "اختار المخزنين واسترجع الأصناف أو ضيفها."),
                If(pending > 0, Color.DarkOrange, Color.DimGray))
        Catch ex As Exception
            ' Resets the flag in case the failure happened after it was set.
            _loading = False
            ShowStatus("تعذر التحميل: " & ex.Message, Color.DarkRed)
        End Try
    End Function

    ' ====================================================================
    ' المخازن والوجهات
    ' ====================================================================

    Private Sub FillSuppliers()
        ' Remembers the displayed text so the same supplier can be reselected after the rebuild;
        ' matching goes through Place.ToString.
        Dim currentText As String = If(cmbSupplier.SelectedItem Is Nothing, "", cmbSupplier.SelectedItem.ToString())
        cmbSupplier.Items.Clear()
        If _warehouses IsNot Nothing Then
            For Each row As DataRow In _warehouses.Rows
                Dim wid As Integer = Convert.ToInt32(row("WarehouseID"))
                ' Leaves out the requester's own warehouse, so a warehouse cannot request from
                ' itself.
                If wid = RequesterId() Then Continue For
                cmbSupplier.Items.Add(New Place With {
                    .WarehouseID = wid,
                    .Text = Convert.ToString(row("WarehouseName")).Trim()})
            Next
        End If
        For Each b In _nodes
            cmbSupplier.Items.Add(New Place With {.Node = b,
                .Text = If(b.NodeID = 0, "الإدارة", "فرع: " & b.Name.Replace("فرع: ", ""))})
        Next
        For Each it In cmbSupplier.Items
            If it.ToString() = currentText Then cmbSupplier.SelectedItem = it
        Next
        ' Falls back to the first item when the previous text is gone, for example because that
        ' warehouse has just become the requester.
        If cmbSupplier.SelectedIndex < 0 AndAlso cmbSupplier.Items.Count > 0 Then cmbSupplier.SelectedIndex = 0
    End Sub

    ''' <summary>The requesting warehouse chosen in cmbRequester, or 0 when none is chosen.</summary>
    Private Function RequesterId() As Integer
        Return If(WarehouseHelper.GetSelectedWarehouseId(cmbRequester), 0)
    End Function

    ''' <summary>
    ''' Returns 0 both when nothing is selected and when a branch or head-office node is selected.
    ''' The wizard and BuildLine therefore get 0 for any target that is not a warehouse.
    ''' </summary>
    Private Function SupplierWarehouseId() As Integer
        Dim p = TryCast(cmbSupplier.SelectedItem, Place)
        If p Is Nothing OrElse p.Node IsNot Nothing Then Return 0
        Return p.WarehouseID
    End Function

    ' ====================================================================
    ' طلب جديد — الأصناف
    ' ====================================================================

    Private Sub BuildNewTab()
        Dim headerBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(8, 8, 8, 4),
            .BackColor = Color.FromArgb(245, 247, 250)}
        headerBar.Controls.AddRange(New Control() {
            StockVoucherCommon.VoucherCaption("من مخزن (الطالب)"), cmbRequester,
            StockVoucherCommon.VoucherCaption("إلى مخزن (المطلوب منه)"), cmbSupplier,
            StockVoucherCommon.VoucherCaption("ملاحظات"), txtNotes})

        Dim toolBar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 44, .Padding = New Padding(8, 5, 8, 0)}
        toolBar.Controls.AddRange(New Control() {
            btnNew, btnRetrieve,
            StockVoucherCommon.VoucherCaption("إضافة صنف (كود / إسم / باركود)"), txtAdd,
            btnRemove, btnSave})

        gridLines.Columns.Add("colCode", "الكود")
        gridLines.Columns.Add("colName", "الصنف")
        gridLines.Columns.Add("colUnit", "الوحدة")
        gridLines.Columns.Add("colQty", "الكمية")
        gridLines.Columns.Add("colBalance", "الرصيد")
        gridLines.Columns.Add("colReorder", "حد الطلب")
        gridLines.Columns.Add("colSupplier", "رصيد المطلوب منه")
        gridLines.Columns.Add("colCost", "س.الشراء")
        gridLines.Columns.Add("colCompany", "الشركة")
        gridLines.Columns("colName").FillWeight = 250
        ' Only the quantity column is editable; every other column is display-only.
        For Each c As DataGridViewColumn In gridLines.Columns
            c.ReadOnly = (c.Name <> "colQty")
        Next
        gridLines.Columns("colQty").DefaultCellStyle.BackColor = Color.LightYellow
        gridLines.Columns("colQty").DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        tabNew.Controls.Add(gridLines)
        tabNew.Controls.Add(lblTotals)
        tabNew.Controls.Add(toolBar)
        tabNew.Controls.Add(headerBar)
        gridLines.BringToFront()

        AddHandler btnNew.Click, Sub() ClearRequest(True)
        AddHandler btnRetrieve.Click, Sub() OpenWizard()
        AddHandler btnRemove.Click, Sub()
                                        ' Returns when there is no current row or the row has no
                                        ' matching entry in _lines.
                                        If gridLines.CurrentRow Is Nothing OrElse gridLines.CurrentRow.Index >= _lines.Count Then Return
                                        _lines.RemoveAt(gridLines.CurrentRow.Index)
                                        RefreshLines()
                                    End Sub
        AddHandler btnSave.Click, Async Sub() Await SaveAsync()
        AddHandler txtAdd.KeyDown, Async Sub(s, e)
                                       If e.KeyCode = Keys.Enter Then
                                           e.SuppressKeyPress = True
                                           Await AddByTextAsync()
                                       End If
                                   End Sub
        ' Parses the edited quantity. Non-numeric or negative input is ignored and the previous
        ' Qty stays in _lines. Zero is accepted, and such lines are dropped at save.
        AddHandler gridLines.CellEndEdit, Sub(s, e)
                                              If e.RowIndex < 0 OrElse e.RowIndex >= _lines.Count Then Return
                                              Dim q As Decimal
                                              If Decimal.TryParse(Convert.ToString(gridLines.Rows(e.RowIndex).Cells("colQty").Value), q) AndAlso q >= 0D Then
                                                  _lines(e.RowIndex).Qty = q
                                              End If
                                              RefreshTotals()
                                          End Sub
        ' A new requester rebuilds the supplier list without it and discards the draft lines,
        ' since their balances were computed for the previous requester.
        AddHandler cmbRequester.SelectedIndexChanged, Sub()
                                                          If _loading Then Return
                                                          FillSuppliers()
                                                          If _lines.Count > 0 Then
                                                              _lines.Clear()
                                                              RefreshLines()
                                                              ShowStatus("اتغير المخزن الطالب، فاتمسحت الأصناف.", Color.DarkOrange)
                                                          End If
                                                      End Sub
    End Sub

    ''' <summary>
    ''' The wizard receives the requester id and name, plus the supplier warehouse id (0 when the
    ''' target is a node).
    ''' </summary>
    Private Sub OpenWizard()
        If RequesterId() <= 0 Then
            MessageBox.Show("اختار المخزن الطالب الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        Using wiz As New frmRequestItemsWizard(RequesterId(), cmbRequester.Text, SupplierWarehouseId())
            If wiz.ShowDialog(Me) <> DialogResult.OK Then Return
            ' الاسترجاع بيكون زيادة فوق اللي في الطلب (مش بيشيل اللي ضفته من الباركود)
            Dim added As Integer = 0
            ' Merges instead of replacing. New products are appended, and existing ones take the
            ' wizard's quantity; only the appended ones are counted. Example: lines A(5) and B(2)
            ' with a wizard result of B(7) and C(3) give A(5), B(7), C(3), and the status reports
            ' 1 added.
            For Each nw In wiz.Result
                Dim ex = _lines.FirstOrDefault(Function(l) l.ProductId = nw.ProductId)
                If ex Is Nothing Then
                    _lines.Add(nw)
                    added += 1
                Else
                    ex.Qty = nw.Qty
                End If
            Next
            RefreshLines()
            ShowStatus("اتضاف " & added.ToString() & " صنف من الاسترجاع (عدّل الكميات لو محتاج).", Color.DarkGreen)
        End Using
    End Sub

    Private Async Function AddByTextAsync() As Task
        ' Triggered by Enter in txtAdd; does nothing on blank text or when no requester is chosen.
        Dim term As String = txtAdd.Text.Trim()
        If term = "" OrElse RequesterId() <= 0 Then Return
        Dim cs = ModCS.cs
        ' The ids are captured before any await, so the line is built for the selection that was
        ' current when Enter was pressed.
        Dim requester As Integer = RequesterId()
        Dim supplier As Integer = SupplierWarehouseId()
        Try
            Dim found As DataTable = Await Task.Run(Function() BranchViewsHelper.FindProductsForBalance(cs, term))
            If found.Rows.Count = 0 Then
                ShowStatus("مفيش صنف بالكلام ده.", Color.DarkOrange)
                Return
            End If
            Dim row As DataRow = found.Rows(0)
            ' Several matches open the picker; cancelling it returns Nothing and aborts the add.
            If found.Rows.Count > 1 Then
                row = PickProduct(found)
                If row Is Nothing Then Return
            End If
            Dim pid As Integer = Convert.ToInt32(row("PID"))
            ' Checked before the background build to avoid a needless query for a product already
            ' in the draft.
            If _lines.Any(Function(l) l.ProductId = pid) Then
                ShowStatus("الصنف موجود في الطلب؛ عدّل كميته.", Color.DarkOrange)
                Return
            End If
            Dim line As RequestLine = Await Task.Run(Function() frmRequestItemsWizard.BuildLine(cs, pid, requester, supplier, 1D))
            ' Checked again because _lines can change while BuildLine runs (another Enter or a
            ' wizard merge). The new line starts with a quantity of 1.
            If line Is Nothing OrElse _lines.Any(Function(l) l.ProductId = pid) Then Return
            _lines.Add(line)
            RefreshLines()
            ' Puts the cursor in edit mode on the quantity of the newly appended last row, so the
            ' user can type over the default of 1 straight away.
            gridLines.CurrentCell = gridLines.Rows(gridLines.Rows.Count - 1).Cells("colQty")
            gridLines.BeginEdit(True)
            txtAdd.Clear()
        Catch ex As Exception
            ShowStatus("تعذر الإضافة: " & ex.Message, Color.DarkRed)
        End Try
    End Function

    ''' <summary>
    ''' Modal picker. Grid rows are added in table order, so a grid row index maps directly to
    ''' table.Rows. Double-click or Enter sets chosen and closes with OK; closing any other way
    ''' returns Nothing.
    ''' </summary>
    Private Function PickProduct(table As DataTable) As DataRow
        Using dlg As New Form With {.Text = "اختار الصنف", .Size = New Size(560, 420),
            .StartPosition = FormStartPosition.CenterParent, .RightToLeft = RightToLeft.Yes,
            .RightToLeftLayout = True, .Font = Font, .MinimizeBox = False, .ShowInTaskbar = False}
            Dim g As DataGridView = StockVoucherCommon.NewVoucherGrid(False)
            g.Columns.Add("colCode", "الكود") : g.Columns.Add("colName", "الإسم")
            g.Columns("colName").FillWeight = 260
            For Each r As DataRow In table.Rows : g.Rows.Add(r("ProductCode"), r("ProductName")) : Next
            Dim chosen As DataRow = Nothing
            AddHandler g.CellDoubleClick, Sub(s, e)
                                              If e.RowIndex < 0 Then Return
                                              chosen = table.Rows(e.RowIndex) : dlg.DialogResult = DialogResult.OK
                                          End Sub
            AddHandler g.KeyDown, Sub(s, e)
                                      If e.KeyCode = Keys.Enter AndAlso g.CurrentRow IsNot Nothing Then
                                          e.SuppressKeyPress = True
                                          chosen = table.Rows(g.CurrentRow.Index) : dlg.DialogResult = DialogResult.OK
                                      End If
                                  End Sub
            dlg.Controls.Add(g)
            Return If(dlg.ShowDialog(Me) = DialogResult.OK, chosen, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Rebuilds gridLines from _lines. Balances are shown in the chosen unit by dividing by Factor,
    ''' and cost per chosen unit is found by multiplying. Example: Factor 12 and BaseCost 1.50 show
    ''' 18.00. The reorder point is shown as stored, without dividing.
    ''' </summary>
    Private Sub RefreshLines()
        gridLines.Rows.Clear()
        For Each l In _lines
            gridLines.Rows.Add(l.Code, l.Name, l.UnitName, StockVoucherCommon.QtyText(l.Qty),
                StockVoucherCommon.QtyText(l.BalanceBase / l.Factor), StockVoucherCommon.QtyText(l.ReorderPoint),
                If(l.SupplierBalanceBase.HasValue, StockVoucherCommon.QtyText(l.SupplierBalanceBase.Value / l.Factor), ""),
                (l.BaseCost * l.Factor).ToString("N2"), l.Company)
        Next
        RefreshTotals()
    End Sub

    Private Sub RefreshTotals()
        ' Approximate cost is the sum of Qty × Factor × BaseCost. Example: 2 × 12 × 1.50 = 36.00.
        Dim total As Decimal = _lines.Sum(Function(l) l.Qty * l.Factor * l.BaseCost)
        lblTotals.Text = "عدد الأصناف: " & _lines.Count.ToString() & "     إجمالي التكلفة التقريبي: " & total.ToString("N2")
    End Sub

    ''' <summary>
    ''' Called with askFirst False after a successful save, so no confirmation is shown then.
    ''' </summary>
    Private Sub ClearRequest(askFirst As Boolean)
        If askFirst AndAlso _lines.Count > 0 Then
            If MessageBox.Show("مسح الأصناف وبدء طلب جديد؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        End If
        _lines.Clear()
        txtNotes.Clear()
        RefreshLines()
    End Sub

    Private Async Function SaveAsync() As Task
        ' Commits any quantity still being edited, so CellEndEdit updates _lines before it is
        ' read.
        gridLines.EndEdit()
        Dim requester As Integer = RequesterId()
        Dim target = TryCast(cmbSupplier.SelectedItem, Place)
        If requester <= 0 OrElse target Is Nothing Then
            MessageBox.Show("اختار المخزن الطالب والمطلوب منه.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' Lines with zero quantity are skipped, and each quantity is converted to base units
        ' rounded to 4 decimals. Example: Qty 2.5 with Factor 12 gives BaseQty 30.
        Dim draftLines As List(Of BranchStockRequestDraftLine) = _lines.Where(Function(l) l.Qty > 0D).Select(
            Function(l) New BranchStockRequestDraftLine With {
                .ProductID = l.ProductId,
                .ProductCode = l.Code,
                .ProductName = l.Name,
                .BaseQty = Decimal.Round(l.Qty * l.Factor, 4)}).ToList()
        If draftLines.Count = 0 Then
            MessageBox.Show("مفيش أصناف بكمية في الطلب.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If MessageBox.Show("حفظ طلب بـ " & draftLines.Count.ToString() & " صنف من «" & target.Text & "» لـ«" & cmbRequester.Text & "»؟",
                           Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim cs = ModCS.cs
        Dim notes As String = txtNotes.Text
        Dim userId As String = CurrentUserId
        btnSave.Enabled = False
        Try
            ' For a warehouse target, WarehouseID is passed and Node is Nothing; for a node
            ' target, 0 and the node are passed. The helper returns the new request number.
            Dim requestNo As String = Await Task.Run(Function() BranchStockRequestHelper.SendWarehouseStockRequest(
                cs, requester, If(target.Node Is Nothing, target.WarehouseID, 0), target.Node, draftLines, notes, userId))
            ' The draft is cleared only after the helper succeeds; on an exception the lines and
            ' notes stay for another try, and Finally re-enables the button.
            ClearRequest(False)
            Await ReloadRequestsAsync()
            ShowStatus("اتحفظ الطلب " & requestNo & " — مستني موافقة «" & target.Text & "».", Color.DarkGreen)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            btnSave.Enabled = True
        End Try
    End Function

    ' ====================================================================
    ' قايمة الطلبات + القرارات
    ' ====================================================================

    Private Sub BuildListTab()
        gridRequests.Columns.Add("colNo", "رقم الطلب")
        gridRequests.Columns.Add("colDate", "التاريخ")
        gridRequests.Columns.Add("colFrom", "الطالب")
        gridRequests.Columns.Add("colTo", "المطلوب منه")
        gridRequests.Columns.Add("colLines", "عدد الأصناف")
        gridRequests.Columns.Add("colStatus", "الحالة")
        gridRequests.Columns.Add("colTransfer", "إذن الصرف")
        gridRequests.Columns.Add("colNote", "ملاحظات / القرار")
        gridRequests.Columns("colNote").FillWeight = 200

        gridRequestLines.Columns.Add("colLineNo", "")
        gridRequestLines.Columns.Add("colCode", "الكود")
        gridRequestLines.Columns.Add("colName", "الصنف")
        gridRequestLines.Columns.Add("colUnit", "الوحدة")
        gridRequestLines.Columns.Add("colRequested", "المطلوب")
        gridRequestLines.Columns.Add("colRequesterBalance", "رصيد الطالب")
        gridRequestLines.Columns.Add("colApproved", "الموافق")
        ' Holds the line number but stays hidden; the number is also kept in _requestLineUnits for
        ' approval.
        gridRequestLines.Columns("colLineNo").Visible = False
        gridRequestLines.Columns("colName").FillWeight = 250
        For Each c As DataGridViewColumn In gridRequestLines.Columns
            ' Only the approved quantity is editable.
            c.ReadOnly = (c.Name <> "colApproved")
        Next
        gridRequestLines.Columns("colApproved").DefaultCellStyle.BackColor = Color.LightYellow

        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(gridRequests)
        split.Panel2.Controls.Add(gridRequestLines)

        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True,
            .AutoSizeMode = AutoSizeMode.GrowAndShrink, .Padding = New Padding(8, 6, 8, 4),
            .BackColor = Color.FromArgb(245, 247, 250)}
        bar.Controls.AddRange(New Control() {
            StockVoucherCommon.VoucherCaption("الصرف من مخزن"), cmbSupplyFrom,
            StockVoucherCommon.VoucherCaption("ملاحظة / سبب"), txtDecision,
            btnApprove, btnReject, btnCancel, btnRefresh})

        tabList.Controls.Add(split)
        tabList.Controls.Add(bar)
        split.BringToFront()
        ' Keeps the splitter at 45% of the height on every layout once the height exceeds 220.
        ' SplitterDistance throws when the value does not fit the current minimum sizes, and the
        ' empty Catch ignores that.
        AddHandler split.Layout, Sub()
                                     Try
                                         If split.Height > 220 Then split.SplitterDistance = CInt(split.Height * 0.45)
                                     Catch
                                     End Try
                                 End Sub

        ' Each selection change reloads the lines, and that load also refreshes the decision
        ' buttons.
        AddHandler gridRequests.SelectionChanged, Async Sub() Await LoadRequestLinesAsync()
        AddHandler btnApprove.Click, Async Sub() Await DecideAsync("approve")
        AddHandler btnReject.Click, Async Sub() Await DecideAsync("reject")
        AddHandler btnCancel.Click, Async Sub() Await DecideAsync("cancel")
        AddHandler btnRefresh.Click, Async Sub() Await ReloadRequestsAsync()
    End Sub

    ''' <summary>
    ''' Unknown status codes are shown as they are.
    ''' </summary>
    Private Shared Function StatusText(status As String) As String
        Select Case status
            Case "SENT" : Return "مستني"
            Case "APPROVED" : Return "اتوافق"
            Case "REJECTED" : Return "اترفض"
            Case "CANCELLED" : Return "اتلغى"
            Case Else : Return status
        End Select
    End Function

    ''' <summary>
    ''' Counts requests that are still SENT and addressed to this node; returns 0 before the first
    ''' load.
    ''' </summary>
    Private Function PendingForMe() As Integer
        If _requests Is Nothing Then Return 0
        Return _requests.AsEnumerable().Count(Function(r)
                                                  Return Convert.ToString(r("Status")) = "SENT" AndAlso IsIncoming(r)
                                              End Function)
    End Function

    ''' <summary>
    ''' Incoming means the target node is this node and the request is either internal or from
    ''' another node. Example with _myNode 3: From 5 To 3 is incoming; From 3 To 3 is incoming only
    ''' when IsInternal is true.
    ''' </summary>
    Private Function IsIncoming(r As DataRow) As Boolean
        Return Convert.ToInt32(r("ToNodeID")) = _myNode AndAlso
               (Convert.ToBoolean(r("IsInternal")) OrElse Convert.ToInt32(r("FromNodeID")) <> _myNode)
    End Function

    ''' <summary>
    ''' Any request from this node counts, internal ones included. A SENT internal request is
    ''' therefore both incoming and outgoing, and approve, reject and cancel are all enabled for it.
    ''' </summary>
    Private Function IsOutgoing(r As DataRow) As Boolean
        Return Convert.ToInt32(r("FromNodeID")) = _myNode
    End Function

    Private Sub FillRequests(table As DataTable)
        _requests = table
        gridRequests.Rows.Clear()
        For Each r As DataRow In table.Rows
            Dim isInternal As Boolean = Convert.ToBoolean(r("IsInternal"))
            ' With no from-warehouse name, the node name is shown; for internal requests, only the
            ' warehouse; otherwise "node — warehouse".
            Dim fromText As String = If(IsDBNull(r("FromWarehouseName")), Convert.ToString(r("FromName")),
                    If(isInternal, "", Convert.ToString(r("FromName")) & " — ") & Convert.ToString(r("FromWarehouseName")))
            ' Internal requests show the target warehouse, node 0 shows head office, and any other
            ' target shows its node name.
            Dim toText As String = If(isInternal, Convert.ToString(r("ToWarehouseName")),
                    If(Convert.ToInt32(r("ToNodeID")) = 0, "الإدارة", Convert.ToString(r("ToName"))))
            Dim note As String = Convert.ToString(r("Notes"))
            ' The decision note is appended after a separator only when it is not blank.
            If Not IsDBNull(r("DecisionNote")) AndAlso Convert.ToString(r("DecisionNote")).Trim() <> "" Then
                note = note & " | " & Convert.ToString(r("DecisionNote"))
            End If
            Dim i = gridRequests.Rows.Add(r("RequestNo"), Convert.ToDateTime(r("RequestedAt")).ToString("yyyy/MM/dd HH:mm"),
                                          fromText, toText, r("LineCount"), StatusText(Convert.ToString(r("Status"))),
                                          Convert.ToString(r("TransferNo")), note)
            ' The DataRow is kept on the grid row; SelectedRequest reads it back for the buttons,
            ' the line load and the decisions.
            gridRequests.Rows(i).Tag = r
            ' Highlights requests that are waiting for this node's decision.
            If Convert.ToString(r("Status")) = "SENT" AndAlso IsIncoming(r) Then
                gridRequests.Rows(i).DefaultCellStyle.BackColor = Color.LightYellow
            End If
        Next
        UpdateDecisionButtons()
        ' Loads the lines of whichever row is current after the refill.
        LoadRequestLinesAsync()
    End Sub

    Private Function SelectedRequest() As DataRow
        Return If(gridRequests.CurrentRow Is Nothing, Nothing, TryCast(gridRequests.CurrentRow.Tag, DataRow))
    End Function

    ''' <summary>
    ''' Approve and reject are enabled only for a SENT incoming request, cancel only for a SENT
    ''' outgoing one; with no selection all three are disabled.
    ''' </summary>
    Private Sub UpdateDecisionButtons()
        Dim r = SelectedRequest()
        Dim sent As Boolean = (r IsNot Nothing AndAlso Convert.ToString(r("Status")) = "SENT")
        btnApprove.Enabled = sent AndAlso IsIncoming(r)
        btnReject.Enabled = sent AndAlso IsIncoming(r)
        btnCancel.Enabled = sent AndAlso IsOutgoing(r)
    End Sub

    Private Async Function ReloadRequestsAsync() As Task
        Dim cs = ModCS.cs
        Try
            FillRequests(Await Task.Run(Function() BranchStockRequestHelper.LoadBranchStockRequests(cs)))
        Catch ex As Exception
            ShowStatus("تعذر التحميل: " & ex.Message, Color.DarkRed)
        End Try
    End Function

    Private Async Function LoadRequestLinesAsync() As Task
        _linesLoadVersion += 1
        Dim version As Integer = _linesLoadVersion
        ' The grid and the unit list are cleared before the await, so they stay empty and in step
        ' while the query runs.
        gridRequestLines.Rows.Clear()
        _requestLineUnits.Clear()
        Dim req As DataRow = SelectedRequest()
        UpdateDecisionButtons()
        If req Is Nothing Then Return
        Dim requestGuid As Guid = DirectCast(req("RequestGuid"), Guid)
        Dim cs = ModCS.cs
        Try
            Dim lines As DataTable = Await Task.Run(Function() BranchStockRequestHelper.LoadBranchStockRequestLines(cs, requestGuid))
            ' Drops this result if the selection changed or a newer load started during the query.
            If SelectedRequest() IsNot req OrElse version <> _linesLoadVersion Then Return
            For Each r As DataRow In lines.Rows
                Dim pid As Integer = Convert.ToInt32(r("ProductID"))
                Dim requested As Decimal = Convert.ToDecimal(r("RequestedBaseQty"))
                ' DisplayUnitFor picks the display unit from the product's unit info and the
                ' requested quantity. Every shown quantity is then divided by that unit's factor.
                Dim unit As StockVoucherCommon.UnitChoice = StockVoucherCommon.DisplayUnitFor(ProductUnitHelper.LoadProductUnitInfo(pid), requested)
                ' An approved quantity that has not been set defaults to the requested one, so the
                ' approver starts from the full amount.
                Dim approved As Decimal = If(IsDBNull(r("ApprovedBaseQty")), requested, Convert.ToDecimal(r("ApprovedBaseQty")))
                _requestLineUnits.Add(Tuple.Create(Convert.ToInt32(r("LineNumber")), unit, requested))
                gridRequestLines.Rows.Add(r("LineNumber"), r("ProductCode"), r("ProductName"), unit.Name,
                    StockVoucherCommon.QtyText(requested / unit.Factor),
                    StockVoucherCommon.QtyText(Convert.ToDecimal(r("RequesterBaseQty")) / unit.Factor),
                    StockVoucherCommon.QtyText(approved / unit.Factor))
            Next
            ' Internal requests fix the supply warehouse to the request's ToWarehouseID and lock
            ' the combo; for other requests the approver chooses.
            Dim isInternal As Boolean = Convert.ToBoolean(req("IsInternal"))
            If isInternal AndAlso Not IsDBNull(req("ToWarehouseID")) Then
                cmbSupplyFrom.SelectedValue = Convert.ToInt32(req("ToWarehouseID"))
            End If
            cmbSupplyFrom.Enabled = Not isInternal
        Catch ex As Exception
            ShowStatus("تعذر قراءة الأصناف: " & ex.Message, Color.DarkRed)
        End Try
    End Function

    Private Async Function DecideAsync(action As String) As Task
        Dim req As DataRow = SelectedRequest()
        If req Is Nothing Then Return
        ' Commits any pending edit in the approved column before it is parsed.
        gridRequestLines.EndEdit()
        Dim requestGuid As Guid = DirectCast(req("RequestGuid"), Guid)
        Dim requestNo As String = Convert.ToString(req("RequestNo"))
        Dim note As String = txtDecision.Text.Trim()
        Dim userId As String = CurrentUserId
        Dim cs = ModCS.cs
        Try
            Select Case action
                Case "approve"
                    Dim approved As New Dictionary(Of Integer, Decimal)
                    ' Relies on row i of gridRequestLines matching _requestLineUnits(i). Each
                    ' display quantity is turned into base units with that line's factor, rounded
                    ' to 4 decimals and keyed by line number. Example: 3 with factor 12 gives 36.
                    For i As Integer = 0 To _requestLineUnits.Count - 1
                        Dim qty As Decimal
                        ' A single invalid or negative row aborts the whole approval before
                        ' anything is sent.
                        If Not Decimal.TryParse(Convert.ToString(gridRequestLines.Rows(i).Cells("colApproved").Value), qty) OrElse qty < 0D Then
                            MessageBox.Show("الكمية الموافق عليها في السطر " & (i + 1).ToString() & " مش رقم صحيح.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return
                        End If
                        approved(_requestLineUnits(i).Item1) = Decimal.Round(qty * _requestLineUnits(i).Item2.Factor, 4)
                    Next
                    ' Only an Integer SelectedValue is accepted; no selection or a value of
                    ' another type gives 0, which leads to the prompt below.
                    Dim supplyFrom As Integer = If(cmbSupplyFrom.SelectedValue IsNot Nothing AndAlso TypeOf cmbSupplyFrom.SelectedValue Is Integer,
                                                   Convert.ToInt32(cmbSupplyFrom.SelectedValue), 0)
                    If supplyFrom <= 0 Then
                        MessageBox.Show("اختار مخزن الصرف.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    If MessageBox.Show("موافقة على الطلب " & requestNo & " وصرف الكميات من «" & cmbSupplyFrom.Text & "»؟" & vbCrLf &
                                       "هيتعمل إذن صرف دلوقتي (الأقدم صلاحية أولاً)، ويتستلم من «استلام إذن صرف».",
                                       Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                    ' The helper returns the number of the transfer document it creates.
                    Dim transferNo As String = Await Task.Run(Function() BranchStockRequestHelper.ApproveStockRequest(cs, requestGuid, supplyFrom, approved, note, userId))
                    ShowStatus("اتوافق على الطلب " & requestNo & " واتعمل إذن الصرف " & transferNo & ".", Color.DarkGreen)
                Case "reject"
                    ' Rejecting needs a reason in txtDecision; cancelling does not.
                    If note = "" Then
                        MessageBox.Show("اكتب سبب الرفض في «ملاحظة / سبب».", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        txtDecision.Focus()
                        Return
                    End If
                    If MessageBox.Show("رفض الطلب " & requestNo & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                    Await Task.Run(Sub() BranchStockRequestHelper.RejectStockRequest(cs, requestGuid, note, userId))
                    ShowStatus("اترفض الطلب " & requestNo & ".", Color.DarkGreen)
                Case "cancel"
                    If MessageBox.Show("إلغاء الطلب " & requestNo & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                    Await Task.Run(Sub() BranchStockRequestHelper.CancelStockRequest(cs, requestGuid, userId))
                    ShowStatus("اتلغى الطلب " & requestNo & ".", Color.DarkGreen)
            End Select
            txtDecision.Clear()
            ' ReloadRequestsAsync can write an error to the label, so the decision message is
            ' saved first and then shown again in green.
            Dim message As String = lblStatus.Text
            Await ReloadRequestsAsync()
            ShowStatus(message, Color.DarkGreen)
        Catch ex As Exception
            ' Helper failures are shown in a message box, and the list is not reloaded.
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

End Class
