' Builds a right-to-left form that moves stock between branch locations in two steps. The send tab
' collects a draft of product quantities per expiry date from a chosen warehouse and submits it.
' The list tab shows transfers and lets the receiving side accept all, part or none of an incoming
' one. All quantities are kept in the smallest unit, converted from the chosen unit when a line is
' added. The heavier database calls go through the imported helper modules inside Task.Run, with
' the connection string read on the UI thread first. The node ID loaded by LoadAllAsync decides
' which transfers count as incoming, and the product-balance and transfer-line loads check after
' awaiting that the user's selection has not changed.
Imports Sales_and_Inventory_System.BranchCashTransferHelper
Imports Sales_and_Inventory_System.BranchStockTransferHelper
Imports Sales_and_Inventory_System.BranchViewsHelper
Imports Sales_and_Inventory_System.ModCS

''' <summary>
''' شاشة تحويل الأصناف بين الفروع: إرسال واستلام في الطرف التاني.
''' </summary>
Partial Public Class frmBranchStockTransfer
    Inherits Form

    ''' <summary>
    ''' User ID passed to the send and receive helper calls; it is copied to a local before each
    ''' background call.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    ''' <summary>
    ''' Pending lines for the next send. AddLine merges repeats, so there is at most one line per
    ''' product and expiry date. The list order matches the rows of gridDraft, which RemoveLine
    ''' relies on.
    ''' </summary>
    Private ReadOnly _draft As New List(Of BranchStockTransferDraftLine)

    ''' <summary>
    ''' This location's node ID, -1 until LoadAllAsync has loaded it, so before then no transfer is
    ''' treated as incoming.
    ''' </summary>
    Private _myNode As Integer = -1
    ''' <summary>
    ''' Set while LoadAllAsync runs; it makes an overlapping load return at once and keeps the
    ''' receive and reject buttons disabled.
    ''' </summary>
    Private _busy As Boolean

    ''' <summary>
    ''' Entry of the unit combo. It holds the unit level, its display name and Factor, the number of
    ''' smallest units in one of this unit, which AddLine uses to convert the typed quantity.
    ''' </summary>
    Private Class UnitItem
        Public Property Level As Integer
        Public Property Name As String = ""
        Public Property Factor As Decimal = 1D
        ''' <summary>
        ''' The combo displays items through ToString, so only the unit name appears.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    ''' <summary>
    ''' Creates every control in code and lays out both tabs. It then docks the status label at the
    ''' bottom and the node label at the top, and brings the tab control to the front so it fills
    ''' only the space they leave.
    ''' </summary>
    Public Sub New()
        lblWho = New Label() With {.AutoSize = False, .Dock = DockStyle.Top, .Height = 26, .Font = New Font("Tahoma", 10, FontStyle.Bold), .ForeColor = Color.Navy, .TextAlign = ContentAlignment.MiddleRight}
        tabs = New TabControl() With {.Dock = DockStyle.Fill, .RightToLeftLayout = True}
        tabSend = New TabPage("إرسال تحويل")
        tabList = New TabPage("التحويلات والوارد")

        ' عناصر تبويبة الإرسال
        cmbFrom = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
        cmbTo = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
        txtNotes = New TextBox() With {.Width = 220}
        btnSend = New Button() With {.Text = "إرسال التحويل", .Width = 120, .Height = 30}
        txtSearch = New TextBox() With {.Width = 220}
        txtQty = New TextBox() With {.Width = 70, .RightToLeft = RightToLeft.No}
        cmbUnit = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
        chkFefo = New CheckBox() With {.Text = "الأقدم صلاحية أولاً", .Checked = True, .AutoSize = True, .Margin = New Padding(6, 8, 4, 0)}
        btnAdd = New Button() With {.Text = "إضافة", .Width = 80, .Height = 28}
        btnRemove = New Button() With {.Text = "حذف السطر", .Width = 90, .Height = 28}
        gridProducts = NewGrid()
        gridExpiry = NewGrid()
        gridDraft = NewGrid()
        lblDraft = New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 24, .TextAlign = ContentAlignment.MiddleRight, .Padding = New Padding(8, 0, 8, 0), .Font = New Font("Tahoma", 10, FontStyle.Bold)}

        ' عناصر تبويبة الاستلام
        gridTransfers = NewGrid()
        gridLines = NewGrid(True)
        cmbInto = New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 180}
        txtReceiveNote = New TextBox() With {.Width = 200}
        btnReceiveAll = New Button() With {.Text = "استلام الكل", .Width = 100, .Height = 30}
        btnReceiveTyped = New Button() With {.Text = "استلام الكميات المكتوبة", .Width = 170, .Height = 30}
        btnRejectAll = New Button() With {.Text = "رفض الكل", .Width = 90, .Height = 30}
        btnRefresh = New Button() With {.Text = "تحديث", .Width = 80, .Height = 30}
        lblStatus = New Label() With {.AutoSize = False, .Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleCenter}

        Text = "تحويل الأصناف بين الفروع"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1100, 660)
        StartPosition = FormStartPosition.CenterParent

        BuildSendTab()
        BuildListTab()

        tabs.TabPages.Add(tabSend)
        tabs.TabPages.Add(tabList)
        Controls.Add(tabs)
        Controls.Add(lblStatus)
        Controls.Add(lblWho)
        tabs.BringToFront()

        ' Data loading waits for Shown, so the window is already visible while the first load
        ' runs.
        AddHandler Me.Shown, AddressOf OnFormShown
    End Sub

    ''' <summary>
    ''' Grids are read-only unless editable is passed; only the incoming-lines grid uses it, and
    ''' EditOnEnter lets its received cell be typed into as soon as it is reached.
    ''' </summary>
    Private Shared Function NewGrid(Optional editable As Boolean = False) As DataGridView
        Return New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = (Not editable), .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White, .BorderStyle = BorderStyle.None, .EditMode = DataGridViewEditMode.EditOnEnter}
    End Function

    Private Shared Function Caption(labelText As String) As Label
        Return New Label() With {.Text = labelText, .AutoSize = True, .Margin = New Padding(4, 8, 2, 0)}
    End Function

    Private Sub BuildListTab()
        gridTransfers.Columns.Add("colNo", "رقم التحويل")
        gridTransfers.Columns.Add("colFrom", "من")
        gridTransfers.Columns.Add("colTo", "إلى")
        gridTransfers.Columns.Add("colLines", "سطور")
        gridTransfers.Columns.Add("colCost", "التكلفة")
        gridTransfers.Columns.Add("colReceived", "قيمة المستلم")
        gridTransfers.Columns.Add("colStatus", "الحالة")
        gridTransfers.Columns.Add("colSent", "اتبعت")
        gridTransfers.Columns.Add("colResolved", "اتستلم")
        gridTransfers.Columns.Add("colNote", "ملاحظات")
        gridTransfers.Columns.Add("colGuid", "")
        gridTransfers.Columns.Add("colIncoming", "")
        gridTransfers.Columns("colGuid").Visible = False
        gridTransfers.Columns("colIncoming").Visible = False
        gridTransfers.Columns("colLines").FillWeight = 40
        gridTransfers.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)

        gridLines.Columns.Add("colLineNo", "")
        gridLines.Columns.Add("colCode", "الكود")
        gridLines.Columns.Add("colName", "الصنف")
        gridLines.Columns.Add("colExpiry", "الصلاحية")
        gridLines.Columns.Add("colQty", "المرسل (صغرى)")
        gridLines.Columns.Add("colUnits", "بالوحدات")
        gridLines.Columns.Add("colReceive", "المستلم (صغرى)")
        gridLines.Columns.Add("colCost", "التكلفة")
        gridLines.Columns("colLineNo").Visible = False
        gridLines.Columns("colName").FillWeight = 200
        gridLines.Columns("colUnits").FillWeight = 160
        ' Only the received quantity column starts editable; LoadLinesAsync later makes that
        ' column read-only as well for transfers that are not incoming.
        For Each col As DataGridViewColumn In gridLines.Columns
            col.ReadOnly = (col.Name <> "colReceive")
        Next
        gridLines.Columns("colReceive").DefaultCellStyle.BackColor = Color.LightYellow

        Dim splitList As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitList.Panel1.Controls.Add(gridTransfers)
        splitList.Panel2.Controls.Add(gridLines)
        Dim toolbar As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(6), .WrapContents = False}
        toolbar.Controls.AddRange(New Control() {
            Caption("الوارد المحدد ← استلام في:"), cmbInto, Caption("ملاحظة / سبب"), txtReceiveNote,
            btnReceiveAll, btnReceiveTyped, btnRejectAll, btnRefresh})
        tabList.Controls.Add(splitList)
        tabList.Controls.Add(toolbar)
        splitList.BringToFront()
        ' Resets the split to half the height on every layout pass. The 200 pixel guard skips
        ' small heights, and the Try swallows the exception SplitterDistance raises when a value
        ' falls outside the allowed range.
        AddHandler tabList.Layout, Sub()
                                       Try
                                           If splitList.Height > 200 Then splitList.SplitterDistance = CInt(splitList.Height * 0.5)
                                       Catch
                                       End Try
                                   End Sub

        ' Selecting a transfer loads its lines; the three action buttons all route to ReceiveAsync
        ' with a different mode.
        AddHandler gridTransfers.SelectionChanged, AddressOf OnTransferSelected
        AddHandler btnReceiveAll.Click, AddressOf OnReceiveAll
        AddHandler btnReceiveTyped.Click, AddressOf OnReceiveTyped
        AddHandler btnRejectAll.Click, AddressOf OnRejectAll
        AddHandler btnRefresh.Click, AddressOf OnRefresh
    End Sub

    ''' <summary>
    ''' The top bar holds the warehouses, destination and notes, and the search bar holds the
    ''' product, quantity, unit and the oldest-expiry-first check box. Below them, products and
    ''' expiry balances sit side by side above the draft grid.
    ''' </summary>
    Private Sub BuildSendTab()
        Dim top As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 44, .Padding = New Padding(6), .WrapContents = False}
        top.Controls.AddRange(New Control() {Caption("من مخزن"), cmbFrom, Caption("إلى"), cmbTo, Caption("ملاحظة"), txtNotes, btnSend})
        Dim searchBar As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(6, 4, 6, 4), .WrapContents = False}
        searchBar.Controls.AddRange(New Control() {Caption("الصنف (كود / اسم / باركود):"), txtSearch, Caption("الكمية"), txtQty, cmbUnit, chkFefo, btnAdd, btnRemove})

        gridProducts.Columns.Add("colPid", "")
        gridProducts.Columns.Add("colCode", "الكود")
        gridProducts.Columns.Add("colName", "الصنف")
        gridProducts.Columns("colPid").Visible = False
        gridProducts.Columns("colCode").FillWeight = 35
        gridExpiry.Columns.Add("colExpiry", "الصلاحية")
        gridExpiry.Columns.Add("colQty", "الرصيد (صغرى)")
        gridExpiry.Columns.Add("colUnits", "بالوحدات")
        gridExpiry.Columns("colUnits").FillWeight = 180
        gridDraft.Columns.Add("colCode", "الكود")
        gridDraft.Columns.Add("colName", "الصنف")
        gridDraft.Columns.Add("colExpiry", "الصلاحية")
        gridDraft.Columns.Add("colQty", "الكمية (صغرى)")
        gridDraft.Columns.Add("colUnits", "بالوحدات")
        gridDraft.Columns.Add("colCost", "التكلفة")
        gridDraft.Columns("colName").FillWeight = 200
        gridDraft.Columns("colUnits").FillWeight = 160

        Dim splitProducts As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Vertical}
        splitProducts.Panel1.Controls.Add(gridProducts)
        splitProducts.Panel2.Controls.Add(gridExpiry)
        Dim splitBottom As New SplitContainer() With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitBottom.Panel1.Controls.Add(splitProducts)
        splitBottom.Panel2.Controls.Add(gridDraft)
        splitBottom.Panel2.Controls.Add(lblDraft)
        gridDraft.BringToFront()
        tabSend.Controls.Add(splitBottom)
        tabSend.Controls.Add(searchBar)
        tabSend.Controls.Add(top)
        splitBottom.BringToFront()

        ' Same proportional sizing as the list tab: 45 percent of the height goes to the upper
        ' grids, and 55 percent of their width goes to the product list.
        AddHandler tabSend.Layout, Sub()
                                       Try
                                           If splitBottom.Height > 200 Then splitBottom.SplitterDistance = CInt(splitBottom.Height * 0.45)
                                           If splitProducts.Width > 300 Then splitProducts.SplitterDistance = CInt(splitProducts.Width * 0.55)
                                       Catch
                                       End Try
                                   End Sub
        ' Enter in the search box searches, and selecting a product loads its balances. Changing
        ' the sending warehouse clears the draft, and Enter in the quantity box adds the line.
        AddHandler txtSearch.KeyDown, AddressOf OnSearch
        AddHandler gridProducts.SelectionChanged, AddressOf OnProductSelected
        AddHandler cmbFrom.SelectedIndexChanged, AddressOf OnFromChanged
        AddHandler txtQty.KeyDown, AddressOf OnQtyEnter
        AddHandler btnAdd.Click, AddressOf OnAdd
        AddHandler btnRemove.Click, AddressOf OnRemove
        AddHandler btnSend.Click, AddressOf OnSend
    End Sub

    Public Sub Reset()
    End Sub

    ''' <summary>
    ''' Members are set before DataSource, so the combo binds with the warehouse name displayed and
    ''' the warehouse ID as SelectedValue from the start.
    ''' </summary>
    Private Shared Sub BindWarehouses(combo As ComboBox, table As DataTable)
        combo.DisplayMember = "WarehouseName"
        combo.ValueMember = "WarehouseID"
        combo.DataSource = table
    End Sub

    ''' <summary>
    ''' Rebuilds the balance grid from _expiry, one grid row per balance row in the same order,
    ''' which AddLine relies on when it maps the selected grid row back to a balance row.
    ''' </summary>
    Private Sub ShowExpiry()
        gridExpiry.Rows.Clear()
        If _expiry Is Nothing Then Exit Sub
        For Each row As DataRow In _expiry.Rows
            Dim expiry As Date? = If(IsDBNull(row("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(row("ExpiryDate")))
            ' The shown balance is stock minus what the draft already holds for the same expiry;
            ' for example, 50 in stock with 20 already drafted shows 30.
            Dim available As Decimal = Convert.ToDecimal(row("Qty")) - DraftQty(_productId, expiry)
            gridExpiry.Rows.Add(ExpiryText(expiry), available.ToString("0.####"), ProductUnitHelper.FormatUnitBreakdown(_unitInfo, available))
        Next
        ' The placeholder row appears only when there are no balance rows, so its index can never
        ' be mistaken for a balance row.
        If gridExpiry.Rows.Count = 0 Then
            gridExpiry.Rows.Add("—", "0", "مفيش رصيد في المخزن ده")
        End If
    End Sub

    ''' <summary>
    ''' State of the product whose balances are shown. _productId is 0 and _expiry is Nothing while
    ''' nothing is loaded or a load is still running, which AddLine checks.
    ''' </summary>
    Private _productId As Integer
    Private _productCode As String = ""
    Private _productName As String = ""
    Private _unitInfo As ProductUnitHelper.ProductUnitInfo
    Private _expiry As DataTable

    ''' <summary>
    ''' Nullable.Equals makes a line without an expiry date match only other lines without one.
    ''' </summary>
    Private Function DraftQty(productId As Integer, expiry As Date?) As Decimal
        Return _draft.Where(Function(d) d.ProductID = productId AndAlso Nullable.Equals(d.ExpiryDate, expiry)).Sum(Function(d) d.BaseQty)
    End Function

    ''' <summary>
    ''' Converts the typed quantity to smallest units and checks it against the free balance. It
    ''' then spreads the quantity over expiry buckets and merges each part into the draft.
    ''' </summary>
    Private Sub AddLine()
        If _productId <= 0 OrElse _expiry Is Nothing Then
            MessageBox.Show("دوّر على الصنف واختاره الأول.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim qty As Decimal
        ' Zero, negative or non-numeric quantities are rejected; parsing follows the current
        ' culture.
        If Not Decimal.TryParse(txtQty.Text.Trim(), qty) OrElse qty <= 0D Then
            MessageBox.Show("اكتب الكمية.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim unit As UnitItem = TryCast(cmbUnit.SelectedItem, UnitItem)
        ' A missing unit counts as factor 1. For example, 2 of a unit with factor 12 gives 24
        ' smallest units, rounded to four decimals.
        Dim baseQty As Decimal = Decimal.Round(qty * If(unit Is Nothing, 1D, unit.Factor), 4)

        ' رصيد كل صلاحية مخصوم منه اللي متحجز في المسودة
        Dim available As New List(Of Tuple(Of Date?, Decimal))()
        For Each row As DataRow In _expiry.Rows
            Dim expiry As Date? = If(IsDBNull(row("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(row("ExpiryDate")))
            Dim free As Decimal = Convert.ToDecimal(row("Qty")) - DraftQty(_productId, expiry)
            ' Buckets with nothing free are dropped, so the list keeps the order of the _expiry
            ' rows without exhausted dates.
            If free > 0D Then available.Add(Tuple.Create(expiry, free))
        Next

        ' With oldest-first off, the user must pick one expiry row, and only that date's free
        ' balance can be used.
        If Not chkFefo.Checked Then
            Dim selectedRow As Integer = If(gridExpiry.CurrentRow Is Nothing, -1, gridExpiry.CurrentRow.Index)
            ' A missing selection gives an index outside _expiry, and so does the placeholder row,
            ' since it only exists when _expiry is empty; either way the user is told to pick a
            ' row.
            If selectedRow < 0 OrElse selectedRow >= _expiry.Rows.Count Then
                MessageBox.Show("اختار الصلاحية من الجدول، أو علّم «الأقدم صلاحية أولاً».", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            Dim expiry As Date? = If(IsDBNull(_expiry.Rows(selectedRow)("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(_expiry.Rows(selectedRow)("ExpiryDate")))
            available = available.Where(Function(b) Nullable.Equals(b.Item1, expiry)).ToList()
        End If

        Dim totalFree As Decimal = available.Sum(Function(b) b.Item2)
        ' Allows 0.0001 of rounding slack before refusing; for example, 29.99995 free still passes
        ' for a request of 30.
        If totalFree + 0.0001D < baseQty Then
            MessageBox.Show("الرصيد المتاح " & totalFree.ToString("0.####") & " (صغرى)، والمطلوب " & baseQty.ToString("0.####") & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' Takes from each bucket in list order until the request is used up. For example, buckets
        ' of 10 and 30 with a request of 24 take 10 from the first and 14 from the second. With
        ' oldest-first on, this follows the order in which the balance rows were loaded.
        For Each bucket In available
            If baseQty <= 0D Then Exit For
            Dim take As Decimal = Math.Min(baseQty, bucket.Item2)
            Dim existing As BranchStockTransferDraftLine = _draft.FirstOrDefault(Function(d) d.ProductID = _productId AndAlso Nullable.Equals(d.ExpiryDate, bucket.Item1))
            If existing Is Nothing Then
                _draft.Add(New BranchStockTransferDraftLine() With {
                    .ProductID = _productId,
                    .ProductCode = _productCode,
                    .ProductName = _productName,
                    .ExpiryDate = bucket.Item1,
                    .BaseQty = take})
            Else
                ' Adding the same product and expiry again grows the existing line instead of
                ' creating a duplicate.
                existing.BaseQty += take
            End If
            baseQty -= take
        Next

        ' Redraws the draft and the balances so the free amounts drop by what was just added, then
        ' returns focus to the search box for the next product.
        txtQty.Clear()
        RefreshDraft()
        ShowExpiry()
        txtSearch.Focus()
        txtSearch.SelectAll()
    End Sub

    ''' <summary>
    ''' Draft and grid rows share the same order, so the current row index is also the draft index.
    ''' </summary>
    Private Sub RemoveLine()
        If gridDraft.CurrentRow Is Nothing Then Return
        _draft.RemoveAt(gridDraft.CurrentRow.Index)
        RefreshDraft()
    End Sub

    ''' <summary>
    ''' Redraws the draft grid and its total. Each call looks up the cost and unit breakdown for
    ''' every line again, on the UI thread.
    ''' </summary>
    Private Sub RefreshDraft()
        gridDraft.Rows.Clear()
        Dim total As Decimal = 0D
        Dim connStr As String = ModCS.cs
        For Each line In _draft
            Dim cost As Decimal = 0D
            Try
                ' Line cost is the base quantity times the product's base cost, rounded to two
                ' decimals away from zero. If the cost lookup throws, the line shows 0 and adds
                ' nothing to the total.
                cost = Decimal.Round(line.BaseQty * GetProductBaseCost(connStr, line.ProductID), 2, MidpointRounding.AwayFromZero)
            Catch
            End Try
            total += cost
            gridDraft.Rows.Add(line.ProductCode, line.ProductName, ExpiryText(line.ExpiryDate), line.BaseQty.ToString("0.####"), ProductUnitHelper.FormatUnitBreakdown(ProductUnitHelper.LoadProductUnitInfo(line.ProductID), line.BaseQty), cost.ToString("N2"))
        Next
        ' The label stays empty when the draft has no lines.
        lblDraft.Text = If(_draft.Count = 0, "", _draft.Count.ToString() & " سطر — إجمالي التكلفة " & total.ToString("N2"))
    End Sub

    ''' <summary>
    ''' Fills the transfer grid; the hidden Guid and incoming columns carry what SelectedTransfer
    ''' and SelectedIsIncoming read back.
    ''' </summary>
    Private Sub FillTransfers(transfers As DataTable)
        gridTransfers.Rows.Clear()
        For Each row As DataRow In transfers.Rows
            Dim status As String = Convert.ToString(row("Status"))
            ' Incoming means the transfer is still SENT and addressed to this node; a SENT
            ' transfer to another node is shown as on the way.
            Dim incoming As Boolean = status = "SENT" AndAlso Convert.ToInt32(row("ToNodeID")) = _myNode
            Dim statusText As String
            Select Case status
                Case "SENT" : statusText = If(incoming, "وارد — مستني استلامك", "في الطريق")
                Case "RECEIVED" : statusText = "اتستلم كله"
                Case "PARTIAL" : statusText = "اتستلم جزء (الباقي رجع)"
                ' Any status other than SENT, RECEIVED or PARTIAL is shown as rejected.
                Case Else : statusText = "اترفض (رجع للمرسل)"
            End Select
            Dim fromText As String = Txt(row("FromName")) & If(Txt(row("FromWarehouseName")) = "", "", " / " & Txt(row("FromWarehouseName")))
            Dim toText As String = Txt(row("ToName")) & If(Txt(row("ToWarehouseName")) = "", "", " / " & Txt(row("ToWarehouseName")))
            Dim resolved As String = If(IsDBNull(row("ResolvedAt")), "", Convert.ToDateTime(row("ResolvedAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Txt(row("ResolvedBy")))
            ' When a resolve note is present, it replaces the sender's notes in the single notes
            ' column.
            Dim noteShown As String = If(Txt(row("ResolveNote")) <> "", Txt(row("ResolveNote")), Txt(row("Notes")))

            Dim idx As Integer = gridTransfers.Rows.Add(
                Txt(row("TransferNo")), fromText, toText, row("LineCount"),
                Convert.ToDecimal(row("TotalCost")).ToString("N2"),
                If(IsDBNull(row("ReceivedCost")), "", Convert.ToDecimal(row("ReceivedCost")).ToString("N2")),
                statusText,
                Convert.ToDateTime(row("SentAt")).ToString("yyyy/MM/dd hh:mm tt") & " " & Txt(row("SentBy")),
                resolved, noteShown, row("TransferGuid").ToString(), incoming)
            ' Incoming rows are highlighted yellow and bold, rejected ones red, and transfers
            ' still on the way orange.
            If incoming Then
                gridTransfers.Rows(idx).DefaultCellStyle.BackColor = Color.LightYellow
                gridTransfers.Rows(idx).DefaultCellStyle.Font = New Font(gridTransfers.Font, FontStyle.Bold)
            ElseIf status = "REJECTED" Then
                gridTransfers.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkRed
            ElseIf status = "SENT" Then
                gridTransfers.Rows(idx).DefaultCellStyle.ForeColor = Color.DarkOrange
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is current; otherwise returns the Guid stored in the hidden
    ''' column.
    ''' </summary>
    Private Function SelectedTransfer() As Guid?
        If gridTransfers.CurrentRow Is Nothing Then Return Nothing
        Return Guid.Parse(Convert.ToString(gridTransfers.CurrentRow.Cells("colGuid").Value))
    End Function

    Private Function SelectedIsIncoming() As Boolean
        Return gridTransfers.CurrentRow IsNot Nothing AndAlso CBool(gridTransfers.CurrentRow.Cells("colIncoming").Value)
    End Function

    ''' <summary>
    ''' Receiving needs a target warehouse in cmbInto, but rejecting does not. The reject button
    ''' therefore depends only on the selection being incoming and no load running.
    ''' </summary>
    Private Sub UpdateReceiveButtons()
        Dim incoming = (Not _busy) AndAlso SelectedIsIncoming()
        btnReceiveAll.Enabled = incoming AndAlso cmbInto.SelectedValue IsNot Nothing
        btnReceiveTyped.Enabled = btnReceiveAll.Enabled
        btnRejectAll.Enabled = incoming
    End Sub

    ''' <summary>
    ''' Expiry is shown as month and year; a missing date shows the no-expiry text.
    ''' </summary>
    Private Shared Function ExpiryText(value As Date?) As String
        Return If(value.HasValue, value.Value.ToString("MM/yyyy"), "بدون صلاحية")
    End Function

    ''' <summary>
    ''' Turns Nothing or DBNull into an empty string and trims other values, so the empty checks in
    ''' FillTransfers handle both.
    ''' </summary>
    Private Shared Function Txt(value As Object) As String
        Return If(value IsNot Nothing AndAlso Not IsDBNull(value), Convert.ToString(value).Trim(), "")
    End Function

    ''' <summary>
    ''' Reloads everything in one background call: schema check, node, warehouses, destinations and
    ''' transfers. It then rebinds the combos, keeping the user's choices, and refreshes the
    ''' transfer list.
    ''' </summary>
    Private Async Function LoadAllAsync() As Task
        ' If a load is already running, this call returns immediately, so a refresh during a load
        ' is dropped rather than queued.
        If _busy Then Return
        _busy = True
        UpdateReceiveButtons()
        lblStatus.ForeColor = Color.DimGray
        lblStatus.Text = "جاري التحميل..."
        ' The connection string is read here on the UI thread and captured, so the background
        ' lambda does not read the form.
        Dim connStr As String = ModCS.cs
        Try
            ' The schema check runs first inside the same background task, before any of the
            ' queries.
            Dim info = Await Task.Run(
                Function()
                    EnsureBranchStockTransferSchema(connStr)
                    Return New With {
                        .Node = GetMyNodeId(connStr),
                        .Name = GetMyNodeName(connStr),
                        .Warehouses = GetMyStockWarehouses(connStr),
                        .Destinations = GetTransferDestinations(connStr),
                        .Transfers = LoadBranchStockTransfers(connStr)}
                End Function)

            _myNode = info.Node
            lblWho.Text = "إنت دلوقتي على: " & info.Name

            ' حفظ اختيار المخزن لو القائمة اتعيدت تحميل
            Dim keepFrom As Object = cmbFrom.SelectedValue
            ' The handler is detached during rebinding because OnFromChanged clears the draft, and
            ' rebinding to the same warehouse must keep it.
            RemoveHandler cmbFrom.SelectedIndexChanged, AddressOf OnFromChanged
            BindWarehouses(cmbFrom, info.Warehouses)
            If keepFrom IsNot Nothing Then cmbFrom.SelectedValue = keepFrom
            AddHandler cmbFrom.SelectedIndexChanged, AddressOf OnFromChanged
            ' If the previous warehouse could not be restored, the change handler runs once to
            ' clear the draft and load balances. Otherwise only the balances are reloaded.
            If Not Object.Equals(keepFrom, cmbFrom.SelectedValue) Then OnFromChanged(cmbFrom, EventArgs.Empty) Else Await LoadExpiryAsync()
            ' cmbInto gets its own copy of the table. Binding both combos to the same table would
            ' share one binding position, so choosing in one would move the other.
            BindWarehouses(cmbInto, info.Warehouses.Copy())

            ' Destination objects are new after each load, so the previous choice is restored by
            ' NodeID rather than by reference.
            Dim keepTo As Integer = If(TypeOf cmbTo.SelectedItem Is BranchNodeInfo, CType(cmbTo.SelectedItem, BranchNodeInfo).NodeID, -1)
            cmbTo.DataSource = info.Destinations
            For Each node As BranchNodeInfo In info.Destinations
                If node.NodeID = keepTo Then cmbTo.SelectedItem = node
            Next

            FillTransfers(info.Transfers)
            ' Uses the same incoming test as FillTransfers, counted for the status message.
            Dim incomingCount As Integer = info.Transfers.AsEnumerable().Count(
                Function(r) Convert.ToString(r("Status")) = "SENT" AndAlso Convert.ToInt32(r("ToNodeID")) = _myNode)
            lblStatus.ForeColor = If(incomingCount > 0, Color.DarkOrange, Color.DarkGreen)
            lblStatus.Text = If(incomingCount > 0,
                                incomingCount.ToString() & " تحويل وارد مستني الاستلام (في «التحويلات والوارد»).",
                                "مفيش تحويلات واردة مستنية.")
            ' Switches to the list tab only when incoming transfers are waiting and the user is on
            ' the send tab with an empty draft, so unfinished sending work stays in view.
            If incomingCount > 0 AndAlso tabs.SelectedTab Is tabSend AndAlso _draft.Count = 0 Then
                tabs.SelectedTab = tabList
            End If
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر التحميل: " & ex.Message
        Finally
            ' Cleared in Finally, even after a failure, so later loads and the receive buttons are
            ' not left locked.
            _busy = False
            UpdateReceiveButtons()
        End Try
    End Function

    ''' <summary>
    ''' بحث بالكود/الاسم/الباركود وتعبئة نتائج الأصناف. بيتم في خيط خلفي عشان الواجهة ماتقفش.
    ''' </summary>
    Private Async Function SearchAsync() As Task
        Dim searchText As String = txtSearch.Text.Trim()
        ' A blank search does nothing and keeps the previous results.
        If searchText = "" Then Return
        Dim connStr As String = ModCS.cs
        Try
            Dim products As DataTable = Await Task.Run(Function() FindProductsForBalance(connStr, searchText))
            gridProducts.Rows.Clear()
            For Each row As DataRow In products.Rows
                gridProducts.Rows.Add(row("PID"), row("ProductCode"), row("ProductName"))
            Next
            If products.Rows.Count = 0 Then
                lblStatus.ForeColor = Color.DarkOrange
                lblStatus.Text = "مفيش صنف بالكلام ده."
            Else
                ' Focus moves to the results so a product can be picked with the keyboard.
                gridProducts.Focus()
            End If
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر البحث: " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads the selected product's units and its expiry balances in the sending warehouse, then
    ''' shows them. With no product row or no sending warehouse the balances are cleared.
    ''' </summary>
    Private Async Function LoadExpiryAsync() As Task
        ' Cleared before any await, so AddLine refuses to add while new balances are loading or
        ' after the load fails.
        _productId = 0
        _expiry = Nothing
        If gridProducts.CurrentRow Is Nothing OrElse cmbFrom.SelectedValue Is Nothing Then
            ShowExpiry()
            Return
        End If
        Dim pid As Integer = Convert.ToInt32(gridProducts.CurrentRow.Cells("colPid").Value)
        Dim fromWarehouseId As Integer = Convert.ToInt32(cmbFrom.SelectedValue)
        _productCode = Convert.ToString(gridProducts.CurrentRow.Cells("colCode").Value)
        _productName = Convert.ToString(gridProducts.CurrentRow.Cells("colName").Value)
        _unitInfo = ProductUnitHelper.LoadProductUnitInfo(pid)
        cmbUnit.Items.Clear()
        ' Fills unit levels 1 to 3, each with its name and factor to the smallest unit; the first
        ' entry is preselected.
        For level = 1 To 3
            cmbUnit.Items.Add(New UnitItem() With {.Level = level,
                                                   .Name = ProductUnitHelper.GetUnitNameByLevel(_unitInfo, level),
                                                   .Factor = ProductUnitHelper.GetFactorToSmall(_unitInfo, level)})
        Next
        cmbUnit.SelectedIndex = 0
        Dim connStr As String = ModCS.cs
        Try
            ' Balances for this product in the sending warehouse are read on a background thread,
            ' using IDs captured beforehand.
            Dim balances As DataTable = Await Task.Run(Function() BranchStockTransferHelper.GetWarehouseExpiryBalances(connStr, pid, fromWarehouseId))
            ' Another product or warehouse may have been chosen while these balances loaded; only
            ' the latest choice is kept.
            If gridProducts.CurrentRow Is Nothing OrElse Convert.ToInt32(gridProducts.CurrentRow.Cells("colPid").Value) <> pid OrElse
               Not Equals(cmbFrom.SelectedValue, fromWarehouseId) Then Return
            _productId = pid
            _expiry = balances
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر تحميل الرصيد: " & ex.Message
        End Try
        ' Reached after success or failure; after a failure _expiry is still Nothing, so the grid
        ' is cleared. A stale result returns earlier and leaves the grid to the newer load.
        ShowExpiry()
    End Function

    ''' <summary>إرسال المسودة: الكميات بتخرج من مخزن الإرسال وتفضل في الطريق لحد ما الطرف التاني يستلم.</summary>
    Private Async Function SendAsync() As Task
        If _draft.Count = 0 Then
            MessageBox.Show("ضيف أصناف للتحويل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If cmbFrom.SelectedValue Is Nothing OrElse TryCast(cmbTo.SelectedItem, BranchNodeInfo) Is Nothing Then
            MessageBox.Show("اختار المخزن والمكان المستلم.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim fromWarehouseId As Integer = Convert.ToInt32(cmbFrom.SelectedValue)
        Dim dest As BranchNodeInfo = CType(cmbTo.SelectedItem, BranchNodeInfo)
        ' Nothing is sent unless the user confirms.
        If MessageBox.Show("إرسال " & _draft.Count.ToString() & " سطر من «" & cmbFrom.Text & "» إلى «" & dest.Name & "»؟" & vbCrLf & "الكميات هتخرج من المخزن دلوقتي وتفضل «في الطريق» لحد ما المكان التاني يستلم.", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim connStr As String = ModCS.cs
        ' The draft, notes and user are copied before the background call, so edits made during
        ' the send do not change what is submitted.
        Dim lines As List(Of BranchStockTransferDraftLine) = _draft.ToList()
        Dim notes As String = txtNotes.Text
        Dim userId As String = CurrentUserId
        ' The button stays disabled while the call runs, so the same draft cannot be submitted
        ' twice. Finally re-enables it whatever the outcome.
        btnSend.Enabled = False
        Try
            Dim transferNo As String = Await Task.Run(Function() SendStockTransfer(connStr, fromWarehouseId, dest, lines, notes, userId))
            ' On success, the draft is cleared and the balances reloaded so they reflect the send.
            ' On failure, the draft is kept so the user can retry.
            _draft.Clear()
            RefreshDraft()
            txtNotes.Clear()
            Await LoadExpiryAsync()
            ' LoadAllAsync returns at once if another load is running at this point.
            Await LoadAllAsync()
            lblStatus.ForeColor = Color.DarkGreen
            lblStatus.Text = "اتبعت التحويل " & transferNo & ". هيوصل للمكان التاني في الخلفية خلال دقيقة."
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            btnSend.Enabled = True
        End Try
    End Function

    ''' <summary>سطور التحويل المختار: مغلقة يظهر المستلم بحالته، واردة تقدر تكتب المستلم سطر سطر.</summary>
    Private Async Function LoadLinesAsync() As Task
        ' Clears the lines and updates the buttons first, so an earlier transfer's lines and
        ' actions do not linger for the new selection.
        gridLines.Rows.Clear()
        Dim transferId As Guid? = SelectedTransfer()
        UpdateReceiveButtons()
        If Not transferId.HasValue Then Return
        Dim incoming As Boolean = SelectedIsIncoming()
        Dim connStr As String = ModCS.cs
        Try
            Dim lines As DataTable = Await Task.Run(Function() LoadBranchStockTransferLines(connStr, transferId.Value))
            ' If a different transfer was selected during the load, these lines are discarded.
            If Not Nullable.Equals(SelectedTransfer(), transferId) Then Return
            gridLines.Rows.Clear()
            For Each row As DataRow In lines.Rows
                Dim baseQty As Decimal = Convert.ToDecimal(row("BaseQty"))
                ' The received column shows the recorded quantity when there is one. For an
                ' incoming transfer with none, it is prefilled with the sent quantity so typed
                ' mode starts from a full receipt; otherwise it stays blank.
                Dim received As String = If(IsDBNull(row("ReceivedBaseQty")),
                    If(incoming, baseQty.ToString("0.####"), ""),
                    Convert.ToDecimal(row("ReceivedBaseQty")).ToString("0.####"))
                gridLines.Rows.Add(row("LineNumber"), Txt(row("ProductCode")), Txt(row("ProductName")),
                    ExpiryText(If(IsDBNull(row("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(row("ExpiryDate")))),
                    baseQty.ToString("0.####"), ProductUnitHelper.FormatUnitBreakdown(ProductUnitHelper.LoadProductUnitInfo(Convert.ToInt32(row("ProductID"))), baseQty), received,
                    Convert.ToDecimal(row("LineCost")).ToString("N2"))
            Next
            ' Only incoming transfers allow typing received quantities.
            gridLines.Columns("colReceive").ReadOnly = Not incoming
        Catch ex As Exception
            lblStatus.ForeColor = Color.DarkRed
            lblStatus.Text = "تعذر تحميل السطور: " & ex.Message
        End Try
    End Function

    ''' <summary>استلام (mode: all كل المرسل / typed الكميات المكتوبة / none رفض الكل).</summary>
    Private Async Function ReceiveAsync(mode As String) As Task
        ' Mode all receives each line's full sent quantity, and none rejects everything. Any other
        ' value reads the typed quantities.
        Dim transferId As Guid? = SelectedTransfer()
        If Not transferId.HasValue OrElse Not SelectedIsIncoming() Then Return

        ' يثبت التعديل الجاري في الجدول قبل قراءة القيم (لو واقف في خانة مستلم)
        gridLines.EndEdit()
        ' Received quantity per transfer line number, in smallest units, passed whole to
        ' ReceiveStockTransfer.
        Dim received As New Dictionary(Of Integer, Decimal)()
        Dim allComplete As Boolean = True
        Dim somethingReceived As Boolean = False
        For Each r As DataGridViewRow In gridLines.Rows
            Dim lineNo As Integer = Convert.ToInt32(r.Cells("colLineNo").Value)
            ' The sent quantity is parsed back from its displayed text, which was formatted in the
            ' current culture, so Parse uses that same culture.
            Dim sent As Decimal = Decimal.Parse(Convert.ToString(r.Cells("colQty").Value))
            Dim value As Decimal
            Select Case mode
                Case "all" : value = sent
                Case "none" : value = 0D
                Case Else
                    ' Typed values must lie between 0 and the sent amount; the first bad line
                    ' stops the whole receipt with a message.
                    If Not Decimal.TryParse(Convert.ToString(r.Cells("colReceive").Value).Trim(), value) OrElse value < 0D OrElse value > sent Then
                        MessageBox.Show("الكمية المستلمة من «" & Convert.ToString(r.Cells("colName").Value) & "» لازم تبقى بين صفر و" & sent.ToString("0.####") & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
            End Select
            received(lineNo) = value
            ' For example, sent 10 and typed 6 gives allComplete False and somethingReceived True,
            ' so a reason is required. Rejecting everything sets both to False.
            If value < sent Then allComplete = False
            If value > 0D Then somethingReceived = True
        Next
        ' If no lines are loaded, there is nothing to submit.
        If received.Count = 0 Then Return

        Dim note As String = txtReceiveNote.Text.Trim()
        ' Any shortfall needs a reason. The note box is used when filled; otherwise the user is
        ' asked, and an empty answer cancels.
        If Not allComplete AndAlso note = "" Then
            note = InputBox(If(somethingReceived, "سبب عدم استلام الكمية كلها؟ الباقي هيرجع لمخزن المرسل.", "سبب الرفض؟ كل الكمية هترجع لمخزن المرسل."), Text)
            If String.IsNullOrWhiteSpace(note) Then Return
        End If

        ' Becomes 0 when no target warehouse is chosen, which can happen on the reject path since
        ' that button does not require one.
        Dim intoWarehouseId As Integer = If(cmbInto.SelectedValue Is Nothing, 0, Convert.ToInt32(cmbInto.SelectedValue))
        Dim question As String = If(Not somethingReceived, "رفض التحويل كله؟", "استلام " & If(allComplete, "كل الكميات", "الكميات المكتوبة") & " في «" & cmbInto.Text & "»؟")
        If MessageBox.Show(question, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Dim connStr As String = ModCS.cs
        Dim userId As String = CurrentUserId
        Try
            ' After the background call, the note is cleared and everything reloads so the
            ' transfer's new status shows.
            Await Task.Run(Sub() ReceiveStockTransfer(connStr, transferId.Value, intoWarehouseId, received, note, userId))
            txtReceiveNote.Clear()
            Await LoadAllAsync()
            lblStatus.ForeColor = Color.DarkGreen
            lblStatus.Text = If(somethingReceived, "اتستلم. ", "اترفض. ") & If(allComplete, "", "الباقي هيرجع لمخزن المرسل لما الرسالة توصله.")
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Event handlers are Async Sub and only await the matching task method; the first full load
    ''' runs once the form is shown.
    ''' </summary>
    Private Async Sub OnFormShown(sender As Object, e As EventArgs)
        Await LoadAllAsync()
    End Sub

    Private Async Sub OnSearch(s As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Suppressing the key press stops the text box from handling Enter itself.
        e.SuppressKeyPress = True
        Await SearchAsync()
    End Sub

    Private Async Sub OnProductSelected(sender As Object, e As EventArgs)
        Await LoadExpiryAsync()
    End Sub

    ''' <summary>
    ''' Draft lines were taken from the old warehouse's balances, so changing the sending warehouse
    ''' discards them before loading balances for the new one.
    ''' </summary>
    Private Async Sub OnFromChanged(sender As Object, e As EventArgs)
        If _draft.Count > 0 Then
            _draft.Clear()
            RefreshDraft()
            lblStatus.ForeColor = Color.DarkOrange
            lblStatus.Text = "اتغير المخزن، فاتمسحت الأصناف اللي كانت متضافة."
        End If
        Await LoadExpiryAsync()
    End Sub

    ''' <summary>
    ''' Enter in the quantity box adds the line, like the Add button.
    ''' </summary>
    Private Sub OnQtyEnter(s As Object, e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Exit Sub
        e.SuppressKeyPress = True
        AddLine()
    End Sub

    Private Sub OnAdd(sender As Object, e As EventArgs)
        AddLine()
    End Sub

    Private Sub OnRemove(sender As Object, e As EventArgs)
        RemoveLine()
    End Sub

    Private Async Sub OnSend(sender As Object, e As EventArgs)
        Await SendAsync()
    End Sub

    Private Async Sub OnTransferSelected(sender As Object, e As EventArgs)
        Await LoadLinesAsync()
    End Sub

    Private Async Sub OnReceiveAll(sender As Object, e As EventArgs)
        Await ReceiveAsync("all")
    End Sub

    Private Async Sub OnReceiveTyped(sender As Object, e As EventArgs)
        Await ReceiveAsync("typed")
    End Sub

    Private Async Sub OnRejectAll(sender As Object, e As EventArgs)
        Await ReceiveAsync("none")
    End Sub

    Private Async Sub OnRefresh(sender As Object, e As EventArgs)
        Await LoadAllAsync()
    End Sub

End Class
