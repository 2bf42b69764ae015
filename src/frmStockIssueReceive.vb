''' <summary>
''' استلام أذون صرف المخزن: الصنف بوحدته، الباقي يرجع للمصدر، والملاحظة بسبب عدم الاستلام الكلي.
''' </summary>
Partial Public Class frmStockIssueReceive

    ''' <summary>
    ''' Passed unchanged as the actor to ReceiveStockTransfer when a voucher is received or
    ''' rejected; it is never checked here, so the empty default is sent as is.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    ''' <summary>
    ''' The table from the last successful voucher load; SelectedVoucher finds the current grid
    ''' row's voucher in it by the hidden guid, so the grid and this table must come from the same
    ''' load.
    ''' </summary>
    Private _vouchers As DataTable
    ''' <summary>
    ''' Kept index-parallel with gridLines rows: TypedUnits(r) reads grid row r and pairs it with
    ''' _lines(r), so both are cleared together and filled in the same loop.
    ''' </summary>
    Private ReadOnly _lines As New List(Of LineInfo)
    ''' <summary>
    ''' Set while warehouses or vouchers load, so the SelectedIndexChanged raised by binding
    ''' cmbWarehouse does not start a second voucher load, and so LoadVouchersAsync cannot re-enter
    ''' itself.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' Raised by every line load. Only the newest load may fill the line grid.
    ''' </summary>
    Private _linesLoadId As Integer

    ''' <summary>
    ''' One voucher line in base units: display quantity = BaseQty / Unit.Factor, and BaseCost and
    ''' BaseSell are prices per base unit.
    ''' </summary>
    Private Class LineInfo
        Public LineNo As Integer
        Public ProductId As Integer
        Public BaseQty As Decimal
        Public Unit As StockVoucherCommon.UnitChoice
        Public BaseCost As Decimal
        Public BaseSell As Decimal
    End Class

    ''' <summary>
    ''' Docking follows reverse z-order, so the title added last takes the very top and the filter
    ''' bar sits under it; split.BringToFront makes the split fill whatever space is left.
    ''' </summary>
    Public Sub New()
        Text = "استلام إذن صرف"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1150, 680)
        StartPosition = FormStartPosition.CenterParent
        BackColor = Color.White

        Dim top As New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 8, 8, 6), .BackColor = Color.FromArgb(245, 247, 250)
        }
        top.Controls.AddRange(New Control() {
            StockVoucherCommon.VoucherCaption("المخزن"), cmbWarehouse, StockVoucherCommon.VoucherCaption("الفترة من"),
            dtpFrom, StockVoucherCommon.VoucherCaption("إلى"), dtpTo, btnSearch
        })

        gridVouchers.Columns.Add("colNo", "رقم الإذن")
        gridVouchers.Columns.Add("colDate", "التاريخ")
        gridVouchers.Columns.Add("colFrom", "من")
        gridVouchers.Columns.Add("colTo", "إلى مخزن")
        gridVouchers.Columns.Add("colLines", "عدد الأصناف")
        gridVouchers.Columns.Add("colCost", "التكلفة")
        gridVouchers.Columns.Add("colBy", "بواسطة")
        gridVouchers.Columns.Add("colNotes", "ملاحظات")
        ' Holds each row's TransferGuid; SelectedVoucher reads this cell, so it must stay the last
        ' value added per row.
        gridVouchers.Columns.Add("colGuid", "")
        gridVouchers.Columns("colGuid").Visible = False
        gridVouchers.Columns("colNotes").FillWeight = 180

        gridLines.Columns.Add("colCode", "الكود")
        gridLines.Columns.Add("colName", "الصنف")
        gridLines.Columns.Add("colExpiry", "الصلاحية")
        gridLines.Columns.Add("colUnit", "الوحدة")
        gridLines.Columns.Add("colSent", "المرسل")
        gridLines.Columns.Add("colReceive", "المستلم")
        gridLines.Columns.Add("colUnitCost", "التكلفة")
        gridLines.Columns.Add("colCostTotal", "الإجمالي")
        gridLines.Columns.Add("colSell", "إجمالي البيع")
        gridLines.Columns("colName").FillWeight = 260
        ' Only the received-quantity column is editable; all other line columns are display-only.
        For Each col As DataGridViewColumn In gridLines.Columns
            col.ReadOnly = (col.Name <> "colReceive")
        Next
        gridLines.Columns("colReceive").DefaultCellStyle.BackColor = Color.LightYellow
        gridLines.Columns("colReceive").DefaultCellStyle.Font = New Font("Tahoma", 10, FontStyle.Bold)
        Dim lblLines As New Label With {
            .Text = "الأصناف", .Dock = DockStyle.Top, .Height = 24,
            .Font = New Font("Tahoma", 10, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleRight
        }

        Dim totalsBar As New FlowLayoutPanel With {
            .Dock = DockStyle.Top, .Height = 36, .Padding = New Padding(8, 3, 8, 0),
            .BackColor = Color.FromArgb(220, 235, 250)
        }
        totalsBar.Controls.AddRange(New Control() {lblCount, lblCost, lblSell})

        Dim split As New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        split.Panel1.Controls.Add(gridVouchers)
        split.Panel2.Controls.Add(gridLines)
        split.Panel2.Controls.Add(totalsBar)
        split.Panel2.Controls.Add(lblLines)
        ' Brought to front so it is docked last and fills the space under lblLines (added last, so
        ' topmost) and totalsBar.
        gridLines.BringToFront()

        Dim bottom As New FlowLayoutPanel With {
            .Dock = DockStyle.Bottom, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
            .Padding = New Padding(8, 6, 8, 4), .BackColor = Color.FromArgb(245, 247, 250)
        }
        bottom.Controls.AddRange(New Control() {
            StockVoucherCommon.VoucherCaption("استلام في مخزن"), cmbInto,
            StockVoucherCommon.VoucherCaption("ملاحظة / سبب"), txtNote,
            btnReceiveAll, btnReceiveTyped, btnReject
        })

        Controls.Add(split)
        Controls.Add(bottom)
        Controls.Add(lblStatus)
        Controls.Add(top)
        Controls.Add(StockVoucherCommon.VoucherTitle("استلام إذن صرف"))
        split.BringToFront()

        ' Default filter window is the last 30 days up to today.
        dtpFrom.Value = Date.Today.AddDays(-30)
        dtpTo.Value = Date.Today

        ' Keeps the voucher grid at 40% of the split height, e.g. 500 px gives 200. Heights of 220
        ' or less are skipped, and any exception from an out-of-range SplitterDistance is
        ' swallowed.
        AddHandler split.Layout, Sub()
                                     Try
                                         If split.Height > 220 Then split.SplitterDistance = CInt(split.Height * 0.4)
                                     Catch
                                     End Try
                                 End Sub
        AddHandler btnSearch.Click, Async Sub() Await LoadVouchersAsync()
        AddHandler cmbWarehouse.SelectedIndexChanged, Async Sub()
                                                          If _busy Then Return
                                                          Await LoadVouchersAsync()
                                                      End Sub
        ' Fires on every selection change, including those caused by clearing or refilling the
        ' voucher grid; overlapping loads are sorted out by _linesLoadId.
        AddHandler gridVouchers.SelectionChanged, Async Sub() Await LoadLinesAsync()
        AddHandler gridLines.CellEndEdit, Sub() UpdateTotals()
        AddHandler btnReceiveAll.Click, Async Sub() Await ReceiveAsync("all")
        AddHandler btnReceiveTyped.Click, Async Sub() Await ReceiveAsync("typed")
        AddHandler btnReject.Click, Async Sub() Await ReceiveAsync("none")
        ' Startup chain: warehouses load first, and LoadWarehousesAsync then loads the vouchers.
        AddHandler Shown, Async Sub() Await LoadWarehousesAsync()
    End Sub

    Public Sub Reset()
    End Sub

    Private Sub ShowStatus(text As String, color As Color)
        lblStatus.ForeColor = color
        lblStatus.Text = text
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no current row or no loaded table; otherwise it returns the
    ''' first _vouchers row whose TransferGuid matches the hidden cell.
    ''' </summary>
    Private Function SelectedVoucher() As DataRow
        If gridVouchers.CurrentRow Is Nothing OrElse _vouchers Is Nothing Then Return Nothing
        Dim id = CType(gridVouchers.CurrentRow.Cells("colGuid").Value, Guid)
        Return _vouchers.AsEnumerable().FirstOrDefault(Function(r) CType(r("TransferGuid"), Guid) = id)
    End Function

    ''' <summary>
    ''' Blank counts as 0. A non-number or a negative value gives Nothing, which ReceiveAsync
    ''' rejects. Parsing uses the current culture, e.g. "2.5" gives 2.5 and "-1" gives Nothing.
    ''' </summary>
    Private Function TypedUnits(rowIndex As Integer) As Decimal?
        Dim s As String = Convert.ToString(gridLines.Rows(rowIndex).Cells("colReceive").Value).Trim()
        If s = "" Then Return 0D
        Dim v As Decimal
        If Decimal.TryParse(s, v) AndAlso v >= 0 Then Return v
        Return Nothing
    End Function

    ''' <summary>إجماليات اللي اتكتبت فعليًا في عمود المستلم (تكلفة وبيع).</summary>
    Private Sub UpdateTotals()
        ' Each line is rounded to 2 decimals before summing. Example: 3 units × factor 12 = 36
        ' base, × base cost 1.255 = 45.18. Entries that do not parse count as 0.
        Dim totalCost As Decimal = 0D
        Dim totalSell As Decimal = 0D
        For r As Integer = 0 To _lines.Count - 1
            Dim u As Decimal? = TypedUnits(r)
            Dim baseQty As Decimal = If(u.HasValue, u.Value * _lines(r).Unit.Factor, 0D)
            totalCost += Math.Round(baseQty * _lines(r).BaseCost, 2)
            totalSell += Math.Round(baseQty * _lines(r).BaseSell, 2)
        Next
        ' Shows the number of voucher lines, not how many lines have a typed quantity.
        lblCount.Text = "عدد الأصناف: " & _lines.Count.ToString()
        lblCost.Text = "إجمالي تكلفة المستلم: " & totalCost.ToString("N2")
        lblSell.Text = "إجمالي سعر البيع: " & totalSell.ToString("N2")
    End Sub

    Private Sub UpdateButtons()
        ' All three action buttons need both a selected voucher and its loaded lines.
        Dim enableBtns As Boolean = (SelectedVoucher() IsNot Nothing AndAlso _lines.Count > 0)
        btnReceiveAll.Enabled = enableBtns
        btnReceiveTyped.Enabled = enableBtns
        btnReject.Enabled = enableBtns
    End Sub

    Private Async Function LoadWarehousesAsync() As Task
        Dim cs = ModCS.cs
        Try
            _busy = True
            ' Schema setup and the warehouse query run off the UI thread; the combos are bound
            ' only after the await returns to the form.
            Dim wh As DataTable = Await Task.Run(Function()
                                                     Call BranchStockTransferHelper.EnsureBranchStockTransferSchema(cs)
                                                     Return BranchStockTransferHelper.GetMyStockWarehouses(cs)
                                                 End Function)
            ' The filter list is a copy with a leading id-0 row meaning all warehouses; it assumes
            ' the table's first two columns are the id and the name. cmbInto gets the original
            ' table without that row, so a receipt target is always a real warehouse.
            Dim all As DataTable = wh.Clone()
            all.Rows.Add(0, "كل المخازن")
            For Each r As DataRow In wh.Rows
                all.ImportRow(r)
            Next
            cmbWarehouse.DisplayMember = "WarehouseName"
            cmbWarehouse.ValueMember = "WarehouseID"
            cmbWarehouse.DataSource = all
            cmbInto.DisplayMember = "WarehouseName"
            cmbInto.ValueMember = "WarehouseID"
            cmbInto.DataSource = wh
        Catch ex As Exception
            ShowStatus("تعذر التحميل: " & ex.Message, Color.DarkRed)
        Finally
            ' Cleared before LoadVouchersAsync, which would otherwise return at once because of
            ' the _busy guard.
            _busy = False
        End Try
        Await LoadVouchersAsync()
    End Function

    ''' <summary>The warehouse chosen in the filter combo; 0 for all warehouses or none.</summary>
    Private Function SelectedWarehouseId() As Integer
        Return If(WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse), 0)
    End Function

    Private Async Function LoadVouchersAsync() As Task
        If _busy Then Return
        _busy = True
        Dim cs = ModCS.cs
        ' Filter values are read on the UI thread before Task.Run, because the worker must not
        ' touch controls.
        Dim wid As Integer = SelectedWarehouseId()
        Dim fromD = dtpFrom.Value
        Dim toD = dtpTo.Value
        Try
            _vouchers = Await Task.Run(Function() BranchStockTransferHelper.LoadIncomingIssueVouchers(cs, wid, fromD, toD))
            ' Clearing and refilling raise SelectionChanged, which reloads the lines for whatever
            ' row becomes current.
            gridVouchers.Rows.Clear()
            For Each r As DataRow In _vouchers.Rows
                Dim isInternal As Boolean = Convert.ToBoolean(r("IsInternal"))
                ' Internal vouchers show only the source warehouse. Other vouchers show the sender
                ' name plus warehouse, and their target column shows a placeholder because the
                ' target is chosen at receipt time.
                Dim fromName As String = If(isInternal, Convert.ToString(r("FromWarehouseName")),
                                            Convert.ToString(r("FromName")) & " — " & Convert.ToString(r("FromWarehouseName")))
                gridVouchers.Rows.Add(r("TransferNo"),
                                   Convert.ToDateTime(r("SentAt")).ToString("yyyy/MM/dd HH:mm"),
                                   fromName,
                                   If(isInternal, Convert.ToString(r("ToWarehouseName")), "(تختاره وقت الاستلام)"),
                                   r("LineCount"),
                                   Convert.ToDecimal(r("TotalCost")).ToString("N2"),
                                   Convert.ToString(r("SentBy")),
                                   Convert.ToString(r("Notes")),
                                   r("TransferGuid"))
            Next
            ShowStatus(If(_vouchers.Rows.Count = 0, "مفيش أذون صرف مستنية الاستلام.",
                          "عدد الأذون المستنية = " & _vouchers.Rows.Count.ToString()),
                       If(_vouchers.Rows.Count = 0, Color.DimGray, Color.DarkOrange))
        Catch ex As Exception
            ShowStatus("تعذر التحميل: " & ex.Message, Color.DarkRed)
        Finally
            _busy = False
        End Try
        ' With no vouchers no selection event brings in new lines, so the old lines, totals and
        ' buttons are reset here.
        If gridVouchers.Rows.Count = 0 Then
            gridLines.Rows.Clear()
            _lines.Clear()
            UpdateTotals()
        End If
        UpdateButtons()
    End Function

    Private Async Function LoadLinesAsync() As Task
        ' Each call takes a new id; after the await, only a load whose id is still the newest, and
        ' whose voucher is still selected, may fill the grid.
        _linesLoadId += 1
        Dim loadId As Integer = _linesLoadId
        Dim voucher As DataRow = SelectedVoucher()
        ' Cleared at once and on the UI thread, so _lines and gridLines stay parallel even if this
        ' load is later dropped.
        gridLines.Rows.Clear()
        _lines.Clear()
        If voucher Is Nothing Then
            UpdateTotals()
            UpdateButtons()
            Return
        End If
        Dim id As Guid = CType(voucher("TransferGuid"), Guid)
        Dim cs = ModCS.cs
        Try
            Dim dt As DataTable = Await Task.Run(Function() BranchStockTransferHelper.LoadBranchStockTransferLines(cs, id))
            ' لو المستخدم غيّر الاختيار أثناء التحميل نرجع خالص.
            Dim current = SelectedVoucher()
            ' A stale load returns without filling anything and without updating totals; the newer
            ' load does that.
            If loadId <> _linesLoadId OrElse current Is Nothing OrElse CType(current("TransferGuid"), Guid) <> id Then Return
            For Each r As DataRow In dt.Rows
                Dim prodId As Integer = Convert.ToInt32(r("ProductID"))
                Dim baseQty As Decimal = Convert.ToDecimal(r("BaseQty"))
                ' The display unit is chosen per product from its unit info and the base quantity.
                ' That lookup and the selling-price lookup run synchronously on the UI thread for
                ' each line.
                Dim unit As StockVoucherCommon.UnitChoice =
                    StockVoucherCommon.DisplayUnitFor(ProductUnitHelper.LoadProductUnitInfo(prodId), baseQty)
                Dim info As New LineInfo With {
                    .LineNo = Convert.ToInt32(r("LineNumber")),
                    .ProductId = prodId,
                    .BaseQty = baseQty,
                    .Unit = unit,
                    .BaseCost = Convert.ToDecimal(r("BaseUnitCost")),
                    .BaseSell = StockVoucherCommon.GetProductBaseSellingPrice(cs, prodId)
                }
                _lines.Add(info)
                Dim expiry As Date? = If(IsDBNull(r("ExpiryDate")), CType(Nothing, Date?), Convert.ToDateTime(r("ExpiryDate")))
                ' Sent and received start equal, so "typed" mode without edits receives
                ' everything. Unit cost is base cost × factor, e.g. 2.5 × 12 gives 30.00. The sell
                ' total is baseQty × base sell, rounded to 2 decimals.
                gridLines.Rows.Add(r("ProductCode"), r("ProductName"), StockVoucherCommon.ExpiryCaption(expiry),
                                   unit.Name, StockVoucherCommon.QtyText(baseQty / unit.Factor),
                                   StockVoucherCommon.QtyText(baseQty / unit.Factor),
                                   (info.BaseCost * unit.Factor).ToString("N2"),
                                   Convert.ToDecimal(r("LineCost")).ToString("N2"),
                                   Math.Round(baseQty * info.BaseSell, 2).ToString("N2"))
            Next

            Dim fromInternal As Boolean = Convert.ToBoolean(voucher("IsInternal"))
            ' Internal vouchers lock the target to their recorded destination. Other vouchers
            ' preselect the filter warehouse when a specific one is chosen and leave the combo
            ' editable.
            If fromInternal AndAlso Not IsDBNull(voucher("ToWarehouseID")) Then
                cmbInto.SelectedValue = Convert.ToInt32(voucher("ToWarehouseID"))
            ElseIf SelectedWarehouseId() > 0 Then
                cmbInto.SelectedValue = SelectedWarehouseId()
            End If
            cmbInto.Enabled = Not fromInternal
        Catch ex As Exception
            ShowStatus("تعذر قراءة الأصناف: " & ex.Message, Color.DarkRed)
        End Try
        UpdateTotals()
        UpdateButtons()
    End Function

    ''' <summary>
    ''' mode is "all" (everything sent), "none" (everything returned) or anything else (typed
    ''' quantities); receivedMap is keyed by LineNo and holds base units.
    ''' </summary>
    Private Async Function ReceiveAsync(mode As String) As Task
        Dim voucher As DataRow = SelectedVoucher()
        If voucher Is Nothing OrElse _lines.Count = 0 Then Return
        ' Commits a cell still being edited, so TypedUnits sees the last typed value.
        gridLines.EndEdit()

        ' المستلم لكل سطر (مع "none" كله يرجع للمخزن).
        Dim receivedMap As New Dictionary(Of Integer, Decimal)
        For i As Integer = 0 To _lines.Count - 1
            Dim line As LineInfo = _lines(i)
            Select Case mode
                Case "all"
                    receivedMap(line.LineNo) = line.BaseQty
                Case "none"
                    receivedMap(line.LineNo) = 0D
                Case Else
                    Dim u As Decimal? = TypedUnits(i)
                    If u Is Nothing Then
                        MessageBox.Show("الكمية المستلمة في السطر " & (i + 1).ToString() & " مش رقم صحيح.",
                                        Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    ' Rounded to 4 decimals and checked with a 0.0001 tolerance, then capped at
                    ' BaseQty. Example: 30 base sent at factor 12 shows as 2.5; typing 2.5 gives
                    ' 30, while typing 3 gives 36 and is rejected.
                    Dim baseRecv As Decimal = Math.Round(u.Value * line.Unit.Factor, 4)
                    If baseRecv > line.BaseQty + 0.0001D Then
                        MessageBox.Show("الكمية المستلمة في السطر " & (i + 1).ToString() & " أكبر من المرسل.",
                                        Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    receivedMap(line.LineNo) = Math.Min(baseRecv, line.BaseQty)
            End Select
        Next

        ' A target warehouse is needed only when something is received, so a full rejection passes
        ' with target 0. A SelectedValue that is not an Integer also counts as 0.
        Dim hasReceipt As Boolean = receivedMap.Values.Any(Function(q) q > 0D)
        Dim targetId As Integer = If(cmbInto.SelectedValue IsNot Nothing AndAlso TypeOf cmbInto.SelectedValue Is Integer,
                                     Convert.ToInt32(cmbInto.SelectedValue), 0)
        If hasReceipt AndAlso targetId <= 0 Then
            MessageBox.Show("اختار مخزن الاستلام.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Any line below its sent quantity, including every line in "none" mode, makes the receipt
        ' partial and requires a note.
        Dim isFull As Boolean = _lines.All(Function(l) receivedMap(l.LineNo) >= l.BaseQty)
        Dim note As String = txtNote.Text.Trim()
        If Not isFull AndAlso note = "" Then
            MessageBox.Show("اكتب سبب عدم استلام الكمية كلها في «ملاحظة / سبب» (الباقي هيرجع لمخزن الصرف).",
                            Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtNote.Focus()
            Return
        End If

        Dim confirmText As String = If(mode = "none",
            "رفض الإذن " & Convert.ToString(voucher("TransferNo")) & " ورجوع كل الأصناف لمخزن الصرف؟",
            "استلام الإذن " & Convert.ToString(voucher("TransferNo")) & " في «" & cmbInto.Text & "»؟" &
            If(isFull, "", vbCrLf & "الكمية اللي متستلمتش هترجع لمخزن الصرف."))
        If MessageBox.Show(confirmText, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        Dim cs = ModCS.cs
        Dim transferId As Guid = CType(voucher("TransferGuid"), Guid)
        Dim actor As String = CurrentUserId
        ' Buttons stay disabled during the call. On success, LoadVouchersAsync re-evaluates them
        ' through UpdateButtons; on failure, UpdateButtons is called directly.
        Dim buttons = New Button() {btnReceiveAll, btnReceiveTyped, btnReject}
        For Each b In buttons
            b.Enabled = False
        Next
        Try
            ' The voucher id, target, map, note and actor are all captured in locals before the
            ' worker runs.
            Await Task.Run(Sub() BranchStockTransferHelper.ReceiveStockTransfer(
                               cs, transferId, targetId, receivedMap, note, actor))
            txtNote.Clear()
            Dim internalTrf As Boolean = Convert.ToBoolean(voucher("IsInternal"))
            ShowStatus("اتسجل " & If(mode = "none", "رفض", "استلام") & " الإذن " & Convert.ToString(voucher("TransferNo")) & "." &
                       If(internalTrf, "", " الرد هيوصل للمكان اللي بعت في الخلفية."), Color.DarkGreen)
            ' Saved because LoadVouchersAsync overwrites the status with the voucher count; it is
            ' restored right after the reload.
            Dim doneMsg As String = lblStatus.Text
            Await LoadVouchersAsync()
            ShowStatus(doneMsg, Color.DarkGreen)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            UpdateButtons()
        End Try
    End Function

End Class
