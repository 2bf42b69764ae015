''' <summary>
''' Shows an inbox of WhatsApp orders: a filtered order list on top and, for the selected order, its
''' lines with stock state and action buttons below. LoadOrders fills the order grid from
''' WhatsAppOrderInbox using the status, period and search filters, reselects an order and then
''' calls ShowSelectedOrder. ShowSelectedOrder loads that order's lines, decides which lines are
''' selectable and enables the buttons to match. The _loading flag stops programmatic filter and
''' selection changes from starting reloads, and _busy stops a reload from starting inside another
''' one, including reloads from the timer and from activation. Each action works on _currentOrderId
''' and then reloads with that id, so the same order stays selected.
''' </summary>
Public Class frmWhatsAppOrders

    ''' <summary>
    ''' Status colours for the text in the status cells. HeaderColor also fills the header, the
    ''' open-invoice button and the "available" line state.
    ''' </summary>
    Private ReadOnly HeaderColor As Color = Color.FromArgb(37, 160, 90)
    Private ReadOnly NewColor As Color = Color.Firebrick
    Private ReadOnly OpenedColor As Color = Color.RoyalBlue
    Private ReadOnly ConvertedColor As Color = Color.DarkOrange
    Private ReadOnly ClosedColor As Color = Color.Gray

    ''' <summary>
    ''' The ID of the line being linked to a product. It is non-zero only while
    ''' PickProductForCurrentLine has the lookup dialog open, and SetSelectedLookupProduct ignores
    ''' calls whenever it is zero.
    ''' </summary>
    Private _pickLineId As Integer

    ''' <summary>
    ''' Set while filters or grid rows are changed in code, so the combo and SelectionChanged
    ''' handlers do not start a second load partway through.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Re-entrancy guard for LoadOrders. The timer and OnActivated also check it and skip their
    ''' refresh while a load is running.
    ''' </summary>
    Private _busy As Boolean
    ''' <summary>
    ''' The order shown in the detail panel, or 0 when none is shown. Every action reads it, and
    ''' refreshes pass it back to LoadOrders so the selection survives.
    ''' </summary>
    Private _currentOrderId As Integer
    Private _currentStatus As Integer = -1
    ''' <summary>
    ''' Passed as the acting user to ConvertLinesToRequests and CancelOrder.
    ''' </summary>
    Public Property CurrentUserId As String = ""

    ''' <summary>
    ''' Sets up a right-to-left form with mirrored layout, then builds every control in code.
    ''' </summary>
    Public Sub New()
        Text = "أوردرات واتساب"
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10.0F)
        BackColor = Color.White
        ClientSize = New Size(1300, 740)
        MinimumSize = New Size(900, 520)

        BuildLayout()
    End Sub

    Private Sub BuildLayout()
        ' In the header, the Fill label is added before the Top title. Docking lays out the
        ' last-added control first, so the title takes the top strip and the notice fills the
        ' rest.
        Dim header As New Panel() With {.Dock = DockStyle.Top, .Height = 60, .BackColor = HeaderColor}
        Dim title As New Label() With {.Text = "📦 أوردرات واتساب", .Dock = DockStyle.Top, .Height = 32, .ForeColor = Color.White, .Font = New Font("Tahoma", 16.0F, FontStyle.Bold), .Padding = New Padding(12, 4, 12, 0)}
        Dim notice As New Label() With {.Text = "الأوردرات اللي الـ AI أخدها. العميل بيتسجل مع حفظ أول فاتورة، والناقص بيتحول لطلبات عملاء لما تعتمده.", .Dock = DockStyle.Fill, .ForeColor = Color.White, .Font = New Font("Tahoma", 9.0F), .Padding = New Padding(12, 0, 12, 0)}
        header.Controls.Add(notice)
        header.Controls.Add(title)

        Dim filters As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 46, .BackColor = Color.WhiteSmoke,
                                                   .Padding = New Padding(8, 8, 8, 4), .WrapContents = False}
        ' The order of these items is significant: StatusFilterValue, Reset and ShowOrder all work
        ' with positions in this list. The same holds for cmbDays with DaysValue.
        cmbStatus.DropDownStyle = ComboBoxStyle.DropDownList
        cmbStatus.Width = 160
        cmbStatus.Items.AddRange(New Object() {"المفتوحة", "جديد", "اتفتح في فاتورة", "اتحول طلبات", "اتسلّم", "اتلغى", "الكل"})
        cmbDays.DropDownStyle = ComboBoxStyle.DropDownList
        cmbDays.Width = 120
        cmbDays.Items.AddRange(New Object() {"آخر 7 أيام", "آخر 30 يوم", "آخر 90 يوم", "من غير حد"})
        txtSearch.Width = 220
        btnRefresh.Text = "تحديث"
        btnRefresh.AutoSize = True
        filters.Controls.Add(FilterLabel("الحالة"))
        filters.Controls.Add(cmbStatus)
        filters.Controls.Add(FilterLabel("الفترة"))
        filters.Controls.Add(cmbDays)
        filters.Controls.Add(FilterLabel("بحث (اسم / موبايل / رقم أوردر / فاتورة)"))
        filters.Controls.Add(txtSearch)
        filters.Controls.Add(btnRefresh)

        lblSummary.Dock = DockStyle.Bottom
        lblSummary.Height = 26
        lblSummary.BackColor = Color.WhiteSmoke
        lblSummary.Padding = New Padding(10, 4, 10, 0)

        ' Horizontal orientation stacks the panels: Panel1 above holds the orders, Panel2 below
        ' holds the lines.
        split.Dock = DockStyle.Fill
        split.Orientation = Orientation.Horizontal
        split.SplitterWidth = 6

        ' Grid of orders (top panel)
        SetupGrid(dgvOrders)
        ' colID is hidden but is the key that selection, reloads and actions read back.
        ' colStatusValue, also hidden, stores the raw status integer of the row.
        dgvOrders.Columns.Add(TextColumn("colID", "ID", 40, False))
        dgvOrders.Columns.Add(TextColumn("colNo", "رقم الأوردر", 95))
        dgvOrders.Columns.Add(TextColumn("colReceived", "وصل", 125))
        dgvOrders.Columns.Add(TextColumn("colName", "العميل", 170))
        dgvOrders.Columns.Add(TextColumn("colPhone", "الموبايل", 115))
        dgvOrders.Columns.Add(TextColumn("colCode", "كود العميل", 85))
        dgvOrders.Columns.Add(TextColumn("colFulfillment", "استلام", 80))
        dgvOrders.Columns.Add(TextColumn("colAddress", "العنوان", 220))
        dgvOrders.Columns.Add(TextColumn("colLines", "أصناف", 60))
        dgvOrders.Columns.Add(TextColumn("colMissing", "ناقص", 55))
        dgvOrders.Columns.Add(TextColumn("colStatus", "الحالة", 115))
        dgvOrders.Columns.Add(TextColumn("colInvoice", "الفاتورة", 90))
        dgvOrders.Columns.Add(TextColumn("colBy", "بواسطة", 100))
        dgvOrders.Columns.Add(TextColumn("colStatusValue", "StatusValue", 40, False))
        ' Only the address column stretches, so the other columns keep their fixed widths when the
        ' form is resized.
        dgvOrders.Columns("colAddress").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        split.Panel1.Controls.Add(dgvOrders)

        ' Detail panel (bottom): customer line + lines grid + actions
        lblCustomer.Dock = DockStyle.Top
        lblCustomer.Height = 54
        lblCustomer.Padding = New Padding(10, 6, 10, 0)
        lblCustomer.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)
        lblCustomer.BackColor = Color.FromArgb(240, 248, 243)

        Dim actions As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 52, .Padding = New Padding(8, 8, 8, 4), .WrapContents = False, .BackColor = Color.WhiteSmoke}
        StyleAction(btnOpenInvoice, "🧾 افتح فاتورة بيع (المتوفر)", HeaderColor)
        StyleAction(btnConvert, "📝 حوّل المحدد لطلبات عملاء", Color.DarkOrange)
        StyleAction(btnCancelOrder, "✖ إلغاء الأوردر", Color.Firebrick)
        StyleAction(btnPickProduct, "🔗 اختار الصنف من الكارت", Color.SteelBlue)
        actions.Controls.Add(btnOpenInvoice)
        actions.Controls.Add(btnConvert)
        actions.Controls.Add(btnPickProduct)
        actions.Controls.Add(btnCancelOrder)

        SetupGrid(dgvLines)
        ' The grid as a whole is made editable, and then the loop makes every column except the
        ' checkbox read-only. Per-row locking of the checkbox happens later in ShowSelectedOrder.
        dgvLines.ReadOnly = False
        Dim chk As New DataGridViewCheckBoxColumn() With {.Name = "colSelect", .HeaderText = "تحويل", .Width = 55}
        dgvLines.Columns.Add(chk)
        dgvLines.Columns.Add(TextColumn("colLineID", "ID", 40, False))
        dgvLines.Columns.Add(TextColumn("colProduct", "الصنف", 300))
        dgvLines.Columns.Add(TextColumn("colQty", "الكمية", 70))
        dgvLines.Columns.Add(TextColumn("colUnit", "الوحدة", 90))
        dgvLines.Columns.Add(TextColumn("colBalance", "الرصيد دلوقتي", 110))
        dgvLines.Columns.Add(TextColumn("colLineState", "الحالة", 200))
        dgvLines.Columns("colProduct").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        For Each column As DataGridViewColumn In dgvLines.Columns
            column.ReadOnly = (column.Name <> "colSelect")
        Next
        ' The Fill grid is added before the Bottom actions bar and the Top customer label, so the
        ' docked bars claim their strips first and the grid takes what is left.
        split.Panel2.Controls.Add(dgvLines)
        split.Panel2.Controls.Add(actions)
        split.Panel2.Controls.Add(lblCustomer)

        ' The same docking rule applies on the form: split (Fill) goes first, and header goes last
        ' so it sits above the filter strip.
        Controls.Add(split)
        Controls.Add(lblSummary)
        Controls.Add(filters)
        Controls.Add(header)

        ' Selection changes made by Reset and ShowOrder run while _loading is set, so they are
        ' ignored here. Those methods then call LoadOrders once themselves.
        AddHandler cmbStatus.SelectedIndexChanged, Sub()
                                                       If _loading Then Return
                                                       LoadOrders()
                                                   End Sub
        AddHandler cmbDays.SelectedIndexChanged, Sub()
                                                     If _loading Then Return
                                                     LoadOrders()
                                                 End Sub
        AddHandler txtSearch.KeyDown,
            Sub(s As Object, e As KeyEventArgs)
                If e.KeyCode = Keys.Enter Then
                    ' Consumes the Enter key so pressing it only runs the search.
                    e.SuppressKeyPress = True
                    LoadOrders()
                End If
            End Sub
        AddHandler btnRefresh.Click, Sub() LoadOrders()
        ' Row changes made inside LoadOrders are ignored because _loading is set. LoadOrders calls
        ' ShowSelectedOrder itself once the rows are in place.
        AddHandler dgvOrders.SelectionChanged, Sub()
                                                   If _loading Then Return
                                                   ShowSelectedOrder()
                                               End Sub
        AddHandler btnOpenInvoice.Click, AddressOf btnOpenInvoice_Click
        AddHandler btnConvert.Click, AddressOf btnConvert_Click
        AddHandler btnCancelOrder.Click, AddressOf btnCancelOrder_Click
        AddHandler btnPickProduct.Click, Sub() PickProductForCurrentLine()
        AddHandler dgvLines.CellDoubleClick,
            Sub(s As Object, e As DataGridViewCellEventArgs)
                If e.RowIndex < 0 Then Return
                ' Double-clicking the checkbox column only toggles the tick, while a double-click
                ' anywhere else on the row opens the product lookup.
                If dgvLines.Columns(e.ColumnIndex).Name = "colSelect" Then Return
                PickProductForCurrentLine()
            End Sub
        AddHandler dgvLines.SelectionChanged, Sub() UpdatePickButton()
        ' Commit checkbox edits immediately
        AddHandler dgvLines.CurrentCellDirtyStateChanged,
            Sub()
                ' A checkbox cell otherwise keeps its new value uncommitted until the cell loses
                ' focus, so btnConvert_Click would read the previous tick.
                If dgvLines.IsCurrentCellDirty Then
                    dgvLines.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            End Sub
    End Sub

    Private Function FilterLabel(caption As String) As Label
        Return New Label() With {.Text = caption, .AutoSize = True, .Margin = New Padding(10, 6, 4, 0),
                                 .Font = New Font("Tahoma", 10.0F, FontStyle.Bold)}
    End Function

    ''' <summary>
    ''' Gives each action button a flat, borderless look with white bold text on the given fill
    ''' colour.
    ''' </summary>
    Private Sub StyleAction(b As Button, caption As String, fillColor As Color)
        b.Text = caption
        b.AutoSize = True
        b.Height = 36
        b.FlatStyle = FlatStyle.Flat
        b.FlatAppearance.BorderSize = 0
        b.BackColor = fillColor
        b.ForeColor = Color.White
        b.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)
        b.Margin = New Padding(6, 0, 6, 0)
        b.Padding = New Padding(8, 0, 8, 0)
    End Sub

    ''' <summary>
    ''' Applies the shared look and behaviour to a grid: read-only, single full-row selection and no
    ''' user-added rows. The lines grid later reopens its checkbox column for editing.
    ''' </summary>
    Private Sub SetupGrid(g As DataGridView)
        g.Dock = DockStyle.Fill
        g.AllowUserToAddRows = False
        g.AllowUserToDeleteRows = False
        g.AllowUserToResizeRows = False
        g.ReadOnly = True
        g.MultiSelect = False
        g.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        g.RowHeadersVisible = False
        g.BackgroundColor = Color.White
        g.BorderStyle = BorderStyle.None
        g.RightToLeft = RightToLeft.Yes
        g.EnableHeadersVisualStyles = False
        g.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(230, 240, 234)
        g.ColumnHeadersDefaultCellStyle.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)
        g.ColumnHeadersHeight = 32
        g.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        g.RowTemplate.Height = 28
        g.DefaultCellStyle.SelectionBackColor = Color.FromArgb(210, 235, 220)
        g.DefaultCellStyle.SelectionForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Sorting by header is turned off, so rows stay in the order in which LoadOrders and
    ''' ShowSelectedOrder add them.
    ''' </summary>
    Private Function TextColumn(columnName As String, header As String, columnWidth As Integer, Optional isVisible As Boolean = True) As DataGridViewTextBoxColumn
        Return New DataGridViewTextBoxColumn() With {.Name = columnName, .HeaderText = header, .Width = columnWidth,
                                                     .Visible = isVisible, .SortMode = DataGridViewColumnSortMode.NotSortable}
    End Function

    ''' <summary>
    ''' Returns the filters to their defaults: status index 0, and period index 1, which DaysValue
    ''' turns into 30. The flag stops both combo changes from loading, so only the final LoadOrders
    ''' hits the database.
    ''' </summary>
    Public Sub Reset()
        _loading = True
        cmbStatus.SelectedIndex = 0
        cmbDays.SelectedIndex = 1
        txtSearch.Text = ""
        _loading = False
        LoadOrders()
    End Sub

    ''' <summary>
    ''' Widens the filters so a given order is found whatever its state or age. Status index 6 maps
    ''' to -2 and period index 3 maps to 0, and the search text becomes the order's formatted
    ''' number. LoadOrders then selects that order by its ID.
    ''' </summary>
    Public Sub ShowOrder(orderId As Integer)
        _loading = True
        cmbStatus.SelectedIndex = 6
        cmbDays.SelectedIndex = 3
        txtSearch.Text = WhatsAppOrderInbox.FormatOrderNo(orderId)
        _loading = False
        LoadOrders(orderId)
    End Sub

    Public Sub RefreshOrders()
        ' A negative index means Reset has not run yet, so there are no filters to reload with.
        If cmbStatus.SelectedIndex < 0 Then Return
        LoadOrders(_currentOrderId)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Initialises the filters only if ShowOrder or Reset has not already set them before the
        ' form was shown.
        If cmbStatus.SelectedIndex < 0 Then Reset()
        Try
            ' Puts the splitter at half the height, but no lower than 120. For example, a split
            ' 600 high gets 300. Any exception from an out-of-range distance is swallowed, leaving
            ' the default position.
            split.SplitterDistance = Math.Max(120, CInt(split.Height * 0.5))
        Catch
        End Try
        tmrRefresh.Start()
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        MyBase.OnActivated(e)
        ' Reloads each time the form is activated, keeping the current order selected, unless the
        ' filters are unset or a load is running.
        If cmbStatus.SelectedIndex < 0 OrElse _busy Then Return
        LoadOrders(_currentOrderId)
    End Sub

    Private Sub tmrRefresh_Tick(sender As Object, e As EventArgs) Handles tmrRefresh.Tick
        If _busy OrElse Not Me.Visible Then Return
        ' Skips the refresh while the user is working in the lines grid, so the rows are not
        ' rebuilt under the cursor.
        If Me.ContainsFocus AndAlso dgvLines.Focused Then Return
        LoadOrders(_currentOrderId)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Stops the timer so no Tick reaches a closed form.
        tmrRefresh.Stop()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' Maps the status combo position to the filter value passed to WhatsAppOrderInbox.LoadOrders.
    ''' Positions 1 to 5 become statuses 0 to 4, position 6 becomes -2, and position 0 (or no
    ''' selection) becomes -1.
    ''' </summary>
    Private Function StatusFilterValue() As Integer
        Select Case cmbStatus.SelectedIndex
            Case 1 : Return 0
            Case 2 : Return 1
            Case 3 : Return 2
            Case 4 : Return 3
            Case 5 : Return 4
            Case 6 : Return -2
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Maps the period combo position to a day count: 0 gives 7, 2 gives 90, 3 gives 0, and
    ''' position 1 or no selection gives 30.
    ''' </summary>
    Private Function DaysValue() As Integer
        Select Case cmbDays.SelectedIndex
            Case 0 : Return 7
            Case 2 : Return 90
            Case 3 : Return 0
            Case Else : Return 30
        End Select
    End Function

    ''' <summary>
    ''' Statuses 0, 1 and 2 each get their own colour, and every other status shows in gray. The
    ''' same 0–2 range counts as "open" elsewhere in the form.
    ''' </summary>
    Private Function StatusColor(status As Integer) As Color
        Select Case status
            Case 0 : Return NewColor
            Case 1 : Return OpenedColor
            Case 2 : Return ConvertedColor
            Case Else : Return ClosedColor
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the order grid, then always shows the chosen order's details. The order is
    ''' keepOrderId when it is still in the results, otherwise the first row. When a load is already
    ''' running, the call returns at once and the details are not refreshed.
    ''' </summary>
    Private Sub LoadOrders(Optional keepOrderId As Integer = 0)
        If _busy Then Return
        _busy = True
        _loading = True
        Dim newCount As Integer = 0
        Dim openCount As Integer = 0

        Try
            ' Calls WhatsAppOrderInbox.LoadOrders with cs, the mapped status, the raw search text
            ' and the day count. Any failure lands in the Catch below, which reports the error in
            ' the summary label.
            Dim dt = WhatsAppOrderInbox.LoadOrders(cs, StatusFilterValue(), txtSearch.Text, DaysValue())

            dgvOrders.Rows.Clear()
            For Each row As DataRow In dt.Rows
                Dim orderId As Integer = Convert.ToInt32(row("ID"))
                Dim status As Integer = Convert.ToInt32(row("Status"))
                Dim delivery As Boolean = String.Equals(Convert.ToString(row("Fulfillment")), "delivery", StringComparison.OrdinalIgnoreCase)
                Dim byText As String = Convert.ToString(row("HandledBy"))
                ' For status 4, a non-empty cancel reason is appended to the handler name in the
                ' "by" column.
                If status = 4 AndAlso Convert.ToString(row("CancelReason")) <> "" Then
                    byText &= " — " & Convert.ToString(row("CancelReason"))
                End If
                Dim statusText As String = WhatsAppOrderInbox.StatusText(status)
                Dim heldNow As Boolean = Convert.ToInt32(row("HeldNow")) = 1
                Dim openedOnPC As String = Convert.ToString(row("OpenedOnPC"))
                ' An order whose HeldNow is 1 shows a fixed status text, and its "by" column is
                ' rebuilt as handler — PC — minutes open. OpenMinutes is treated as 0 when null
                ' and clamped at 0 when negative. When the order is not held and has status 1, a
                ' different fixed text is shown instead.
                If heldNow Then
                    Dim openMinutes As Integer = If(row("OpenMinutes") Is DBNull.Value, 0, Math.Max(0, Convert.ToInt32(row("OpenMinutes"))))
                    statusText = "فاتورة مفتوحة — لسه ما اتحفظتش"
                    byText = Convert.ToString(row("HandledBy")) & " — " & openedOnPC & " — من " & openMinutes.ToString() & " د"
                ElseIf status = 1 Then
                    statusText = "اتفتح في فاتورة — الجهاز وقف، متاح"
                End If
                Dim rowIndex As Integer = dgvOrders.Rows.Add(New Object() {
                    orderId,
                    WhatsAppOrderInbox.FormatOrderNo(orderId),
                    Convert.ToDateTime(row("ReceivedAt")).ToString("yyyy-MM-dd HH:mm"),
                    row("ContactName"),
                    row("Phone"),
                    row("CustomerCode"),
                    If(delivery, "توصيل", "من الصيدلية"),
                    row("Address"),
                    row("LineCount"),
                    row("MissingCount"),
                    statusText,
                    row("InvoiceNo"),
                    byText,
                    status
                })
                Dim dr As DataGridViewRow = dgvOrders.Rows(rowIndex)
                ' The status cell uses StatusColor unless the order is held now, in which case it
                ' is forced to dark orange.
                dr.Cells("colStatus").Style.ForeColor = If(heldNow, Color.DarkOrange, StatusColor(status))
                dr.Cells("colStatus").Style.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)
                If heldNow Then dr.DefaultCellStyle.BackColor = Color.FromArgb(255, 250, 225)

                ' This check comes after the held-now tint, so a status 0 order's row colour
                ' replaces the yellow one even when the order is held.
                If status = 0 Then
                    dr.DefaultCellStyle.BackColor = Color.FromArgb(255, 246, 240)
                    newCount += 1
                End If
                ' Statuses 0–2 count as open. For example, rows with statuses 0, 0, 1 and 4 give
                ' "4 orders — open 3 — new 2".
                If status <= 2 Then openCount += 1
                If Convert.ToInt32(row("MissingCount")) > 0 AndAlso status <= 2 Then
                    dr.Cells("colMissing").Style.ForeColor = Color.Firebrick
                End If
            Next

            lblSummary.Text = dt.Rows.Count.ToString() & " أوردر — مفتوح: " & openCount.ToString() &
                              " — جديد: " & newCount.ToString()

            ' Selection is set by hand after the rebuild. CurrentCell must be a visible cell,
            ' which is why colNo is used instead of the hidden colID.
            dgvOrders.ClearSelection()
            Dim preferredRow As DataGridViewRow = Nothing
            If keepOrderId > 0 Then
                preferredRow = dgvOrders.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(x) CInt(x.Cells("colID").Value) = keepOrderId)
            End If
            If preferredRow Is Nothing AndAlso dgvOrders.Rows.Count > 0 Then
                preferredRow = dgvOrders.Rows(0)
            End If
            If preferredRow IsNot Nothing Then
                preferredRow.Selected = True
                dgvOrders.CurrentCell = preferredRow.Cells("colNo")
            End If
        Catch ex As Exception
            lblSummary.Text = "تعذر تحميل الأوردرات: " & ex.Message
        Finally
            _loading = False
            _busy = False
        End Try

        ' Called after the Finally, so it runs with _loading and _busy cleared, even when the load
        ' failed. Passing keepOrderId lets ShowSelectedOrder keep the line checkboxes when the
        ' same order is reloaded.
        ShowSelectedOrder(keepOrderId)
    End Sub

    ''' <summary>
    ''' Fills the customer label and the lines grid for the grid's current order and sets the action
    ''' buttons. keepSelectionFor asks it to keep the user's ticks when the order is unchanged.
    ''' Calls from SelectionChanged pass 0, so a newly picked order always starts with the default
    ''' ticks.
    ''' </summary>
    Private Sub ShowSelectedOrder(Optional keepSelectionFor As Integer = 0)
        Dim row As DataGridViewRow = dgvOrders.CurrentRow
        If row Is Nothing Then
            _currentOrderId = 0
            _currentStatus = -1
            dgvLines.Rows.Clear()
            lblCustomer.Text = "اختار أوردر من فوق."
            UpdateActions(0)
            Return
        End If

        Dim orderId As Integer = CInt(row.Cells("colID").Value)
        ' Ticks are kept only when the grid still shows the same order and the caller asked for
        ' that order. For example, a timer reload of order 15 keeps them, but clicking from order
        ' 15 to order 16 does not.
        Dim preserveSelection As Boolean = (orderId = _currentOrderId AndAlso orderId = keepSelectionFor)
        Dim checkedLines As HashSet(Of Integer) = Nothing
        If preserveSelection Then
            checkedLines = New HashSet(Of Integer)(
                From r As DataGridViewRow In dgvLines.Rows
                Where CBool(If(r.Cells("colSelect").Value, False))
                Select CInt(r.Cells("colLineID").Value))
        End If
        _currentOrderId = orderId

        Try
            ' The grid is cleared only after the details call succeeds. If it throws, the Catch
            ' reports the error and leaves the old lines visible with every action disabled.
            Dim details = WhatsAppOrderInbox.LoadOrderDetails(cs, orderId)
            dgvLines.Rows.Clear()

            If details Is Nothing Then
                lblCustomer.Text = "الأوردر مش موجود."
                _currentStatus = -1
                UpdateActions(0)
                Return
            End If
            _currentStatus = details.Status

            ' A non-empty RegisteredCode means the contact already matches a customer record,
            ' shown by name and code. Otherwise the label says the customer is new.
            Dim customerLine As String = If(details.RegisteredCode <> "",
                "عميل متسجل: " & details.RegisteredName & " (" & details.RegisteredCode & ")",
                "عميل جديد — هيتسجل مع حفظ أول فاتورة")
            lblCustomer.Text = WhatsAppOrderInbox.FormatOrderNo(orderId) & " — " & details.ContactName & " — " & details.Phone &
                               "   |   " & customerLine & vbCrLf &
                               If(details.Delivery, "🛵 توصيل" & If(details.Address <> "", ": " & details.Address, ""),
                                  "استلام من الصيدلية") &
                               If(details.Note <> "", "   |   ملاحظة: " & details.Note, "") &
                               If(details.InvoiceNo <> "", "   |   فاتورة: " & details.InvoiceNo, "")

            ' Lines are selectable only while the order status is 0, 1 or 2.
            Dim open As Boolean = details.Status <= 2
            Dim availableLines As Integer = 0
            Dim selectableLines As Integer = 0
            ' The stock comparisons use BaseQty, while the Qty column shows Qty. A null Balance
            ' counts as 0, and a null CustomerRequestID counts as 0.
            For Each line As DataRow In details.Lines.Rows
                Dim lineId As Integer = Convert.ToInt32(line("ID"))
                Dim qty As Decimal = Convert.ToDecimal(line("BaseQty"))
                Dim hasProduct As Boolean = (line("ProductID") IsNot DBNull.Value)
                Dim balance As Decimal = If(line("Balance") Is DBNull.Value, 0D, Convert.ToDecimal(line("Balance")))
                Dim requestId As Integer = If(line("CustomerRequestID") Is DBNull.Value, 0, Convert.ToInt32(line("CustomerRequestID")))

                Dim stateText As String
                Dim stateColor As Color
                ' The state is chosen in order. A positive request ID means the line was
                ' converted, and a negative one means conversion is in progress. After that come
                ' no linked product, then full stock, partial stock or none. For example, BaseQty
                ' 10 with Balance 4 gives "partly available", and Balance 12 gives "available".
                ' Both count toward availableLines.
                If requestId > 0 Then
                    stateText = "اتحول لطلب " & CustomerRequestHelper.FormatRequestNo(requestId)
                    stateColor = ConvertedColor
                ElseIf requestId < 0 Then
                    stateText = "بيتحول دلوقتي..."
                    stateColor = ConvertedColor
                ElseIf Not hasProduct Then
                    stateText = "مش في كارت الأصناف"
                    stateColor = NewColor
                ElseIf balance >= qty Then
                    stateText = "متوفر"
                    stateColor = HeaderColor
                    availableLines += 1
                ElseIf balance > 0 Then
                    stateText = "متوفر جزء بس"
                    stateColor = Color.DarkGoldenrod
                    availableLines += 1
                Else
                    stateText = "ناقص"
                    stateColor = NewColor
                End If

                ' A line can be ticked only on an open order and only when it has no request ID,
                ' whether positive or negative.
                Dim selectable As Boolean = open AndAlso requestId = 0
                If selectable Then selectableLines += 1
                Dim defaultChecked As Boolean
                ' After a refresh of the same order, the previous ticks are restored. On a fresh
                ' view, every selectable line that has no product or too little stock is
                ' pre-ticked. In the example above, Balance 4 is ticked and Balance 12 is not.
                If checkedLines IsNot Nothing Then
                    defaultChecked = selectable AndAlso checkedLines.Contains(lineId)
                Else
                    defaultChecked = selectable AndAlso (Not hasProduct OrElse balance < qty)
                End If
                Dim rowIndex As Integer = dgvLines.Rows.Add(New Object() {
                    defaultChecked,
                    lineId,
                    line("ProductName"),
                    Convert.ToDecimal(line("Qty")).ToString("0.##"),
                    line("UnitName"),
                    If(hasProduct, balance.ToString("0.##"), "—"),
                    stateText
                })
                Dim dgvRow As DataGridViewRow = dgvLines.Rows(rowIndex)
                dgvRow.Cells("colLineState").Style.ForeColor = stateColor
                dgvRow.Cells("colLineState").Style.Font = New Font("Tahoma", 10.0F, FontStyle.Bold)
                ' The cell's ReadOnly flag stops clicks on locked rows and is also checked again
                ' in btnConvert_Click. The row Tag keeps the selectable flag for the pick button
                ' and the lookup.
                dgvRow.Cells("colSelect").ReadOnly = Not selectable
                dgvRow.Tag = selectable
                If Not selectable Then dgvRow.DefaultCellStyle.ForeColor = Color.DimGray
                ' A selectable line with no linked product has its name in red, marking it as one
                ' still to be linked from the product lookup.
                If selectable AndAlso Not hasProduct Then dgvRow.Cells("colProduct").Style.ForeColor = NewColor
            Next

            ' The open-invoice button needs at least one line in stock, and the convert button
            ' needs at least one selectable line. The cancel button only needs the order to be
            ' open.
            UpdateActions(If(open, 1, 0), availableLines, selectableLines)
            ' A "—" balance cell marks a line without a product. The cursor moves to the first
            ' such selectable line, so the pick button and double-click act on it right away.
            Dim firstNoStock As DataGridViewRow = dgvLines.Rows.Cast(Of DataGridViewRow)().
                FirstOrDefault(Function(x) CBool(If(x.Tag, False)) AndAlso Convert.ToString(x.Cells("colBalance").Value) = "—")
            If firstNoStock IsNot Nothing Then dgvLines.CurrentCell = firstNoStock.Cells("colProduct")
            UpdatePickButton()
        Catch ex As Exception
            lblCustomer.Text = "تعذر تحميل الأوردر: " & ex.Message
            UpdateActions(0)
        End Try
    End Sub

    ''' <summary>
    ''' open is 1 or 0 instead of a Boolean. Calls with only 0 disable all three buttons.
    ''' </summary>
    Private Sub UpdateActions(open As Integer, Optional available As Integer = 0, Optional selectable As Integer = 0)
        btnOpenInvoice.Enabled = (open = 1 AndAlso available > 0)
        btnConvert.Enabled = (open = 1 AndAlso selectable > 0)
        btnCancelOrder.Enabled = (open = 1)
    End Sub

    Private Sub UpdatePickButton()
        Dim row As DataGridViewRow = dgvLines.CurrentRow
        ' The pick button follows the row Tag set in ShowSelectedOrder, so it stays disabled on
        ' converted lines and on closed orders.
        btnPickProduct.Enabled = (row IsNot Nothing AndAlso CBool(If(row.Tag, False)))
    End Sub

    ''' <summary>
    ''' Opens the product lookup as a modal dialog for the current selectable line. The lookup's
    ''' search is seeded with the first word of the line's product name, so a name such as "Brand
    ''' Extra 500" searches for "Brand". _pickLineId is set only for the length of the dialog.
    ''' </summary>
    Private Sub PickProductForCurrentLine()
        Dim row As DataGridViewRow = dgvLines.CurrentRow
        If row Is Nothing OrElse Not CBool(If(row.Tag, False)) Then Return
        _pickLineId = CInt(row.Cells("colLineID").Value)

        Dim seed As String = Convert.ToString(row.Cells("colProduct").Value)
        Dim words As String() = seed.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        frmProductAuditLookup.SetWarehouseFilterContext(Nothing, "")
        frmProductAuditLookup.ResetLookup(False)
        If words.Length > 0 Then frmProductAuditLookup.txtSearch.Text = words(0)
        ' The lookup gets this form in its Tag, and SetSelectedLookupProduct is where a product
        ' picked while the dialog is open gets applied.
        frmProductAuditLookup.Tag = Me
        frmProductAuditLookup.ShowDialog(Me)
        _pickLineId = 0
    End Sub

    ''' <summary>
    ''' Links the line being picked to the chosen product by code and barcode. A non-empty message
    ''' from LinkLineToProduct is a refusal and is shown as a warning. The lookup's productName
    ''' argument is not used.
    ''' </summary>
    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        If _pickLineId <= 0 OrElse _currentOrderId <= 0 Then Return
        ' The IDs are copied into locals before any further work, because
        ' PickProductForCurrentLine clears _pickLineId once the dialog closes and the deferred
        ' reload below needs them.
        Dim lineId As Integer = _pickLineId
        Dim orderId As Integer = _currentOrderId
        Try
            Dim msg As String = WhatsAppOrderInbox.LinkLineToProduct(cs, lineId, productCode, barcode)
            If msg <> "" Then
                MessageBox.Show(msg, "اختار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "اختار الصنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try
        ' Let the lookup form finish closing before the orders reload
        Me.BeginInvoke(CType(Sub() LoadOrders(orderId), MethodInvoker))
    End Sub

    ''' <summary>
    ''' Hands the order to the main menu to open a sales invoice. The main menu must already be
    ''' open, otherwise the user is told to start from it. The list is reloaded afterwards so the
    ''' order's new state shows.
    ''' </summary>
    Private Sub btnOpenInvoice_Click(sender As Object, e As EventArgs)
        If _currentOrderId <= 0 Then Return
        Dim mainMenu = System.Windows.Forms.Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()
        If mainMenu Is Nothing Then
            MessageBox.Show("افتح البرنامج من الشاشة الرئيسية.", "أوردر واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim orderId As Integer = _currentOrderId
        mainMenu.OpenSalesInvoiceForWhatsAppOrder(orderId)
        LoadOrders(orderId)
    End Sub

    ''' <summary>
    ''' True when any open POS form on this machine has this order as its pending WhatsApp order.
    ''' </summary>
    Private Function IsHeldByThisPcInvoice(orderId As Integer) As Boolean
        Return System.Windows.Forms.Application.OpenForms.OfType(Of frmPOS)().Any(
            Function(f) Not f.IsDisposed AndAlso f.PendingWhatsAppOrderId = orderId)
    End Function

    ''' <summary>
    ''' Converts the ticked, editable lines into customer requests after checks in order: at least
    ''' one tick, the order not held on another machine, then user confirmation. The list is
    ''' reloaded afterwards whether the conversion succeeded or failed.
    ''' </summary>
    Private Sub btnConvert_Click(sender As Object, e As EventArgs)
        If _currentOrderId <= 0 Then Return
        Dim lineIds As New List(Of Integer)
        Dim labels As New List(Of String)
        For Each r As DataGridViewRow In dgvLines.Rows
            ' Both the tick and the editable state are checked, so a tick left on a line that
            ' later became locked is skipped.
            If CBool(If(r.Cells("colSelect").Value, False)) AndAlso Not r.Cells("colSelect").ReadOnly Then
                lineIds.Add(CInt(r.Cells("colLineID").Value))
                labels.Add("• " & Convert.ToString(r.Cells("colProduct").Value) & " × " &
                           Convert.ToString(r.Cells("colQty").Value))
            End If
        Next
        If lineIds.Count = 0 Then
            MessageBox.Show("علّم على الأصناف اللي عايز تحوّلها (عمود ""تحويل"").", "حوّل لطلبات عملاء", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' The preview lists at most 10 lines. For example, 13 ticked lines show 10 names followed
        ' by "and 3 more".
        Dim preview As String = "الأصناف دي هتتسجل طلبات عملاء (وكشكول النواقص حسب إعداد طلبات العملاء):" & vbCrLf &
                                String.Join(vbCrLf, labels.Take(10)) &
                                If(labels.Count > 10, vbCrLf & "و " & (labels.Count - 10).ToString() & " كمان...", "") &
                                vbCrLf & vbCrLf & "العميل هيتبلّغ لما الصنف يوصل. تكمل؟"
        Dim heldMsg As String = WhatsAppOrderClaimHelper.HeldElsewhereMessage(cs, _currentOrderId)
        ' A hold by another machine blocks conversion. A hold by a POS invoice on this same
        ' machine is allowed through.
        If heldMsg <> "" AndAlso Not IsHeldByThisPcInvoice(_currentOrderId) Then
            MessageBox.Show(heldMsg, "حوّل لطلبات عملاء", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        If MessageBox.Show(preview, "حوّل لطلبات عملاء", MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then Return

        Dim orderId As Integer = _currentOrderId
        Try
            Cursor = Cursors.WaitCursor
            ' Item1 is the number of lines converted, and any strings in Item2 are appended and
            ' switch the result box to a warning icon.
            Dim result = WhatsAppOrderInbox.ConvertLinesToRequests(cs, orderId, lineIds, CurrentUserId)
            Cursor = Cursors.Default
            Dim resultText As String = "اتحول " & result.Item1.ToString() & " صنف لطلبات عملاء."
            If result.Item2.Count > 0 Then resultText &= vbCrLf & vbCrLf & String.Join(vbCrLf, result.Item2)
            MessageBox.Show(resultText, "حوّل لطلبات عملاء", MessageBoxButtons.OK, If(result.Item2.Count > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information))
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "حوّل لطلبات عملاء", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        LoadOrders(orderId)
    End Sub

    ''' <summary>
    ''' Cancels the current order after checks: no hold of any kind, an optional reason, and a
    ''' Yes/No confirmation that defaults to No. Any hold blocks cancelling, even one from this
    ''' machine's own invoice, and in that case the message adds a hint to close that invoice first.
    ''' </summary>
    Private Sub btnCancelOrder_Click(sender As Object, e As EventArgs)
        If _currentOrderId <= 0 Then Return
        Dim orderId As Integer = _currentOrderId
        Dim heldMsg As String = WhatsAppOrderClaimHelper.HeldElsewhereMessage(cs, orderId)
        If heldMsg <> "" Then
            MessageBox.Show(heldMsg & If(IsHeldByThisPcInvoice(orderId), vbCrLf & "(الفاتورة مفتوحة على الجهاز ده: اقفلها الأول.)", ""),
                            "إلغاء الأوردر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' The reason is optional, and dismissing the input box simply gives an empty reason.
        Dim reason As String = InputBox("سبب إلغاء الأوردر " & WhatsAppOrderInbox.FormatOrderNo(orderId) & " (اختياري):", "إلغاء الأوردر", "")
        If MessageBox.Show("إلغاء الأوردر " & WhatsAppOrderInbox.FormatOrderNo(orderId) & "؟" & vbCrLf &
                           "الطلبات اللي اتحولت منه (لو فيه) مش هتتلغي — دي بتتلغي من شاشة طلبات العملاء.",
                           "إلغاء الأوردر", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Try
            ' False from CancelOrder means the order was already closed. The list is reloaded
            ' below either way.
            If Not WhatsAppOrderInbox.CancelOrder(cs, orderId, reason, CurrentUserId) Then
                MessageBox.Show("الأوردر اتقفل قبل كده.", "إلغاء الأوردر", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "إلغاء الأوردر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        LoadOrders(orderId)
    End Sub

End Class
