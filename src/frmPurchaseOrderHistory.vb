' Lists purchase orders from every source in a filterable grid. For orders placed through the
' tool, it also tracks each ordered line until it arrives, lets the user close or reopen lines,
' and re-orders what is still missing. ReloadOrders is the hub: it loads all orders and the
' tracked tool lines, filters by date, source, arrival and search text, attaches an arrival
' summary to each kept row, rebinds the grid and then calls ShowDetails to fill the lower pane for
' the current row. The toolLines list and toolLinesError are shared state written by ReloadOrders
' and read by CurrentToolLines and the summary line. Closing, reopening and re-ordering lines each
' finish by reloading with the same order reselected, and export writes the current order's items
' to a workbook through ClosedXML.
Imports ClosedXML.Excel

''' <summary>
''' History of purchase orders, with a pane to track and re-order the missing
''' lines of Aumet tool orders.
''' </summary>
Partial Public Class frmPurchaseOrderHistory

    ''' <summary>
    ''' Text of the first entry in both filter combos; index 0 in either combo means no filter,
    ''' which is how ReloadOrders tests it (SelectedIndex &gt; 0).
    ''' </summary>
    Private Const AllText As String = "الكل"

    ''' <summary>
    ''' Source entry to preselect; it is ignored when null, empty or not one of the listed sources.
    ''' </summary>
    Private ReadOnly initialSource As String
    ''' <summary>
    ''' Full unfiltered order table from the last successful load; ReloadOrders builds the grid's
    ''' filtered view from it.
    ''' </summary>
    Private orders As DataTable
    ''' <summary>
    ''' Tracked tool lines loaded by ReloadOrders from 30 days before the start date;
    ''' CurrentToolLines looks here first and fetches for a single order only when nothing matches.
    ''' </summary>
    Private toolLines As New List(Of FenvizoTrackedLine)
    ''' <summary>
    ''' Message of the last failed line load, or empty; when set, the summary reports that arrival
    ''' could not be computed while the order list still shows.
    ''' </summary>
    Private toolLinesError As String = ""

    Public Sub New()
        ' The parameterless form opens with every source shown.
        Me.New(Nothing)
    End Sub

    Public Sub New(initialSource As String)
        Me.initialSource = initialSource
        Me.Text = "طلبات الشراء"
        Me.Font = New Font("Tahoma", 9)
        Dim wa = Screen.PrimaryScreen.WorkingArea
        ' Window is at most 1280x820, shrunk to stay 20 pixels inside the working area; e.g. a
        ' 1366x728 working area gives 1280x708.
        Me.Size = New Size(Math.Min(1280, wa.Width - 20), Math.Min(820, wa.Height - 20))
        Me.MinimumSize = New Size(900, 560)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.RightToLeft = RightToLeft.Yes
        Me.RightToLeftLayout = True

        ' Entries are compared as exact text against each order's Source value; the last entry
        ' marks tool orders, which alone get arrival tracking and the line pane.
        source.Items.AddRange(New Object() {AllText, "واتس اب", "أون لاين", "ابن سينا", "أوميت (الأداة)"})
        source.SelectedIndex = 0
        ' Preselection runs before the SelectedIndexChanged handler is attached at the end of the
        ' constructor, so it triggers no reload; the first load comes from the Load event.
        If Not String.IsNullOrEmpty(initialSource) AndAlso source.Items.Contains(initialSource) Then
            source.SelectedItem = initialSource
        End If
        ' Index 1 keeps only tool orders that still have open lines, index 2 only tool orders with
        ' none open.
        arrival.Items.AddRange(New Object() {AllText, "لسه فيه ناقص", "وصل بالكامل"})
        arrival.SelectedIndex = 0

        Dim layout As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 4,
            .Padding = New Padding(8)
        }
        ' Rows are the header, a filter strip tall enough for wrapped filter controls, the summary
        ' line, and the split that takes the remaining height.
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 42))
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 80))
        layout.RowStyles.Add(New RowStyle(SizeType.Absolute, 28))
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        Dim header As New Label() With {
            .Text = "طلبات الشراء  ·  واتس اب • أون لاين • ابن سينا • أوميت",
            .Dock = DockStyle.Fill,
            .BackColor = Color.DarkSlateGray,
            .ForeColor = Color.White,
            .Font = New Font("Tahoma", 13, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter
        }
        layout.Controls.Add(header, 0, 0)

        Dim filterPanel As New FlowLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .BackColor = Color.WhiteSmoke,
            .Padding = New Padding(4),
            .FlowDirection = FlowDirection.LeftToRight,
            .WrapContents = True
        }
        AddFilter(filterPanel, "من", dateFrom)
        AddFilter(filterPanel, "إلى", dateTo)
        ' Quick ranges end today and start 0, 7 or 30 days back, each reloading at once.
        AddButton(filterPanel, "اليوم", Color.SlateGray, Sub() QuickRange(0), 60)
        AddButton(filterPanel, "7 أيام", Color.SlateGray, Sub() QuickRange(7), 60)
        AddButton(filterPanel, "30 يوم", Color.SlateGray, Sub() QuickRange(30), 60)
        AddFilter(filterPanel, "المصدر", source)
        AddFilter(filterPanel, "الوصول", arrival)
        AddFilter(filterPanel, "بحث (مورد / رقم / صنف)", search)
        AddButton(filterPanel, "بحث / تحديث", Color.RoyalBlue, Sub() ReloadOrders())
        AddButton(filterPanel, "إعادة تعيين", Color.Firebrick, Sub() ResetFilters())
        AddButton(filterPanel, "تصدير إكسل", Color.ForestGreen, Sub() ExportRows())
        AddButton(filterPanel, "استلام طلبات أوميت", Color.DarkOrange, Sub() OpenAumetReceive(), 140)
        AddButton(filterPanel, "إغلاق", Color.DimGray, Sub() Me.Close())
        layout.Controls.Add(filterPanel, 0, 1)
        layout.Controls.Add(summary, 0, 2)

        SetupOrdersGrid()
        SetupToolDetails()
        SetupToolActions()

        ' Orders on top, order lines / tool pane in the resizable bottom half.
        split.Panel1.Controls.Add(grid)
        ' details and toolDetails share the group box; ShowDetails makes one of them visible,
        ' together with toolActions for tool orders.
        detailBox.Controls.Add(details)
        detailBox.Controls.Add(toolDetails)
        detailBox.Controls.Add(toolActions)
        toolDetails.BringToFront()
        details.BringToFront()
        split.Panel2.Controls.Add(detailBox)
        layout.Controls.Add(split, 0, 3)
        Me.Controls.Add(layout)

        ' Remember the column layout (widths / order / visibility) per grid.
        GridLayoutStore.Attach(grid, "frmPurchaseOrderHistory.orders", Nothing)
        GridLayoutStore.Attach(toolDetails, "frmPurchaseOrderHistory.toolItems", New String() {"colPick"})

        ' The splitter is set on Load, when the form has its real height; the Try absorbs the
        ' exception the splitter throws for a distance outside its allowed range, e.g. on a very
        ' small window.
        AddHandler Load, Sub()
                             Try
                                 split.SplitterDistance = CInt(split.Height * 0.48)
                             Catch
                             End Try
                             ReloadOrders()
                         End Sub
        ' Each selection change rebuilds the lower pane.
        AddHandler grid.SelectionChanged, Sub() ShowDetails()
        AddHandler source.SelectedIndexChanged, Sub() ReloadOrders()
        AddHandler arrival.SelectedIndexChanged, Sub() ReloadOrders()
        ' Enter in the search box reloads; SuppressKeyPress consumes the keystroke so the text box
        ' does not also handle it.
        AddHandler search.KeyDown, Sub(s As Object, e As KeyEventArgs)
                                       If e.KeyCode = Keys.Enter Then
                                           e.SuppressKeyPress = True
                                           ReloadOrders()
                                       End If
                                   End Sub
    End Sub

    ''' <summary>
    ''' Shared look for both grids. AutoGenerateColumns is off so only explicitly added columns
    ''' appear, which keeps bound helper columns such as ArrivalState out of view.
    ''' </summary>
    Private Shared Sub StyleGrid(g As DataGridView)
        g.Dock = DockStyle.Fill
        g.AllowUserToAddRows = False
        g.AllowUserToDeleteRows = False
        g.AllowUserToOrderColumns = True
        g.AutoGenerateColumns = False
        g.RowHeadersVisible = False
        g.BackgroundColor = Color.White
        g.EnableHeadersVisualStyles = False
        g.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        g.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 9, FontStyle.Bold)
        g.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.True
        ' Long headers wrap within a fixed header height.
        g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        g.ColumnHeadersHeight = 32
        g.RowTemplate.Height = 24
        g.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(246, 248, 250)
    End Sub

    '''------------------------------------------------------------------------------
    ''' The orders grid: every column fills the width by its weight, down to a
    ''' minimum width.
    '''------------------------------------------------------------------------------
    Private Sub SetupOrdersGrid()
        StyleGrid(grid)
        grid.ReadOnly = True
        grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        grid.MultiSelect = False

        ' The three arrays are parallel: entry i gives the bound column name, its header and its
        ' fill weight, so they must keep the same length and order.
        Dim names() As String = {"Reference", "CreatedAt", "Source", "Supplier", "ItemCount", "EstimatedTotal", "Status", "Arrival", "UserName", "Mobile"}
        Dim captions() As String = {"رقم الطلب", "التاريخ", "المصدر", "المورد / الموزعون", "عدد الأصناف", "قيمة الشراء التقديرية", "الحالة", "الوصول للصيدلية", "المستخدم", "الموبايل"}
        ' In Fill mode widths split by weight: Supplier at 190 gets about 2.7 times the width of
        ' Reference at 70, before minimum widths apply.
        Dim weights() As Integer = {70, 105, 85, 190, 60, 95, 170, 150, 80, 85}

        For i As Integer = 0 To names.Length - 1
            grid.Columns.Add(New DataGridViewTextBoxColumn() With {
                .Name = names(i),
                .DataPropertyName = names(i),
                .HeaderText = captions(i),
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
                .FillWeight = weights(i),
                .MinimumWidth = 55,
                .SortMode = DataGridViewColumnSortMode.Automatic
            })
        Next

        grid.Columns("CreatedAt").DefaultCellStyle.Format = "dd/MM/yyyy HH:mm"
        grid.Columns("EstimatedTotal").DefaultCellStyle.Format = "N2"
        ' Orders with no recorded estimate show the NullValue text instead of an empty cell.
        grid.Columns("EstimatedTotal").DefaultCellStyle.NullValue = "غير مسجلة"
        ' Distributor names are long — keep the supplier column wider.
        grid.Columns("Supplier").MinimumWidth = 120

        AddHandler grid.CellFormatting, AddressOf OnOrdersCellFormatting
    End Sub

    '''------------------------------------------------------------------------------
    ''' Colours the arrival cell by the order's arrival state.
    '''------------------------------------------------------------------------------
    Private Sub OnOrdersCellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
        ' Only data cells of the Arrival column are coloured; header cells arrive with RowIndex
        ' -1.
        If e.RowIndex < 0 OrElse grid.Columns(e.ColumnIndex).Name <> "Arrival" Then Return
        Dim row = TryCast(grid.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If row Is Nothing Then Return
        ' ArrivalState is in the bound view but has no grid column, so it is read from the
        ' DataRowView; it is empty for non-tool orders, which StateColor maps to Color.Empty,
        ' leaving the default background.
        Dim back = StateColor(Convert.ToString(row("ArrivalState")))
        If back <> Color.Empty Then e.CellStyle.BackColor = back
    End Sub

    '''------------------------------------------------------------------------------
    ''' Line pane of the selected Aumet tool order.
    '''------------------------------------------------------------------------------
    Private Sub SetupToolDetails()
        StyleGrid(toolDetails)
        ' The grid is editable only so the pick checkbox can be toggled; every text column added
        ' by AddToolColumn is read-only.
        toolDetails.ReadOnly = False
        toolDetails.SelectionMode = DataGridViewSelectionMode.CellSelect
        toolDetails.MultiSelect = True
        toolDetails.Visible = False

        ' The pick column keeps a fixed width while the other columns share the rest by weight.
        Dim pick As New DataGridViewCheckBoxColumn() With {
            .Name = "colPick",
            .HeaderText = "",
            .Width = 28,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        }
        toolDetails.Columns.Add(pick)
        AddToolColumn("colCode", "الكود", 65, 48)
        AddToolColumn("colName", "اسم الصنف", 230, 180)
        AddToolColumn("colUnit", "الوحدة", 55, 48)
        AddToolColumn("colRequested", "المطلوب", 60, 48)
        AddToolColumn("colAdded", "اتضاف للكارت", 65, 48)
        AddToolColumn("colShort", "ناقص عند المورد", 70, 48)
        AddToolColumn("colReceived", "وصل", 55, 48)
        AddToolColumn("colRemaining", "المتبقي", 60, 48)
        AddToolColumn("colState", "حالة الوصول", 110, 48)
        AddToolColumn("colDistributor", "المورد", 150, 48)
        AddToolColumn("colPrice", "سعر المورد", 65, 48)
        AddToolColumn("colDiscount", "الخصم %", 55, 48)
        AddToolColumn("colTotal", "الإجمالي", 70, 48)
        AddToolColumn("colCart", "حالة الكارت", 95, 48)
        toolDetails.Columns("colName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        toolDetails.Columns("colDistributor").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

        ' Commit checkbox toggles immediately.
        AddHandler toolDetails.CurrentCellDirtyStateChanged,
            Sub() If toolDetails.IsCurrentCellDirty Then toolDetails.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    ''' <summary>
    ''' Adds a read-only, centred, sortable text column to the tool pane, sized by the same
    ''' Fill-weight scheme as the orders grid.
    ''' </summary>
    Private Sub AddToolColumn(name As String, caption As String, weight As Integer, Optional minWidth As Integer = 48)
        Dim col = New DataGridViewTextBoxColumn() With {
            .Name = name,
            .HeaderText = caption,
            .ReadOnly = True,
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = weight,
            .MinimumWidth = minWidth,
            .SortMode = DataGridViewColumnSortMode.Automatic
        }
        col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        toolDetails.Columns.Add(col)
    End Sub

    Private Sub SetupToolActions()
        toolActions.Visible = False
        AddButton(toolActions, "تحديد الناقص", Color.SlateGray, Sub() PickOpenLines(), 100)
        AddButton(toolActions, "إعادة طلب الناقص من أوميت", Color.DarkOrange, Sub() ReorderMissing(), 185)
        AddButton(toolActions, "قفل المحدد (مش هيوصل)", Color.Firebrick, Sub() CloseSelected(), 160)
        AddButton(toolActions, "فتح المقفول", Color.DimGray, Sub() ReopenSelected(), 95)
        toolActions.Controls.Add(New Label() With {
            .AutoSize = True,
            .Margin = New Padding(10, 8, 4, 0),
            .ForeColor = Color.DimGray,
            .Text = "الوصول بيتحسب من فواتير الشراء اللي اتسجلت بعد الطلب."
        })
    End Sub

    ''' <summary>
    ''' Adds the caption label first and then the control, so in flow order each control follows its
    ''' caption.
    ''' </summary>
    Private Sub AddFilter(panel As FlowLayoutPanel, caption As String, control As Control)
        panel.Controls.Add(New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(6, 8, 2, 0)})
        control.Margin = New Padding(2, 4, 6, 0)
        panel.Controls.Add(control)
    End Sub

    ''' <summary>
    ''' Flat coloured button of fixed 28-pixel height; the lambda wraps the Action so callers can
    ''' pass plain Subs.
    ''' </summary>
    Private Sub AddButton(panel As FlowLayoutPanel, caption As String, back As Color, action As Action, Optional width As Integer = 105)
        Dim b = New Button() With {
            .Text = caption,
            .BackColor = back,
            .ForeColor = Color.White,
            .Size = New Size(width, 28),
            .FlatStyle = FlatStyle.Flat,
            .Margin = New Padding(3, 2, 3, 0)
        }
        AddHandler b.Click, New EventHandler(Sub() action())
        panel.Controls.Add(b)
    End Sub

    ''' <summary>
    ''' Maps a state string to a background colour, shared by the order Arrival column and the line
    ''' colState cell. "short" and "partial" share one colour, and unknown or empty states get
    ''' Color.Empty, which the orders grid treats as leaving the default.
    ''' </summary>
    Private Shared Function StateColor(state As String) As Color
        Select Case state
            Case "pending" : Return Color.FromArgb(222, 244, 222)
            Case "arrived" : Return Color.FromArgb(234, 222, 247)
            Case "short", "partial" : Return Color.FromArgb(255, 241, 204)
            Case "unavailable" : Return Color.FromArgb(251, 226, 226)
            Case "closed" : Return Color.FromArgb(238, 238, 238)
            Case Else : Return Color.Empty
        End Select
    End Function

    Private Sub OpenAumetReceive()
        ' The receive form is modeless; closing it reloads so newly received tool lines show up
        ' here.
        Dim frm = New frmAumetOrdersReceive()
        AddHandler frm.FormClosed, Sub() ReloadOrders()
        frm.Show(Me)
    End Sub

    ''' <summary>
    ''' e.g. days = 7 on the 10th sets the range to the 3rd through the 10th; days = 0 is today
    ''' only, because ReloadOrders includes the whole end day.
    ''' </summary>
    Private Sub QuickRange(days As Integer)
        dateTo.Value = Date.Today
        dateFrom.Value = Date.Today.AddDays(-days)
        ReloadOrders()
    End Sub

    ''' <summary>
    ''' Restores the past month, all sources, any arrival state and an empty search; changing a
    ''' combo's index can fire its own reload before the final one here.
    ''' </summary>
    Private Sub ResetFilters()
        dateFrom.Value = Date.Today.AddMonths(-1)
        dateTo.Value = Date.Today
        source.SelectedIndex = 0
        arrival.SelectedIndex = 0
        search.Clear()
        ReloadOrders()
    End Sub

    ''' <summary>
    ''' Extracts the numeric tool order id from a reference such as "AT-42", giving 42; the prefix
    ''' match ignores case, so "at-42" works too. Null, another prefix or a non-numeric tail such as
    ''' "AT-x" gives 0, which CurrentToolLines treats as no tool order.
    ''' </summary>
    Private Shared Function ToolOrderId(reference As String) As Integer
        If reference Is Nothing OrElse Not reference.StartsWith("AT-", StringComparison.OrdinalIgnoreCase) Then Return 0
        Dim id As Integer
        Integer.TryParse(reference.Substring("AT-".Length), id)
        Return id
    End Function

    Private Sub ReloadOrders()
        ' A reversed range is rejected before any loading, leaving the grid as it was.
        If dateFrom.Value.Date > dateTo.Value.Date Then
            MessageBox.Show("تاريخ البداية يجب ألا يتجاوز تاريخ النهاية.")
            Return
        End If

        Try
            ' This load takes no date bounds; the date range is applied row by row below.
            orders = PurchaseOrderHistory.LoadPurchaseOrders()

            ' Tool lines give the arrival status and the shortage figures.
            Try
                ' Lines are requested from 30 days before the range start. A failure here is kept
                ' in toolLinesError so only the arrival figures are lost, not the order list.
                toolLines = FenvizoAumetOrders.LoadLines(dateFrom.Value.Date.AddDays(-30), 0)
                toolLinesError = ""
            Catch ex As Exception
                toolLines = New List(Of FenvizoTrackedLine)()
                toolLinesError = ex.Message
            End Try
            ' Indexes lines by OrderId once, so each order's lines become a dictionary lookup
            ' rather than a scan of the whole list.
            Dim byOrder = toolLines.GroupBy(Function(l) l.OrderId) _
                .ToDictionary(Function(g) g.Key, Function(g) g.ToList())

            ' Clone copies only the schema; a row is imported below only after it passes every
            ' filter, and the two arrival columns are added for display and colouring.
            Dim view = orders.Clone()
            view.Columns.Add("Arrival", GetType(String))
            view.Columns.Add("ArrivalState", GetType(String))

            Dim openLines As Integer = 0
            Dim openValue As Decimal = 0
            Dim query As String = search.Text.Trim()
            ' Rows are walked newest first, so the view starts in descending date order.
            For Each row As DataRow In orders.Select("", "CreatedAt DESC")
                Dim createdAt As Date = CType(row("CreatedAt"), Date)
                ' The end bound is exclusive at midnight after dateTo, so the whole end day
                ' counts: with dateTo on the 10th, an order at 23:59 on the 10th is kept and one
                ' at 00:00 on the 11th is dropped.
                If createdAt < dateFrom.Value.Date OrElse createdAt >= dateTo.Value.Date.AddDays(1) Then Continue For

                Dim src As String = Convert.ToString(row("Source"))
                ' The source filter compares the order's Source to the combo text, so stored
                ' values must match the list entries exactly.
                If source.SelectedIndex > 0 AndAlso src <> source.Text Then Continue For

                Dim linesOfOrder As List(Of FenvizoTrackedLine) = Nothing
                Dim arrivalText As String = ""
                Dim arrivalState As String = ""
                ' Only tool-source rows look up tracked lines; other rows keep linesOfOrder as
                ' Nothing and blank arrival text.
                If src = "أوميت (الأداة)" Then
                    byOrder.TryGetValue(ToolOrderId(Convert.ToString(row("Reference"))), linesOfOrder)
                End If
                ' Example: 5 lines with 3 arrived and 2 closed leave no open lines, giving state
                ' "arrived" and a text noting the rest were closed. If 1 line is still open and
                ' some quantity has been received, the state is "partial"; with nothing received
                ' at all it is "pending".
                If linesOfOrder IsNot Nothing AndAlso linesOfOrder.Count > 0 Then
                    Dim arrivedCount = Enumerable.Count(linesOfOrder, Function(l) l.State = "arrived")
                    Dim open = linesOfOrder.Where(Function(l) l.IsOpen).ToList()
                    If open.Count = 0 Then
                        arrivalText = If(arrivedCount = linesOfOrder.Count,
                            "وصل بالكامل",
                            $"وصل {arrivedCount} من {linesOfOrder.Count} · الباقي مقفول")
                        arrivalState = "arrived"
                    Else
                        arrivalText = $"وصل {arrivedCount} من {linesOfOrder.Count} · ناقص {open.Count} صنف"
                        arrivalState = If(linesOfOrder.Any(Function(l) l.ReceivedQty > 0), "partial", "pending")
                    End If
                    ' The arrival filter applies only to tool orders with lines; any order without
                    ' tracked lines is dropped whenever an arrival filter is chosen.
                    If arrival.SelectedIndex = 1 AndAlso open.Count = 0 Then Continue For
                    If arrival.SelectedIndex = 2 AndAlso open.Count > 0 Then Continue For
                Else
                    If arrival.SelectedIndex > 0 Then Continue For
                End If

                ' Search matches the text anywhere in any column of the order row joined with
                ' spaces or, for tool orders, in the product names, code and distributor of its
                ' lines, ignoring case by the current culture.
                If query <> "" Then
                    Dim rowText As String = String.Join(" ", row.ItemArray.Select(Function(value) Convert.ToString(value)))
                    If linesOfOrder IsNot Nothing Then
                        rowText &= " " & String.Join(" ", linesOfOrder.Select(Function(l) l.ProductName & " " & l.ProductNameAr & " " & l.ProductCode & " " & l.Distributor))
                    End If
                    If rowText.IndexOf(query, StringComparison.CurrentCultureIgnoreCase) < 0 Then Continue For
                End If

                ' Open totals count only orders that passed every filter, so the summary matches
                ' the visible rows; openValue sums remaining quantities and is shown as units.
                If linesOfOrder IsNot Nothing Then
                    For Each l In linesOfOrder
                        If l.IsOpen Then
                            openLines += 1
                            openValue += l.RemainingQty
                        End If
                    Next
                End If

                ' ImportRow copies the row into the view, where it becomes the last row; the
                ' arrival columns are filled on that copy.
                view.ImportRow(row)
                Dim added = view.Rows(view.Rows.Count - 1)
                added("Arrival") = arrivalText
                added("ArrivalState") = arrivalState
            Next
            grid.DataSource = view

            Dim parts As New List(Of String) From {"عدد الطلبات: " & view.Rows.Count}
            For Each s In {"واتس اب", "أون لاين", "ابن سينا", "أوميت (الأداة)"}
                ' Per-source counts over the filtered view; single quotes in the source text are
                ' doubled to keep the Select expression valid, and sources with no rows are left
                ' out of the summary.
                Dim count = view.Select("Source = '" & s.Replace("'", "''") & "'").Length
                If count > 0 Then parts.Add(s & ": " & count)
            Next
            If openLines > 0 Then
                parts.Add($"أصناف أوميت لسه ما وصلتش: {openLines} ({FenvizoAumetOrders.FormatQty(openValue)} وحدة)")
            End If
            If toolLinesError <> "" Then parts.Add("تعذر حساب الوصول: " & toolLinesError)
            summary.Text = String.Join("   |   ", parts)

            ' Refreshes the lower pane for whatever row is current after rebinding.
            ShowDetails()
        Catch ex As Exception
            ' On any failure the grid, both panes and the summary are cleared, so no stale data
            ' stays beside the error.
            grid.DataSource = Nothing
            details.DataSource = Nothing
            toolDetails.Rows.Clear()
            summary.Text = "تعذر تحميل الطلبات"
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the current order row, or Nothing when the grid has no current row or it is not
    ''' bound to a DataRowView.
    ''' </summary>
    Private Function CurrentOrder() As DataRowView
        If grid.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(grid.CurrentRow.DataBoundItem, DataRowView)
    End Function

    '''------------------------------------------------------------------------------
    ''' Tool lines of one order, loaded again when the order predates the
    ''' preloaded range.
    '''------------------------------------------------------------------------------
    Private Function CurrentToolLines(order As DataRowView) As List(Of FenvizoTrackedLine)
        ' A non-tool reference gives id 0 and so an empty list, without any load.
        Dim orderId = ToolOrderId(Convert.ToString(order("Reference")))
        If orderId <= 0 Then Return New List(Of FenvizoTrackedLine)()
        Dim lines = toolLines.Where(Function(l) l.OrderId = orderId).ToList()
        ' Lines missing from the preloaded set are fetched for this order alone. A failure there
        ' is passed on to the caller.
        If lines.Count = 0 Then
            ' The single-order fetch also starts 30 days before the order's creation date.
            lines = FenvizoAumetOrders.LoadLines(CType(order("CreatedAt"), Date).AddDays(-30), orderId)
        End If
        Return lines
    End Function

    Private Sub ShowDetails()
        ' Both panes are cleared first, so a failed or non-tool selection never shows the previous
        ' order's lines.
        details.DataSource = Nothing
        toolDetails.Rows.Clear()

        Dim order = CurrentOrder()
        ' Tool orders get the editable line grid and action buttons; other orders get the
        ' read-only item table.
        Dim isTool As Boolean = order IsNot Nothing AndAlso Convert.ToString(order("Source")) = "أوميت (الأداة)"
        details.Visible = Not isTool
        toolDetails.Visible = isTool
        toolActions.Visible = isTool

        If order Is Nothing Then
            detailBox.Text = "تفاصيل الطلب والأصناف والكميات"
            Return
        End If

        detailBox.Text = $"تفاصيل الطلب {order("Reference")} · {order("CreatedAt"):dd/MM/yyyy HH:mm} · {order("Supplier")}"
        If Not isTool Then
            ' Items of non-tool orders are rebuilt from the order's stored ItemsJson and Details
            ' text.
            details.DataSource = PurchaseOrderHistory.OrderItemsTable(Convert.ToString(order("ItemsJson")), Convert.ToString(order("Details")))
            Return
        End If

        Dim lines As List(Of FenvizoTrackedLine)
        Try
            lines = CurrentToolLines(order)
        Catch ex As Exception
            toolActions.Visible = False
            detailBox.Text &= " · تعذر تحميل الأصناف: " & ex.Message
            Return
        End Try
        For Each line In lines
            ' Cell values follow the column order built in SetupToolDetails, starting with an
            ' unticked pick box; a missing price, discount or total shows as blank.
            Dim rowIndex = toolDetails.Rows.Add(False, line.ProductCode, line.ProductName, line.UnitName,
                FenvizoAumetOrders.FormatQty(line.RequestedQty), FenvizoAumetOrders.FormatQty(line.AddedQty),
                FenvizoAumetOrders.FormatQty(line.ShortAtSupplier),
                FenvizoAumetOrders.FormatQty(line.ReceivedQty), FenvizoAumetOrders.FormatQty(line.RemainingQty),
                line.StateText, line.Distributor,
                If(line.UnitPrice.HasValue, line.UnitPrice.Value.ToString("0.00"), ""),
                If(line.Discount.HasValue, line.Discount.Value.ToString("0.##"), ""),
                If(line.LineTotal.HasValue, line.LineTotal.Value.ToString("N2"), ""),
                line.CartStatus)
            Dim row = toolDetails.Rows(rowIndex)
            ' The tracked line rides on the row's Tag; PickedLines, PickOpenLines and
            ' ReorderMissing read lines back from there rather than from cell text.
            row.Tag = line
            row.Cells("colName").ToolTipText = line.AumetName
            row.Cells("colState").Style.BackColor = StateColor(line.State)
            If line.ShortAtSupplier > 0 Then
                row.Cells("colShort").Style.ForeColor = Color.Firebrick
            End If
            ' Remaining quantity is highlighted only while the line is not closed, and a closed
            ' line greys out its whole row.
            If line.RemainingQty > 0 AndAlso Not line.ClosedAt.HasValue Then row.Cells("colRemaining").Style.ForeColor = Color.Firebrick
            If line.ClosedAt.HasValue Then row.DefaultCellStyle.ForeColor = Color.Gray
        Next
    End Sub

    '''------------------------------------------------------------------------------
    ''' Lines currently ticked in the tool pane.
    '''------------------------------------------------------------------------------
    Private Function PickedLines() As List(Of FenvizoTrackedLine)
        ' Rows without a tracked line on Tag are skipped, and a null pick value counts as
        ' unticked.
        Dim result As New List(Of FenvizoTrackedLine)
        For Each row As DataGridViewRow In toolDetails.Rows
            Dim line = TryCast(row.Tag, FenvizoTrackedLine)
            If line Is Nothing Then Continue For
            Dim picked = row.Cells("colPick").Value
            If Convert.ToBoolean(If(picked, False)) Then result.Add(line)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Ticks every open line and unticks every other row, replacing any earlier picks.
    ''' </summary>
    Private Sub PickOpenLines()
        For Each row As DataGridViewRow In toolDetails.Rows
            Dim line = TryCast(row.Tag, FenvizoTrackedLine)
            row.Cells("colPick").Value = line IsNot Nothing AndAlso line.IsOpen
        Next
    End Sub

    ''' <summary>
    ''' Called by the runner during a re-order; the IsDisposed check skips updates if the form
    ''' closed while the run was awaited. Stage and Done/Total are shown only when Total is
    ''' positive, otherwise just the message.
    ''' </summary>
    Private Sub OnRunnerProgress(progress As AumetRunProgress)
        If Me.IsDisposed Then Return
        summary.Text = If(progress.Total > 0,
            $"أوميت: {progress.Stage} {progress.Done}/{progress.Total} · {progress.Message}",
            "أوميت: " & progress.Message)
    End Sub

    ''' <summary>
    ''' Sends only picked lines that are not yet closed, with a note that names the current user
    ''' when one is known; on success the list reloads with the same order selected.
    ''' </summary>
    Private Sub CloseSelected()
        Dim picked = PickedLines().Where(Function(l) Not l.ClosedAt.HasValue).ToList()
        If picked.Count = 0 Then
            MessageBox.Show("علّم الأصناف اللي عايز تقفلها الأول.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If MessageBox.Show($"قفل {picked.Count} صنف؟ مش هيتحسبوا ناقص بعد كده.", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            Dim who As String = PurchaseOrderHistory.CurrentOrderUser()
            FenvizoAumetOrders.CloseLines(picked.Select(Function(l) l.LineId), "اتقفل يدوي" & If(who = "", "", " · " & who))
            ReloadKeepingSelection()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of CloseSelected: only picked lines that are closed are reopened, without a
    ''' confirmation prompt.
    ''' </summary>
    Private Sub ReopenSelected()
        Dim picked = PickedLines().Where(Function(l) l.ClosedAt.HasValue).ToList()
        If picked.Count = 0 Then
            MessageBox.Show("علّم الأصناف المقفولة اللي عايز تفتحها.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            FenvizoAumetOrders.ReopenLines(picked.Select(Function(l) l.LineId))
            ReloadKeepingSelection()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the current Reference, reloads, then moves the current cell to the row with that
    ''' reference, which rebuilds the detail pane. If no row matches, the selection is left as the
    ''' reload set it.
    ''' </summary>
    Private Sub ReloadKeepingSelection()
        Dim order = CurrentOrder()
        Dim ref As String = If(order Is Nothing, "", Convert.ToString(order("Reference")))
        ReloadOrders()
        If ref = "" Then Return
        For Each row As DataGridViewRow In grid.Rows
            Dim rowOrder = TryCast(row.DataBoundItem, DataRowView)
            If rowOrder IsNot Nothing AndAlso Convert.ToString(rowOrder("Reference")) = ref Then
                grid.CurrentCell = row.Cells("Reference")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the export table with text columns for codes and names and Decimal columns for
    ''' quantities and prices, so the workbook gets numeric cells. A missing price, discount or
    ''' total becomes DBNull and so a blank cell; unlike the pane, the table includes Barcode and
    ''' has no pick column.
    ''' </summary>
    Private Shared Function ToolLinesTable(lines As IEnumerable(Of FenvizoTrackedLine)) As DataTable
        Dim table As New DataTable
        For Each caption In New String() {"الكود", "اسم الصنف", "الوحدة", "الكود الدولي"}
            table.Columns.Add(caption, GetType(String))
        Next
        For Each caption In New String() {"المطلوب", "اتضاف للكارت", "ناقص عند المورد", "وصل", "المتبقي"}
            table.Columns.Add(caption, GetType(Decimal))
        Next
        table.Columns.Add("حالة الوصول", GetType(String))
        table.Columns.Add("المورد", GetType(String))
        table.Columns.Add("سعر المورد", GetType(Decimal))
        table.Columns.Add("الخصم %", GetType(Decimal))
        table.Columns.Add("الإجمالي", GetType(Decimal))
        table.Columns.Add("حالة الكارت", GetType(String))
        For Each l In lines
            table.Rows.Add(l.ProductCode, l.ProductName, l.UnitName, l.Barcode,
                l.RequestedQty, l.AddedQty, l.ShortAtSupplier, l.ReceivedQty, l.RemainingQty,
                l.StateText, l.Distributor,
                If(l.UnitPrice.HasValue, DirectCast(l.UnitPrice.Value, Object), DBNull.Value),
                If(l.Discount.HasValue, DirectCast(l.Discount.Value, Object), DBNull.Value),
                If(l.LineTotal.HasValue, DirectCast(l.LineTotal.Value, Object), DBNull.Value),
                l.CartStatus)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Tool orders export their tracked lines. Other orders export the stored items only when the
    ''' rebuilt table has exactly ItemCount rows, so an incomplete list is refused rather than
    ''' saved.
    ''' </summary>
    Private Sub ExportRows()
        Dim order = CurrentOrder()
        If order Is Nothing Then Return
        Try
            Dim table As DataTable
            If Convert.ToString(order("Source")) = "أوميت (الأداة)" Then
                ' Tool orders are tracked line by line — always export the
                ' complete set of lines, never a partial reconstruction.
                table = ToolLinesTable(CurrentToolLines(order))
            Else
                table = PurchaseOrderHistory.OrderItemsTable(Convert.ToString(order("ItemsJson")), Convert.ToString(order("Details")))
                If table.Rows.Count = 0 OrElse table.Rows.Count <> CType(order("ItemCount"), Integer) Then
                    MessageBox.Show("تفاصيل الأصناف الكاملة غير متاحة لهذا الطلب القديم، ولا يمكن تصدير ملف أصناف ناقص.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
            End If
            ' A tool order with no tracked lines ends here.
            If table.Rows.Count = 0 Then
                MessageBox.Show("مفيش أصناف للتصدير.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Using dlg As New SaveFileDialog()
                dlg.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
                ' The default file name combines the order reference with the current time in
                ' yyyyMMdd_HHmm form.
                dlg.FileName = "PurchaseOrder_" & Convert.ToString(order("Reference")) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmm") & ".xlsx"
                dlg.DefaultExt = "xlsx"
                dlg.AddExtension = True
                dlg.RestoreDirectory = True
                If dlg.ShowDialog(Me) <> DialogResult.OK Then Return

                Using workbook As New XLWorkbook()
                    Dim sheet = workbook.Worksheets.Add("أصناف الطلب")
                    sheet.RightToLeft = True
                    ' Rows 1 to 5 hold the order header as label/value pairs, row 6 stays blank
                    ' and the item table starts at row 7.
                    sheet.Cell(1, 1).Value = "رقم الطلب"
                    sheet.Cell(1, 2).Value = Convert.ToString(order("Reference"))
                    sheet.Cell(2, 1).Value = "المورد"
                    sheet.Cell(2, 2).Value = Convert.ToString(order("Supplier"))
                    sheet.Cell(3, 1).Value = "المستخدم"
                    sheet.Cell(3, 2).Value = Convert.ToString(order("UserName"))
                    sheet.Cell(4, 1).Value = "التاريخ"
                    sheet.Cell(4, 2).Value = CType(order("CreatedAt"), Date).ToString("yyyy/MM/dd HH:mm")
                    sheet.Cell(5, 1).Value = "قيمة الشراء التقديرية"
                    If Not IsDBNull(order("EstimatedTotal")) Then
                        ' The estimate is written as a number with thousands format when present,
                        ' otherwise as the same not-recorded text the grid shows.
                        sheet.Cell(5, 2).Value = CType(order("EstimatedTotal"), Decimal)
                        sheet.Cell(5, 2).Style.NumberFormat.Format = "#,##0.00"
                    Else
                        sheet.Cell(5, 2).Value = "غير مسجلة"
                    End If
                    sheet.Cell(7, 1).InsertTable(table)
                    sheet.Columns().AdjustToContents()
                    ' Column 2 holds the header values and also a table column; its auto width is
                    ' clamped between 30 and 70, e.g. 12 becomes 30 and 95 becomes 70.
                    sheet.Column(2).Width = Math.Min(70, Math.Max(30, sheet.Column(2).Width))
                    ' Freezing 7 rows keeps the header block and the table's header row in view
                    ' while scrolling.
                    sheet.SheetView.FreezeRows(7)
                    workbook.SaveAs(dlg.FileName)
                End Using
                MessageBox.Show("تم حفظ أصناف الطلب في:" & vbCrLf & dlg.FileName, "تصدير إكسل", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '''------------------------------------------------------------------------------
    ''' Looks up the cheapest offer for each missing line, shows the offers, and on
    ''' approval adds them to the Aumet cart — it never places the order itself.
    '''------------------------------------------------------------------------------
    Private Async Sub ReorderMissing()
        ' Uses the ticked lines or, when none are ticked, every open line in the pane; either way,
        ' lines with nothing remaining are dropped next.
        Dim lines = PickedLines()
        If lines.Count = 0 Then lines = toolDetails.Rows.Cast(Of DataGridViewRow)().Select(Function(r) TryCast(r.Tag, FenvizoTrackedLine)).Where(Function(l) l IsNot Nothing AndAlso l.IsOpen).ToList()
        lines = lines.Where(Function(l) l.RemainingQty > 0).ToList()
        If lines.Count = 0 Then
            MessageBox.Show("مفيش أصناف ناقصة في الطلب ده.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The runner takes one job at a time, and this check comes before any prompt.
        If AumetNativeRunner.IsRunning Then
            MessageBox.Show("فيه شغل أوميت تاني شغال دلوقتي. استنى لما يخلص.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Each remaining quantity is rounded up to whole units for the prompt: remaining amounts
        ' of 2.5 and 1 give 3 + 1 = 4 units.
        Dim neededQty As Decimal = lines.Sum(Function(l) Math.Ceiling(l.RemainingQty))
        Dim startMessage As String =
            $"البرنامج هيدور على أرخص مورد لـ {lines.Count} صنف ناقص ({FenvizoAumetOrders.FormatQty(neededQty)} وحدة)." & vbCrLf &
            "وبعدها هيسألك قبل ما يضيف أي حاجة للكارت." & vbCrLf & vbCrLf & "متابعة؟"
        If MessageBox.Show(startMessage, "إعادة طلب الناقص", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        ' Products and quantities to reorder.
        Dim neededByCode = FenvizoAumetOrders.PrepareReorder(lines)
        ' The progress handler is attached only for this run and removed in Finally whatever the
        ' outcome, so repeated runs don't stack handlers.
        AddHandler AumetNativeRunner.ProgressChanged, AddressOf OnRunnerProgress
        Try
            Await AumetNativeRunner.RunAsync(neededByCode)
            Dim items As New List(Of AumetRunItem)
            For Each entry In neededByCode
                ' Only products whose plan has at least one line count as having an offer.
                Dim item = AumetNativeRunner.ItemFor(entry.ProductCode)
                If item IsNot Nothing AndAlso item.Plan IsNot Nothing AndAlso item.Plan.Lines.Count > 0 Then items.Add(item)
            Next
            If items.Count = 0 Then
                MessageBox.Show("مفيش ولا صنف ليه عرض متاح دلوقتي." & vbCrLf & AumetNativeRunner.LastProgress.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim offerText As New System.Text.StringBuilder()
            Dim offerTotal As Decimal = 0
            ' The prompt lists at most 15 offers followed by an ellipsis, while the total covers
            ' all of them.
            For Each item In items.Take(15)
                offerText.AppendLine($"• {item.DisplayName} ← {item.Plan.Text} · {item.Plan.Total:N2} ج")
            Next
            If items.Count > 15 Then offerText.AppendLine("…")
            For Each item In items
                offerTotal += item.Plan.Total
            Next
            Dim confirmText As String =
                $"لقينا عروض لـ {items.Count} من {neededByCode.Count} صنف بإجمالي حوالي {offerTotal:N2} ج:" & vbCrLf &
                offerText.ToString() & vbCrLf & "إضافتهم لكارت أوميت؟ (البرنامج مش هيعمل أوردر، إنت اللي هتأكد الشراء في أوميت)"
            If MessageBox.Show(confirmText, "إعادة طلب الناقص", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            ' Adds only the approved items' codes to the cart; the result comes back through
            ' LastProgress and is shown as a warning when IsError is set.
            Await AumetNativeRunner.AddToCartAsync(items.Select(Function(i) i.Code).ToList())
            MessageBox.Show(AumetNativeRunner.LastProgress.Message, Me.Text, MessageBoxButtons.OK,
                If(AumetNativeRunner.LastProgress.IsError, MessageBoxIcon.Warning, MessageBoxIcon.Information))
            ' Reloads so the pane reflects the line states after the cart step.
            ReloadKeepingSelection()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            RemoveHandler AumetNativeRunner.ProgressChanged, AddressOf OnRunnerProgress
        End Try
    End Sub

End Class
