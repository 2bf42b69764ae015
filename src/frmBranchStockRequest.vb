''' <summary>
''' طلبات الأصناف بين الفروع: الفرع يطلب صنف من فرع تاني، والمطلوب منه يوافق
''' ويكمل الكميات المكتوبة وقت الموافقة فقط، ويترحّل تلقائياً كتحويل وارد.
''' </summary>
Public Class frmBranchStockRequest

    ''' <summary>
    ''' Holds one selectable unit for the product chosen in the new-request tab. Factor converts a
    ''' quantity in this unit to the smallest unit, and ToString supplies the text that cmbUnit
    ''' shows.
    ''' </summary>
    Private Class UnitItem
        Public Property Name As String = ""
        Public Property Factor As Decimal = 1
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Passed as the acting user to the send, approve, reject and cancel helpers. Each method
    ''' copies it into a local before Task.Run so the background call gets a fixed value.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    ''' <summary>
    ''' Lines of the request being built, with at most one entry per product because AddLine merges
    ''' repeats. Its order matches the rows of gridDraft, which RefreshDraft rebuilds in list order,
    ''' so the remove button can delete by the grid row index.
    ''' </summary>
    Private ReadOnly _draft As New List(Of BranchStockRequestDraftLine)()
    ''' <summary>
    ''' Product picked in gridProducts. 0 means nothing is picked: SelectProductAsync resets it to 0
    ''' first, and AddLine refuses to add a line while it is 0 or less.
    ''' </summary>
    Private _productId As Integer
    Private _productCode As String = ""
    Private _productName As String = ""

    ''' <summary>
    ''' This branch's node id. It stays -1 until LoadAllAsync succeeds, and FillRequests compares
    ''' each request's From/To node with it to decide whether the request is incoming or mine.
    ''' </summary>
    Private _myNode As Integer = -1
    ''' <summary>
    ''' Set while LoadAllAsync is running. It blocks a second overlapping load, and UpdateButtons
    ''' disables approve, reject and cancel while it is set.
    ''' </summary>
    Private _busy As Boolean

    Public Sub New()
        Text = "طلبات الأصناف بين الفروع"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1100, 640)
        StartPosition = FormStartPosition.CenterParent

        BuildNewTab()
        BuildListTab()
        tabs.TabPages.Add(tabNew)
        tabs.TabPages.Add(tabList)
        Controls.Add(tabs)
        Controls.Add(lblStatus)
        Controls.Add(lblWho)
        tabs.BringToFront()
        ' The first load waits for the Shown event so the window is already visible while the
        ' background queries run.
        AddHandler Shown, Async Sub() Await LoadAllAsync()
    End Sub

    ''' <summary>
    ''' Grids are read-only unless editable is True. EditOnEnter makes a writable cell, such as
    ''' colApproved, go into edit mode as soon as it gets focus.
    ''' </summary>
    Private Shared Function NewGrid(Optional editable As Boolean = False) As DataGridView
        Return New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = Not editable, .AllowUserToAddRows = False,
                                        .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
                                        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False,
                                        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
                                        .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None,
                                        .EditMode = DataGridViewEditMode.EditOnEnter}
    End Function

    Private Shared Function Caption(value As String) As Label
        Return New Label() With {.Text = value, .AutoSize = True, .Margin = New Padding(4, 8, 2, 0)}
    End Function

    Private Sub BuildListTab()
        gridRequests.Columns.Add("colNo", "رقم الطلب")
        gridRequests.Columns.Add("colFrom", "الطالب")
        gridRequests.Columns.Add("colTo", "مطلوب من")
        gridRequests.Columns.Add("colLines", "سطور")
        gridRequests.Columns.Add("colStatus", "الحالة")
        gridRequests.Columns.Add("colAt", "اتطلب")
        gridRequests.Columns.Add("colDecided", "القرار")
        gridRequests.Columns.Add("colTransfer", "التحويل")
        gridRequests.Columns.Add("colNote", "ملاحظات")
        ' These three hidden columns carry the request Guid and the incoming/mine flags computed
        ' in FillRequests. SelectedRequest and SelectedFlag read them back, so their names must
        ' stay in step with those methods.
        gridRequests.Columns.Add("colGuid", "")
        gridRequests.Columns.Add("colIncoming", "")
        gridRequests.Columns.Add("colMine", "")
        gridRequests.Columns("colGuid").Visible = False
        gridRequests.Columns("colIncoming").Visible = False
        gridRequests.Columns("colMine").Visible = False
        gridRequests.Columns("colLines").FillWeight = 40
        gridRequests.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        gridLines.Columns.Add("colLine", "")
        gridLines.Columns.Add("colPid", "")
        gridLines.Columns.Add("colCode", "الكود")
        gridLines.Columns.Add("colName", "الصنف")
        gridLines.Columns.Add("colRequested", "المطلوب (صغرى)")
        gridLines.Columns.Add("colUnits", "بالوحدات")
        gridLines.Columns.Add("colTheirs", "رصيد الطالب")
        gridLines.Columns.Add("colMine", "رصيدك في المخزن")
        gridLines.Columns.Add("colApproved", "الموافق (صغرى)")
        gridLines.Columns("colLine").Visible = False
        gridLines.Columns("colPid").Visible = False
        gridLines.Columns("colName").FillWeight = 200
        gridLines.Columns("colUnits").FillWeight = 150
        ' Only the approved-quantity column is ever writable. LoadLinesAsync further locks it
        ' unless the selected request is incoming.
        For Each col As DataGridViewColumn In gridLines.Columns
            col.ReadOnly = (col.Name <> "colApproved")
        Next
        gridLines.Columns("colApproved").DefaultCellStyle.BackColor = Color.LightYellow

        Dim splitList As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitList.Panel1.Controls.Add(gridRequests)
        splitList.Panel2.Controls.Add(gridLines)

        Dim bottom As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(6), .WrapContents = False}
        bottom.Controls.AddRange(New Control() {
            Caption("الطلب الوارد ← اصرف من:"), cmbWarehouse,
            Caption("ملاحظة / سبب"), txtDecisionNote,
            btnApprove, btnReject, btnCancel, btnRefresh})
        tabList.Controls.Add(splitList)
        tabList.Controls.Add(bottom)
        splitList.BringToFront()

        AddHandler tabList.Layout,
            Sub()
                Try
                    ' Puts the splitter at half the height once the container is taller than 200.
                    ' Any exception from setting SplitterDistance during layout is swallowed.
                    If splitList.Height > 200 Then splitList.SplitterDistance = CInt(splitList.Height * 0.5)
                Catch
                End Try
            End Sub
        ' Lines reload both when the request selection changes and when the warehouse changes,
        ' because the stock figures shown for an incoming request come from the chosen warehouse.
        AddHandler gridRequests.SelectionChanged, Async Sub() Await LoadLinesAsync()
        AddHandler cmbWarehouse.SelectedIndexChanged, Async Sub() Await LoadLinesAsync()
        AddHandler btnApprove.Click, Async Sub() Await ApproveAsync()
        AddHandler btnReject.Click, Async Sub() Await RejectAsync()
        AddHandler btnCancel.Click, Async Sub() Await CancelAsync()
        AddHandler btnRefresh.Click, Async Sub() Await LoadAllAsync()
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Validates the picked product and the typed quantity, converts the quantity to smallest
    ''' units, and merges it into _draft. For example, 2 of a unit with factor 12 gives 24. Adding 5
    ''' more of the factor-1 unit for the same product raises that line to 29.
    ''' </summary>
    Private Sub AddLine()
        If _productId <= 0 Then
            MessageBox.Show("دوّر على الصنف واختاره الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim qty As Decimal
        If Not Decimal.TryParse(txtQty.Text.Trim(), qty) OrElse qty <= 0 Then
            MessageBox.Show("اكتب الكمية.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim unit = TryCast(cmbUnit.SelectedItem, UnitItem)
        ' If no unit item is selected the factor is 1. The product is rounded to 4 decimals, which
        ' matches the "0.####" format used for display.
        Dim baseQty = Decimal.Round(qty * If(unit Is Nothing, 1D, unit.Factor), 4)
        Dim existing = _draft.FirstOrDefault(Function(d) d.ProductID = _productId)
        If existing Is Nothing Then
            _draft.Add(New BranchStockRequestDraftLine() With {.ProductID = _productId, .ProductCode = _productCode,
                                                               .ProductName = _productName, .BaseQty = baseQty})
        Else
            existing.BaseQty += baseQty
        End If
        ' Clears the quantity and returns focus to the search box, ready for the next product.
        txtQty.Clear()
        RefreshDraft()
        txtSearch.Focus()
        txtSearch.SelectAll()
    End Sub

    ''' <summary>
    ''' Rebuilds every draft row from _draft. It reloads unit info for each line so the breakdown
    ''' column shows the quantity split into the product's units.
    ''' </summary>
    Private Sub RefreshDraft()
        gridDraft.Rows.Clear()
        For Each line In _draft
            gridDraft.Rows.Add(line.ProductCode, line.ProductName, line.BaseQty.ToString("0.####"),
                               ProductUnitHelper.FormatUnitBreakdown(ProductUnitHelper.LoadProductUnitInfo(line.ProductID), line.BaseQty))
        Next
    End Sub

    ''' <summary>
    ''' Fills the request list. A row is incoming only when it is SENT to this node, and mine only
    ''' when it is SENT from this node. Approved, rejected and other rows therefore carry both flags
    ''' False and enable no action buttons.
    ''' </summary>
    Private Sub FillRequests(requests As DataTable)
        gridRequests.Rows.Clear()
        For Each row As DataRow In requests.Rows
            Dim st = Convert.ToString(row("Status"))
            Dim incoming = st = "SENT" AndAlso Convert.ToInt32(row("ToNodeID")) = _myNode
            Dim mine = st = "SENT" AndAlso Convert.ToInt32(row("FromNodeID")) = _myNode
            Dim stTxt As String
            Select Case st
                Case "SENT" : stTxt = If(incoming, "وارد — مستني ردك", "مستني الرد")
                Case "APPROVED" : stTxt = "اتوافق واتبعت"
                Case "REJECTED" : stTxt = "اترفض"
                ' Any status other than SENT, APPROVED or REJECTED is shown with the cancelled
                ' wording.
                Case Else : stTxt = "اتلغى"
            End Select
            ' The decision column stays blank while DecidedAt is null. Otherwise it shows the time
            ' followed by who decided.
            Dim decided = If(IsDBNull(row("DecidedAt")), "", Convert.ToDateTime(row("DecidedAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Txt(row("DecidedBy")))
            ' A decision note, when present, replaces the requester's original note in the notes
            ' column.
            Dim note = If(Txt(row("DecisionNote")) <> "", Txt(row("DecisionNote")), Txt(row("Notes")))
            Dim idx = gridRequests.Rows.Add(Txt(row("RequestNo")), Txt(row("FromName")), Txt(row("ToName")), row("LineCount"),
                                            stTxt, Convert.ToDateTime(row("RequestedAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Txt(row("RequestedBy")),
                                            decided, Txt(row("TransferNo")), note, row("RequestGuid").ToString(), incoming, mine)
            ' Incoming rows get the highlight first. Only other rows are coloured by status: red
            ' for rejected or cancelled, and orange for outgoing requests still waiting.
            If incoming Then
                gridRequests.Rows(idx).DefaultCellStyle.BackColor = Color.LightYellow
                gridRequests.Rows(idx).DefaultCellStyle.Font = New Font(gridRequests.Font, FontStyle.Bold)
            ElseIf st = "REJECTED" OrElse st = "CANCELLED" Then
                gridRequests.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkRed
            ElseIf st = "SENT" Then
                gridRequests.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkOrange
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is current. Otherwise it parses the Guid stored in the hidden
    ''' colGuid cell.
    ''' </summary>
    Private Function SelectedRequest() As Guid?
        If gridRequests.CurrentRow Is Nothing Then Return Nothing
        Return Guid.Parse(Convert.ToString(gridRequests.CurrentRow.Cells("colGuid").Value))
    End Function

    ''' <summary>
    ''' Returns False when no row is current. Otherwise it reads the Boolean stored in the named
    ''' hidden flag column.
    ''' </summary>
    Private Function SelectedFlag(column As String) As Boolean
        Return gridRequests.CurrentRow IsNot Nothing AndAlso CBool(gridRequests.CurrentRow.Cells(column).Value)
    End Function

    ''' <summary>
    ''' Approve needs an incoming request, no load in progress and a warehouse to issue from. Reject
    ''' needs only an incoming request. Cancel needs a request this branch sent that is still SENT.
    ''' </summary>
    Private Sub UpdateButtons()
        Dim incoming = Not _busy AndAlso SelectedFlag("colIncoming")
        btnApprove.Enabled = incoming AndAlso cmbWarehouse.SelectedValue IsNot Nothing
        btnReject.Enabled = incoming
        btnCancel.Enabled = Not _busy AndAlso SelectedFlag("colMine")
    End Sub

    Private Shared Function Txt(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' Makes sure the request schema exists, then reads the node id and name, the warehouses, the
    ''' destinations and all requests in one background call. All controls are updated after the
    ''' Await returns, back on the UI thread. The connection string is copied first so the lambda
    ''' does not read ModCS.cs off the UI thread.
    ''' </summary>
    Private Async Function LoadAllAsync() As Task
        If _busy Then Exit Function
        _busy = True
        UpdateButtons()
        lblStatus.ForeColor = Color.DimGray
        lblStatus.Text = "جاري التحميل..."
        Dim cs As String = ModCS.cs
        Try
            Dim data = Await Task.Run(Function()
                                          BranchStockRequestHelper.EnsureBranchStockRequestSchema(cs)
                                          Return New With {.Node = BranchCashTransferHelper.GetMyNodeId(cs),
                                                           .Name = BranchCashTransferHelper.GetMyNodeName(cs),
                                                           .Warehouses = BranchStockTransferHelper.GetMyStockWarehouses(cs),
                                                           .Destinations = BranchCashTransferHelper.GetTransferDestinations(cs),
                                                           .Requests = BranchStockRequestHelper.LoadBranchStockRequests(cs)}
                                      End Function)
            _myNode = data.Node
            lblWho.Text = "إنت دلوقتي على: " & data.Name
            ' Remembers the chosen destination by NodeID and reselects it after rebinding. If that
            ' node is no longer in the new list, the combo keeps the default selection.
            Dim previous = If(TypeOf cmbTo.SelectedItem Is BranchNodeInfo,
                              DirectCast(cmbTo.SelectedItem, BranchNodeInfo).NodeID, -1)
            cmbTo.DataSource = Nothing
            cmbTo.DataSource = data.Destinations
            For Each node In data.Destinations
                If node.NodeID = previous Then cmbTo.SelectedItem = node
            Next
            ' The issuing warehouse is kept across reloads by restoring the previous SelectedValue
            ' once the new list is bound.
            Dim warehouseBefore = cmbWarehouse.SelectedValue
            cmbWarehouse.DisplayMember = "WarehouseName"
            cmbWarehouse.ValueMember = "WarehouseID"
            cmbWarehouse.DataSource = data.Warehouses
            If warehouseBefore IsNot Nothing Then cmbWarehouse.SelectedValue = warehouseBefore
            FillRequests(data.Requests)
            ' Counts waiting requests by the same rule FillRequests uses for the incoming flag:
            ' SENT and addressed to this node.
            Dim waiting = data.Requests.AsEnumerable().Count(Function(r) Convert.ToString(r("Status")) = "SENT" AndAlso
                                                                         Convert.ToInt32(r("ToNodeID")) = _myNode)
            lblStatus.ForeColor = If(waiting > 0, Color.DarkOrange, Color.DarkGreen)
            lblStatus.Text = If(waiting > 0, waiting.ToString() & " طلب وارد مستني ردك (في «الطلبات»).", "مفيش طلبات واردة مستنية.")
            ' Switches to the list tab only when the user is on the new-request tab with an empty
            ' draft, so a request in progress is never hidden.
            If waiting > 0 AndAlso tabs.SelectedTab Is tabNew AndAlso _draft.Count = 0 Then tabs.SelectedTab = tabList
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر التحميل: " & ex.Message
        Finally
            _busy = False
            UpdateButtons()
        End Try
    End Function

    ''' <summary>
    ''' A blank search does nothing. Results replace the product grid, and focus moves into the grid
    ''' when at least one product is found.
    ''' </summary>
    Private Async Function SearchAsync() As Task
        Dim pattern = txtSearch.Text.Trim()
        If pattern = "" Then Exit Function
        Dim cs As String = ModCS.cs
        Try
            Dim results = Await Task.Run(Function() BranchViewsHelper.FindProductsForBalance(cs, pattern))
            gridProducts.Rows.Clear()
            For Each row As DataRow In results.Rows
                gridProducts.Rows.Add(row("PID"), row("ProductCode"), row("ProductName"))
            Next
            If results.Rows.Count = 0 Then
                lblStatus.ForeColor = Color.DarkOrange
                lblStatus.Text = "مفيش صنف بالكلام ده."
            Else
                gridProducts.Focus()
            End If
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر البحث: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Clears the current product first, so a failed or empty selection leaves AddLine refusing. It
    ''' then fills cmbUnit with unit levels 1 to 3 and selects the first one.
    ''' </summary>
    Private Async Function SelectProductAsync() As Task
        _productId = 0
        lblHave.Text = ""
        If gridProducts.CurrentRow Is Nothing Then Exit Function
        Dim pid As Integer = Convert.ToInt32(gridProducts.CurrentRow.Cells("colPid").Value)
        _productId = pid
        _productCode = Convert.ToString(gridProducts.CurrentRow.Cells("colCode").Value)
        _productName = Convert.ToString(gridProducts.CurrentRow.Cells("colName").Value)
        Dim info = ProductUnitHelper.LoadProductUnitInfo(pid)
        cmbUnit.Items.Clear()
        For level = 1 To 3
            cmbUnit.Items.Add(New UnitItem() With {.Name = ProductUnitHelper.GetUnitNameByLevel(info, level),
                                                   .Factor = ProductUnitHelper.GetFactorToSmall(info, level)})
        Next
        cmbUnit.SelectedIndex = 0
        Dim cs As String = ModCS.cs
        Try
            Dim have = Await Task.Run(Function() BranchStockRequestHelper.GetMyPlaceBalance(cs, pid))
            ' The balance is shown only if the same product is still selected when the background
            ' lookup finishes, so a slow answer for an earlier row is discarded. Lookup errors
            ' just leave the label empty.
            If pid = _productId Then lblHave.Text = "رصيدك: " & ProductUnitHelper.FormatUnitBreakdown(info, have)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Requires at least one draft line and a destination, then asks for confirmation. The draft
    ''' list is copied with ToList before the background send.
    ''' </summary>
    Private Async Function SendAsync() As Task
        If _draft.Count = 0 Then
            MessageBox.Show("ضيف أصناف للطلب.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If
        Dim toNode = TryCast(cmbTo.SelectedItem, BranchNodeInfo)
        If toNode Is Nothing Then
            MessageBox.Show("اختار المكان اللي هتطلب منه.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If
        If MessageBox.Show("إرسال طلب " & _draft.Count.ToString() & " صنف إلى «" & toNode.Name & "»؟",
                           Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Function
        Dim cs As String = ModCS.cs
        Dim lines = _draft.ToList()
        Dim notes = txtNotes.Text
        Dim user = CurrentUserId
        btnSend.Enabled = False
        Try
            Dim requestNo = Await Task.Run(Function() BranchStockRequestHelper.SendStockRequest(cs, toNode, lines, notes, user))
            ' The draft and notes are cleared only after the helper returns a request number. On
            ' an exception they stay as they were, so the user can retry.
            _draft.Clear()
            RefreshDraft()
            txtNotes.Clear()
            ' The reload runs before the success message is written, so its status text is
            ' replaced. If another load is already running, LoadAllAsync returns at once.
            Await LoadAllAsync()
            lblStatus.ForeColor = Color.DarkGreen
            lblStatus.Text = "اتبعت الطلب " & requestNo & ". لما يوافقوا، الأصناف هتوصلك كتحويل وارد في «تحويل الأصناف بين الفروع»."
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            btnSend.Enabled = True
        End Try
    End Function

    ''' <summary>
    ''' Shows the lines of the selected request. For an incoming request with a warehouse selected,
    ''' it looks up that warehouse's balance once per distinct product on the background thread. In
    ''' every other case warehouseId is 0 and no balances are fetched.
    ''' </summary>
    Private Async Function LoadLinesAsync() As Task
        UpdateButtons()
        Dim request = SelectedRequest()
        If Not request.HasValue Then
            gridLines.Rows.Clear()
            Exit Function
        End If
        Dim incoming = SelectedFlag("colIncoming")
        Dim warehouseId As Integer = If(incoming AndAlso TypeOf cmbWarehouse.SelectedValue Is Integer,
                                        Convert.ToInt32(cmbWarehouse.SelectedValue), 0)
        Dim cs As String = ModCS.cs
        Try
            Dim data = Await Task.Run(Function()
                                          Dim lines = BranchStockRequestHelper.LoadBranchStockRequestLines(cs, request.Value)
                                          Dim balances As New Dictionary(Of Integer, Decimal)()
                                          If warehouseId > 0 Then
                                              For Each ln As DataRow In lines.Rows
                                                  Dim lpid As Integer = Convert.ToInt32(ln("ProductID"))
                                                  If Not balances.ContainsKey(lpid) Then
                                                      balances(lpid) = BranchStockTransferHelper.GetWarehouseBalance(cs, lpid, warehouseId)
                                                  End If
                                              Next
                                          End If
                                          Return New With {.Lines = lines, .Balances = balances}
                                      End Function)
            ' If the selection changed while the lines were loading, this result belongs to
            ' another request and is dropped.
            If Not Nullable.Equals(SelectedRequest(), request) Then Exit Function
            gridLines.Rows.Clear()
            For Each ln As DataRow In data.Lines.Rows
                Dim lpid As Integer = Convert.ToInt32(ln("ProductID"))
                Dim info = ProductUnitHelper.LoadProductUnitInfo(lpid)
                Dim asked As Decimal = Convert.ToDecimal(ln("RequestedBaseQty"))
                Dim theirBalanceTxt As String = ""
                Dim approvedDefault As String
                If incoming Then
                    ' The value named theirs is the selected warehouse's balance, and it goes into
                    ' colMine. colTheirs shows the RequesterBaseQty stored on the line.
                    Dim theirs As Decimal = If(data.Balances.ContainsKey(lpid), data.Balances(lpid), 0D)
                    theirBalanceTxt = ProductUnitHelper.FormatUnitBreakdown(info, theirs)
                    ' Suggests the smaller of the requested quantity and the warehouse balance,
                    ' never below zero. Asked 30 with balance 12 gives 12. A balance of -5 gives
                    ' 0.
                    approvedDefault = Math.Max(0D, Math.Min(asked, theirs)).ToString("0.####")
                Else
                    ' Requests that are not incoming show the quantity already approved, or blank
                    ' when none is stored.
                    approvedDefault = If(IsDBNull(ln("ApprovedBaseQty")), "",
                                         Convert.ToDecimal(ln("ApprovedBaseQty")).ToString("0.####"))
                End If
                gridLines.Rows.Add(ln("LineNumber"), lpid, Txt(ln("ProductCode")), Txt(ln("ProductName")),
                                   asked.ToString("0.####"), ProductUnitHelper.FormatUnitBreakdown(info, asked),
                                   ProductUnitHelper.FormatUnitBreakdown(info, Convert.ToDecimal(ln("RequesterBaseQty"))),
                                   theirBalanceTxt, approvedDefault)
            Next
            ' Approved quantities are editable, and the warehouse-balance column is visible, only
            ' for an incoming request.
            gridLines.Columns("colApproved").ReadOnly = Not incoming
            gridLines.Columns("colMine").Visible = incoming
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر تحميل السطور: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reads every line's approved quantity, keyed by line number. A blank cell counts as 0. One
    ''' unparseable or negative value cancels the whole approval.
    ''' </summary>
    Private Async Function ApproveAsync() As Task
        Dim request = SelectedRequest()
        If Not request.HasValue OrElse Not SelectedFlag("colIncoming") Then Exit Function
        ' Commits a cell that is still being edited, so its typed value is included.
        gridLines.EndEdit()
        Dim approvals As New Dictionary(Of Integer, Decimal)()
        Dim allFull As Boolean = True
        For Each row As DataGridViewRow In gridLines.Rows
            Dim entered As String = Convert.ToString(row.Cells("colApproved").Value).Trim()
            If entered = "" Then entered = "0"
            Dim value As Decimal
            If Not Decimal.TryParse(entered, value) OrElse value < 0 Then
                MessageBox.Show("الكمية الموافق عليها للصنف «" & Convert.ToString(row.Cells("colName").Value) & "» مش مظبوطة.",
                                Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Function
            End If
            approvals(Convert.ToInt32(row.Cells("colLine").Value)) = value
            ' colRequested holds the "0.####" text written by LoadLinesAsync, and it is parsed
            ' back here for comparison. Requested 24 with 20 entered marks the approval as
            ' partial.
            If value < Decimal.Parse(Convert.ToString(row.Cells("colRequested").Value)) Then allFull = False
        Next
        Dim reason As String = txtDecisionNote.Text.Trim()
        ' A partial approval needs a reason. The decision note is used if filled; otherwise the
        ' user is prompted, and a blank answer aborts.
        If Not allFull AndAlso reason = "" Then
            reason = InputBox("سبب الموافقة على كمية أقل من المطلوب؟", Text, "")
            If String.IsNullOrWhiteSpace(reason) Then Exit Function
        End If
        ' btnApprove is only enabled while a warehouse is selected, so SelectedValue is expected
        ' to hold a warehouse id here.
        Dim warehouseId As Integer = Convert.ToInt32(cmbWarehouse.SelectedValue)
        If MessageBox.Show("موافقة وإرسال الكميات المكتوبة من «" & cmbWarehouse.Text & "»؟" & vbCrLf &
                           "هيتعمل تحويل أصناف للطالب، والكميات هتخرج من المخزن دلوقتي (الأقدم صلاحية أولاً).",
                           Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Function
        Dim cs As String = ModCS.cs
        Dim user = Me.CurrentUserId
        Try
            ' The helper returns the transfer number shown in the status line, then the list is
            ' reloaded.
            Dim receiptNo = Await Task.Run(Function() BranchStockRequestHelper.ApproveStockRequest(cs, request.Value, warehouseId, approvals, reason, user))
            txtDecisionNote.Clear()
            Await LoadAllAsync()
            lblStatus.ForeColor = Color.DarkGreen
            lblStatus.Text = "اتوافق على الطلب واتبعت التحويل " & receiptNo & "."
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Only incoming requests can be rejected, and a reason is mandatory. It comes from the note
    ''' box or, when that is empty, from a prompt, and a blank answer aborts.
    ''' </summary>
    Private Async Function RejectAsync() As Task
        Dim request = SelectedRequest()
        If Not request.HasValue OrElse Not SelectedFlag("colIncoming") Then Exit Function
        Dim reason As String = txtDecisionNote.Text.Trim()
        If reason = "" Then reason = InputBox("سبب رفض الطلب؟", Text, "")
        If String.IsNullOrWhiteSpace(reason) Then Exit Function
        Dim cs As String = ModCS.cs
        Dim user = Me.CurrentUserId
        Try
            Await Task.Run(Sub() BranchStockRequestHelper.RejectStockRequest(cs, request.Value, reason, user))
            txtDecisionNote.Clear()
            Await LoadAllAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Only requests sent by this branch and still SENT can be cancelled, after confirmation.
    ''' </summary>
    Private Async Function CancelAsync() As Task
        Dim request = SelectedRequest()
        If Not request.HasValue OrElse Not SelectedFlag("colMine") Then Exit Function
        If MessageBox.Show("إلغاء الطلب ده؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Function
        Dim cs As String = ModCS.cs
        Dim user = Me.CurrentUserId
        Try
            Await Task.Run(Sub() BranchStockRequestHelper.CancelStockRequest(cs, request.Value, user))
            Await LoadAllAsync()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' Builds the new-request tab: a search and quantity bar, the search results over the draft,
    ''' and a bar for the destination, notes and send.
    ''' </summary>
    Private Sub BuildNewTab()
        Dim bottom As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 44, .Padding = New Padding(6), .WrapContents = False}
        bottom.Controls.AddRange(New Control() {
            Caption("اطلب من"), cmbTo, Caption("ملاحظة"), txtNotes, btnSend})

        Dim top As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(6, 4, 6, 4), .WrapContents = False}
        top.Controls.AddRange(New Control() {
            Caption("الصنف (كود / اسم / باركود):"), txtSearch, Caption("الكمية"), txtQty, cmbUnit, btnAdd, btnRemove, lblHave})

        gridProducts.Columns.Add("colPid", "")
        gridProducts.Columns.Add("colCode", "الكود")
        gridProducts.Columns.Add("colName", "الصنف")
        gridProducts.Columns("colPid").Visible = False
        gridProducts.Columns("colCode").FillWeight = 35
        gridDraft.Columns.Add("colCode", "الكود")
        gridDraft.Columns.Add("colName", "الصنف")
        gridDraft.Columns.Add("colQty", "المطلوب (صغرى)")
        gridDraft.Columns.Add("colUnits", "بالوحدات")
        gridDraft.Columns("colName").FillWeight = 200
        gridDraft.Columns("colUnits").FillWeight = 160

        Dim split As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(gridProducts)
        split.Panel2.Controls.Add(gridDraft)

        tabNew.Controls.Add(split)
        tabNew.Controls.Add(top)
        tabNew.Controls.Add(bottom)
        ' The filling split is brought to the front so it docks last and takes the space left by
        ' the two Top-docked panels.
        split.BringToFront()
        AddHandler tabNew.Layout,
            Sub()
                Try
                    ' Gives the search results 40% of the height once the container is taller than
                    ' 200. Layout-time exceptions are ignored.
                    If split.Height > 200 Then split.SplitterDistance = CInt(split.Height * 0.4)
                Catch
                End Try
            End Sub

        AddHandler txtSearch.KeyDown,
            Async Sub(s, e)
                ' Enter in the search box runs the search. SuppressKeyPress keeps the key from
                ' reaching the text box.
                If e.KeyCode = Keys.Enter Then
                    e.SuppressKeyPress = True
                    Await SearchAsync()
                End If
            End Sub
        ' Each selection change in the results loads that product's units and this branch's
        ' balance.
        AddHandler gridProducts.SelectionChanged, Async Sub() Await SelectProductAsync()
        AddHandler txtQty.KeyDown,
            Sub(s, e)
                ' Enter in the quantity box adds the line, like the add button.
                If e.KeyCode = Keys.Enter Then
                    e.SuppressKeyPress = True
                    AddLine()
                End If
            End Sub
        AddHandler btnAdd.Click, Sub() AddLine()
        AddHandler btnRemove.Click,
            Sub()
                If gridDraft.CurrentRow Is Nothing Then Exit Sub
                ' Deletes by grid row index, which is valid only because gridDraft rows are
                ' rebuilt in _draft order.
                _draft.RemoveAt(gridDraft.CurrentRow.Index)
                RefreshDraft()
            End Sub
        AddHandler btnSend.Click, Async Sub() Await SendAsync()
    End Sub

End Class
