' Builds and drives the online-ordering strip above the reorder grid: a button and filter bar, a
' progress strip for AumetNativeRunner, order-state colouring, and editing of the
' required-quantity column. Each timer tick refreshes the status line, and every 30 ticks
' ApplyAumetTracking reloads tracked orders into the last-order column and then calls ApplyRowView
' to recolour and filter rows. Manual quantity edits are validated, rounded and stored per product
' in editedRequiredQty, and ReapplyAumetResults replays them with the remembered results after the
' grid is rebuilt. Runner callbacks may arrive off the UI thread and are marshalled with
' BeginInvoke before any control is touched. Shared state includes the cached aumetReadiness,
' which is cleared to force a recheck, plus aumetTracking and aumetLastResults.
Imports Newtonsoft.Json.Linq

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Set in OnReorderCellValidating from IsCurrentCellDirty and consumed and reset in
    ''' OnReorderCellEndEdit, so leaving the cell without changing it skips rounding and storing.
    ''' </summary>
    Private requiredQtyEdited As Boolean

    ' ── Aumet native (desktop) — shared setup, button bar, session & results ──

    Private Sub AddAumetBar()
        ' AutoSize with GrowAndShrink and WrapContents lets the bar add lines when the form is
        ' narrow; the 36-pixel minimum keeps it visible at one line.
        aumetBar = New FlowLayoutPanel() With {
            .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink, .MinimumSize = New Size(0, 36),
            .FlowDirection = FlowDirection.LeftToRight, .WrapContents = True,
            .Padding = New Padding(4, 3, 4, 2),
            .BackColor = Color.FromArgb(232, 240, 251)}

        Dim laLabel As New Label With {.Text = "أوميت:", .AutoSize = True,
           .Font = New Font("Tahoma", 9.5F, FontStyle.Bold), .ForeColor = Color.FromArgb(31, 95, 173),
           .Margin = New Padding(4, 7, 4, 0)}
        ' Widths are fixed per caption because the buttons do not auto-size.
        btnAumetSend = NewBarButton("إرسال المحدد للأداة", 140, Color.DarkOrange)
        btnAumetConfirm = NewBarButton("تأكيد إضافة المحدد للكارت", 175, Color.SeaGreen)
        btnAumetHistory = NewBarButton("متابعة الطلبات", 110, Color.FromArgb(31, 95, 173))
        btnAumetOpenWeb = NewBarButton("فتح أوميت", 85, Color.SlateGray)
        lblAumetStatus = New Label With {.AutoSize = True, .Margin = New Padding(10, 8, 4, 0),
           .Font = New Font("Tahoma", 8.5F, FontStyle.Bold)}
        lblAumetSummary = New Label With {.AutoSize = True, .Margin = New Padding(10, 8, 4, 0),
           .Font = New Font("Tahoma", 8.5F)}

        ' The handlers match EventHandler exactly; the three filter handlers below rely on VB
        ' relaxed delegate conversion because ApplyRowView takes no parameters.
        AddHandler btnAumetSend.Click, AddressOf SendToAumetNative
        AddHandler btnAumetOpenWeb.Click, AddressOf OpenAumetWeb
        AddHandler btnAumetConfirm.Click, AddressOf ConfirmAumetCart
        AddHandler btnAumetHistory.Click, AddressOf OpenAumetOrderHistory

        ' Both check states start from screenSettings, defaulting to checked for colouring and
        ' unchecked for the minimum filter.
        chkColorOrdered = New CheckBox() With {
            .Text = "تلوين الأصناف اللي اتطلبت:", .AutoSize = True, .Checked = screenSettings.GetBool("ColorOrdered", True),
            .Font = New Font("Tahoma", 8.5F, FontStyle.Bold), .Margin = New Padding(18, 7, 2, 0)}
        chkMinQty = New CheckBox() With {
            .Text = "عرض الأصناف اللي المطلوب منها ≥", .AutoSize = True, .Checked = screenSettings.GetBool("MinQtyFilter", False),
            .Font = New Font("Tahoma", 8.5F, FontStyle.Bold), .Margin = New Padding(18, 7, 2, 0)}
        ' The stored MinQty is clamped into 0..100000 first, because assigning a NumericUpDown
        ' Value outside Minimum/Maximum throws; a stored 250000 becomes 100000.
        nudMinQty = New NumericUpDown() With {
            .Minimum = 0, .Maximum = 100000, .DecimalPlaces = 2, .Increment = 1, .Width = 62,
            .Margin = New Padding(2, 5, 4, 0),
            .Value = Math.Max(CDec(0), Math.Min(CDec(100000), screenSettings.GetDecimal("MinQty", 1D)))}
        ' Any of the three filter controls re-runs the full colour and visibility pass.
        AddHandler chkColorOrdered.CheckedChanged, AddressOf ApplyRowView
        AddHandler chkMinQty.CheckedChanged, AddressOf ApplyRowView
        AddHandler nudMinQty.ValueChanged, AddressOf ApplyRowView
        ' The AddRange order is the left-to-right order of the flow; the legend swatches use
        ' OrderRowColor, so they match the cell colours exactly.
        aumetBar.Controls.AddRange({laLabel, btnAumetSend, btnAumetConfirm, btnAumetHistory, btnAumetOpenWeb, lblAumetStatus,
            chkColorOrdered, NewLegend("اتطلب ولسه ما وصلش", "pending"), NewLegend("وصل جزئي / ناقص", "partial"),
            NewLegend("وصل", "arrived"), NewLegend("مش متاح عند المورد", "unavailable"),
            chkMinQty, nudMinQty, lblAumetSummary})
        ' The bar is added to the grid's parent container, not to the form directly.
        dgvReorder.Parent.Controls.Add(aumetBar)
    End Sub

    ''' <summary>
    ''' Builds a bordered swatch label whose back colour comes from OrderRowColor for the given
    ''' state key.
    ''' </summary>
    Private Function NewLegend(caption As String, state As String) As Label
        Return New Label With {.Text = caption, .AutoSize = True, .BackColor = OrderRowColor(state),
            .BorderStyle = BorderStyle.FixedSingle, .Padding = New Padding(3, 1, 3, 1), .Margin = New Padding(2, 7, 2, 0),
            .Font = New Font("Tahoma", 8.0F)}
    End Function

    ''' <summary>
    ''' Flat white-on-colour button with a fixed height of 28, shared by all four bar buttons.
    ''' </summary>
    Private Function NewBarButton(caption As String, width As Integer, back As Color) As Button
        Return New Button With {.Text = caption, .Width = width, .Height = 28, .FlatStyle = FlatStyle.Flat,
            .BackColor = back, .ForeColor = Color.White, .Font = New Font("Tahoma", 8.5F, FontStyle.Bold),
            .Margin = New Padding(3, 1, 3, 0)}
    End Function

    ' Open + follow the desktop's own online orders.
    Private Sub OpenAumetOrderHistory(sender As Object, e As EventArgs)
        Try
            ' The history window is modeless and owned by this form; closing it runs
            ' RefreshVisibleGridState so the grid picks up anything changed there.
            Dim win As New frmPurchaseOrderHistory("أوميت (الأداة)")
            AddHandler win.FormClosed, AddressOf RefreshVisibleGridState
            win.Show(Me)
        Catch ex As Exception
            ' Failures while opening are shown to the user instead of propagating out of the click
            ' handler.
            MessageBox.Show(ex.Message, "طلبات الشراء", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' Readiness + tool connection → status line.
    Private Sub UpdateAumetStatus()
        ' Guards calls made before AddAumetBar created the label and calls made after disposal,
        ' since the timer and session events can fire at either time.
        If lblAumetStatus Is Nothing OrElse IsDisposed Then Return
        If InvokeRequired Then
            ' BeginInvoke posts the call to the UI thread without blocking the caller.
            BeginInvoke(CType(AddressOf UpdateAumetStatus, MethodInvoker))
            Return
        End If
        ' Readiness reads AppData — recompute it only when cleared or every 15 ticks.
        If aumetReadiness = "" OrElse aumetTimerTicks Mod 15 = 0 Then aumetReadiness = ComputeAumetReadiness()
        ' Known keys map to a text and colour; "ready" and any unexpected value fall through to
        ' the green ready text.
        Select Case aumetReadiness
            Case "no_login"
                lblAumetStatus.Text = "● اكتب موبايل وباسورد أوميت في إعدادات أوميت"
                lblAumetStatus.ForeColor = Color.Firebrick
            Case "no_session"
                lblAumetStatus.Text = "● محتاج تعريف الصيدلية: دوس ""فتح أوميت"" ثم ""تعرّف على صيدليتي"""
                lblAumetStatus.ForeColor = Color.DarkOrange
            Case "no_cart"
                lblAumetStatus.Text = "● الأسعار جاهزة · الكارت لسه مش متعرّف"
                lblAumetStatus.ForeColor = Color.DarkOrange
            Case Else
                lblAumetStatus.Text = "● أوميت جاهز"
                lblAumetStatus.ForeColor = Color.SeaGreen
        End Select
        ' The tool-connection suffix is checked on every call and is not cached like readiness.
        If FenvizoAumetBridge.IsToolConnected Then lblAumetStatus.Text &= " · أداة المتصفح متصلة"
    End Sub

    ''' <summary>
    ''' Checks run in order: credentials, then session price readiness, then cart id, and the first
    ''' failure is returned. For example, with mobile and password set, a ready session and CartId
    ''' 0, the result is "no_cart". Any exception is reported as "no_login".
    ''' </summary>
    Private Shared Function ComputeAumetReadiness() As String
        Try
            Dim settings = AumetOnlineOrderService.LoadSettings()
            If String.IsNullOrWhiteSpace(settings.Mobile) OrElse String.IsNullOrWhiteSpace(settings.Password) Then Return "no_login"
            Dim aumetSession = AumetWebSession.Load()
            If Not aumetSession.IsReadyForPrices Then Return "no_session"
            If aumetSession.CartId <= 0 Then Return "no_cart"
            Return "ready"
        Catch
            Return "no_login"
        End Try
    End Function

    Private Sub OnAumetSessionChanged()
        ' With the cache empty, UpdateAumetStatus recomputes on this call regardless of the tick
        ' count.
        aumetReadiness = "" ' force a fresh readiness check off the new AppData session
        UpdateAumetStatus()
    End Sub

    Private Sub OpenAumetCartPage()
        Try
            ' Uses the frmNewItemsAndPrices form instance; it is docked as a document when this
            ' form is inside a DockPanel and shown floating otherwise, then switched to its cart
            ' tab.
            Dim frm = frmNewItemsAndPrices
            If DockPanel IsNot Nothing Then
                DockingHelper.ShowDockContent(frm, DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Else
                frm.Show()
            End If
            frm.ShowAumetTab("cart")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OpenAumetWeb(sender As Object, e As EventArgs)
        Try
            Dim frm = frmNewItemsAndPrices
            If DockPanel IsNot Nothing Then
                DockingHelper.ShowDockContent(frm, DockPanel, WeifenLuo.WinFormsUI.Docking.DockState.Document)
            Else
                frm.Show()
            End If
            ' The tab is chosen from the cached readiness, which can be up to 15 ticks old:
            ' "no_cart" opens the cart, anything else opens home.
            frm.ShowAumetTab(If(aumetReadiness = "no_cart", "cart", "home"))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "أوميت", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ' ── progress / results from the native runner ──

    Private Sub AddAumetProgressStrip()
        ' The strip stays hidden until the first progress report makes it visible.
        aumetProgressPanel = New Panel() With {.Height = 30, .Dock = DockStyle.Top, .Visible = False,
            .BackColor = Color.FromArgb(246, 248, 252), .Padding = New Padding(6, 3, 6, 3)}
        ' The label takes the remaining width; the bar, stop and close columns are fixed at 260,
        ' 80 and 34 pixels.
        Dim lay As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 4, .RowCount = 1,
            .Margin = New Padding(0)}
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 260))
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 80))
        lay.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 34))

        lblAumetProgress = New Label() With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleRight,
            .Font = New Font("Tahoma", 8.5F, FontStyle.Bold), .AutoEllipsis = True}
        aumetProgressBar = New ProgressBar() With {.Dock = DockStyle.Fill, .Margin = New Padding(4, 3, 4, 3)}
        btnAumetStop = New Button() With {.Text = "إيقاف", .Dock = DockStyle.Fill, .FlatStyle = FlatStyle.Flat,
            .BackColor = Color.Firebrick, .ForeColor = Color.White, .Margin = New Padding(2, 0, 2, 0)}
        btnAumetProgressClose = New Button() With {.Text = "×", .Dock = DockStyle.Fill, .FlatStyle = FlatStyle.Flat,
            .Margin = New Padding(2, 0, 0, 0)}
        ' Stop only asks the runner to cancel; the strip changes only when the runner reports
        ' progress again.
        AddHandler btnAumetStop.Click, Sub() AumetNativeRunner.Cancel()
        AddHandler btnAumetProgressClose.Click, Sub() HideAumetProgress()

        lay.Controls.Add(lblAumetProgress, 0, 0)
        lay.Controls.Add(aumetProgressBar, 1, 0)
        lay.Controls.Add(btnAumetStop, 2, 0)
        lay.Controls.Add(btnAumetProgressClose, 3, 0)
        aumetProgressPanel.Controls.Add(lay)
        dgvReorder.Parent.Controls.Add(aumetProgressPanel)
    End Sub

    Private Sub OnAumetProgress(progress As AumetRunProgress)
        If IsDisposed OrElse aumetProgressPanel Is Nothing Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of AumetRunProgress)(AddressOf OnAumetProgress), progress)
            Return
        End If
        aumetProgressPanel.Visible = True
        ' With a known total, Maximum is set before Value and Done is clamped into 0..Total, so
        ' Done 12 of Total 10 shows a full bar instead of throwing.
        If progress.Total > 0 Then
            aumetProgressBar.Style = ProgressBarStyle.Blocks
            aumetProgressBar.Maximum = progress.Total
            aumetProgressBar.Value = Math.Max(0, Math.Min(progress.Done, progress.Total))
            lblAumetProgress.Text = $"{progress.Stage} {progress.Done}/{progress.Total}{If(progress.Message = "", "", " · " & progress.Message)}"
        Else
            ' no total known: indeterminate while running
            aumetProgressBar.Style = If(progress.IsRunning, ProgressBarStyle.Marquee, ProgressBarStyle.Blocks)
            ' An indeterminate run that has finished drops back to an empty block bar.
            If Not progress.IsRunning Then aumetProgressBar.Value = 0
            lblAumetProgress.Text = progress.Message
        End If
        ' A successful finish always shows a full bar (1 of 1), overriding both branches above; an
        ' error leaves the bar where it stopped.
        If Not progress.IsRunning AndAlso Not progress.IsError Then
            aumetProgressBar.Style = ProgressBarStyle.Blocks : aumetProgressBar.Maximum = 1 : aumetProgressBar.Value = 1
        End If
        ' Error is red, running is blue and finished is green.
        lblAumetProgress.ForeColor = If(progress.IsError, Color.Firebrick, If(progress.IsRunning, Color.FromArgb(31, 95, 173), Color.SeaGreen))
        btnAumetStop.Visible = progress.IsRunning
        ' Send and confirm stay disabled while a run is active, so a second run cannot start over
        ' the first.
        btnAumetSend.Enabled = Not progress.IsRunning
        btnAumetConfirm.Enabled = Not progress.IsRunning
        ' An error message containing the same phrase as the open-web button caption clears the
        ' cached readiness so the status line reflects the lost session at once.
        If progress.IsError AndAlso progress.Message.Contains("فتح أوميت") Then
            aumetReadiness = "" ' force a fresh readiness check
            UpdateAumetStatus()
        End If
    End Sub

    Private Sub OnAumetResults(json As JObject)
        If IsDisposed Then Return
        If InvokeRequired Then
            BeginInvoke(New Action(Of JObject)(AddressOf OnAumetResults), json)
            Return
        End If
        ' Kept so ReapplyAumetResults can replay the last results after the grid is rebuilt.
        aumetLastResults = json
        ApplyAumetResultsCore()
    End Sub

    ' Re-apply for screen / tab switches: remembered results, edited quantities
    ' and the tracked order status.
    Private Sub ReapplyAumetResults()
        ' Every row is reset to the template height so the replay starts from uniform rows.
        Dim normalRowHeight = dgvReorder.RowTemplate.Height
        For Each itm As DataGridViewRow In dgvReorder.Rows
            itm.Height = normalRowHeight
        Next
        ' Edited quantities go back first, because the row view applied inside ApplyAumetTracking
        ' filters on the value in the cell through RequiredQtyOf.
        ReapplyEditedQty()
        ApplyAumetTracking() ' also applies the row view (color/min-qty)
        ApplyAumetResultsCore()
    End Sub

    ' ── order-state colours ──
    ' Fills the last-order column from the orders tracked over the last 45 days and colours it
    ' by the order state. The cell's tooltip shows the reference, date, quantities and distributor.

    Private Sub ApplyAumetTracking()
        ' The tracking column may not exist yet, and this also runs from the timer after the form
        ' could be disposed.
        If colAumetLastOrder Is Nothing OrElse IsDisposed Then Return
        Try
            ' Orders created since TrackingDays before today are loaded; on failure an empty
            ' dictionary replaces the old one, so every row is blanked and ApplyRowView still has
            ' a non-null map.
            aumetTracking = FenvizoAumetOrders.LatestByProduct(Date.Today.AddDays(-TrackingDays))
        Catch
            aumetTracking = New Dictionary(Of Integer, FenvizoTrackedLine)
        End Try
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            Dim cell As DataGridViewCell = row.Cells(colAumetLastOrder.Index)
            ' Val reads the product id leniently; a missing or non-numeric id becomes 0 and the
            ' row is treated as untracked.
            Dim productID = CInt(Val(Convert.ToString(row.Cells("colProductID").Value)))
            Dim line As FenvizoTrackedLine = Nothing
            ' Untracked rows are cleared explicitly so text and colour from an earlier refresh do
            ' not linger.
            If productID <= 0 OrElse Not aumetTracking.TryGetValue(productID, line) Then
                cell.Value = ""
                cell.ToolTipText = ""
                cell.Style.BackColor = Color.Empty
                Continue For
            End If
            ' Once anything has been received the cell compares received with requested; before
            ' that it compares the quantity added to the cart with requested.
            If line.ReceivedQty > 0D Then
                cell.Value = $"{line.StateText} · وصل {FenvizoAumetOrders.FormatQty(line.ReceivedQty)} من {FenvizoAumetOrders.FormatQty(line.RequestedQty)}"
            Else
                cell.Value = $"{line.StateText} · اتضاف {FenvizoAumetOrders.FormatQty(line.AddedQty)} من {FenvizoAumetOrders.FormatQty(line.RequestedQty)}"
            End If
            cell.ToolTipText = $"{line.Reference} · {line.CreatedAt:dd/MM HH:mm}{vbCrLf}المطلوب {FenvizoAumetOrders.FormatQty(line.RequestedQty)} · اتضاف للكارت {FenvizoAumetOrders.FormatQty(line.AddedQty)} · ناقص عند المورد {FenvizoAumetOrders.FormatQty(line.ShortAtSupplier)}{vbCrLf}وصل {FenvizoAumetOrders.FormatQty(line.ReceivedQty)} · المتبقي {FenvizoAumetOrders.FormatQty(line.RemainingQty)}{vbCrLf}{line.Distributor}"
            cell.Style.BackColor = OrderRowColor(line.State)
        Next
        ' Row colours depend on the tracking just loaded, so the row view is re-run here.
        ApplyRowView()
    End Sub

    ''' <summary>
    ''' Maps a tracked state key to a pastel colour; "short" and "partial" share amber, and unknown
    ''' states return Color.Empty, which leaves the default grid colour.
    ''' </summary>
    Friend Shared Function OrderRowColor(state As String) As Color
        Select Case state
            Case "pending" : Return Color.FromArgb(222, 244, 222)     ' green — requested, hasn't arrived
            Case "arrived" : Return Color.FromArgb(234, 222, 247)     ' purple — arrived in full
            Case "short", "partial" : Return Color.FromArgb(255, 241, 204) ' amber — some missing
            Case "unavailable" : Return Color.FromArgb(251, 226, 226) ' red — not available at supplier
            Case Else : Return Color.Empty
        End Select
    End Function

    ' ── color / min-qty view of the rows (re-evaluated on tracking refresh + filter change) ──
    Private Sub ApplyRowView()
        ' Skipped during a cell edit; OnReorderCellEndEdit posts this pass again once the edit has
        ' settled.
        If chkColorOrdered Is Nothing OrElse IsDisposed OrElse dgvReorder.IsCurrentCellInEditMode Then Return
        Dim byState As Boolean = chkColorOrdered.Checked
        Dim hideSmall As Boolean = chkMinQty.Checked
        Dim thresholdQty As Decimal = nudMinQty.Value
        Dim visibleCount As Integer = 0
        Dim totalCount As Integer = 0

        ' a grid won't hide the row its current cell sits on
        Dim activeEditing As DataGridViewRow = dgvReorder.CurrentRow
        ' The current cell is cleared only when its row is about to be hidden, so the selection is
        ' kept in all other cases.
        If hideSmall AndAlso activeEditing IsNot Nothing AndAlso Not activeEditing.IsNewRow AndAlso
           RequiredQtyOf(activeEditing) < thresholdQty Then dgvReorder.CurrentCell = Nothing

        For Each item As DataGridViewRow In dgvReorder.Rows
            If item.IsNewRow Then Continue For
            totalCount += 1

            ' Empty when colouring is off or the product is untracked, which resets the row to the
            ' default colour.
            Dim requestedColor As Color = Color.Empty
            If byState Then
                Dim productID = CInt(Val(Convert.ToString(item.Cells("colProductID").Value)))
                Dim line As FenvizoTrackedLine = Nothing
                If productID > 0 AndAlso aumetTracking.TryGetValue(productID, line) Then
                    requestedColor = OrderRowColor(line.State)
                End If
            End If
            ' The style is assigned only on change, so a timer refresh does not rewrite every
            ' row's style.
            If item.DefaultCellStyle.BackColor <> requestedColor Then item.DefaultCellStyle.BackColor = requestedColor

            ' Hide rows below the minimum; a hidden row is unchecked.
            Dim showRow As Boolean = Not hideSmall OrElse RequiredQtyOf(item) >= thresholdQty
            ' The check is not restored when the row shows again: with threshold 1 a row of 0.5 is
            ' hidden and unchecked, and lowering the threshold later shows it unchecked.
            If Not showRow Then item.Cells("colSelect").Value = False
            If item.Visible <> showRow Then item.Visible = showRow
            If showRow Then visibleCount += 1
        Next
        ' The count reads plain when nothing is hidden and "visible of total" otherwise.
        If visibleCount = totalCount Then
            lblCount.Text = "عدد الأصناف: " & totalCount.ToString("N0")
        Else
            lblCount.Text = $"عدد الأصناف: {visibleCount:N0} من {totalCount:N0}"
        End If
    End Sub

    ' The required quantity shown in a row (an edited value included).
    Private Function RequiredQtyOf(row As DataGridViewRow) As Decimal
        ' An empty or unparsable cell counts as 0, so with the filter on it is hidden for any
        ' threshold above zero.
        Dim qty As Decimal
        If TryParseQty(Convert.ToString(row.Cells("colRequiredQty").Value), qty) Then Return qty
        Return 0D
    End Function

    ' ── user editing of the required quantity column ──
    Private Sub EnableRequiredQtyEditing()
        ' Makes the column writable and wires the three grid events below; the reset button clears
        ' all stored manual edits through ClearEditedRequiredQuantities.
        colRequiredQty.ReadOnly = False
        colRequiredQty.ToolTipText = "تقدر تعدّل الكمية: أرقام موجبة بس، وبتتقرّب حسب اختيار التقريب تحت."
        AddHandler dgvReorder.EditingControlShowing, AddressOf OnReorderEditingControlShowing
        AddHandler dgvReorder.CellValidating, AddressOf OnReorderCellValidating
        AddHandler dgvReorder.CellEndEdit, AddressOf OnReorderCellEndEdit
        AddHandler btnReset.Click, Sub() ClearEditedRequiredQuantities()
    End Sub

    ' only plain digits (and at most one decimal point) ever reach the box while editing
    Private Sub OnReorderEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        ' The grid reuses one TextBox editing control across cells, so the key filter is removed
        ' first to avoid stacking duplicates, then attached only for the required-quantity column.
        Dim box = TryCast(e.Control, TextBox)
        If box Is Nothing Then Return
        RemoveHandler box.KeyPress, AddressOf OnRequiredQtyKeyPress
        If dgvReorder.CurrentCell IsNot Nothing AndAlso dgvReorder.CurrentCell.ColumnIndex = colRequiredQty.Index Then _
            AddHandler box.KeyPress, AddressOf OnRequiredQtyKeyPress
    End Sub

    Private Sub OnRequiredQtyKeyPress(sender As Object, e As KeyPressEventArgs)
        ' Control keys such as Backspace pass, as does any Unicode decimal digit that Char.IsDigit
        ' accepts, including Arabic-Indic digits.
        If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then Return
        Dim box = TryCast(sender, TextBox)
        ' A dot or comma is allowed only while the box holds neither, which permits a single
        ' decimal separator.
        If (e.KeyChar = "."c OrElse e.KeyChar = ","c) AndAlso
           box IsNot Nothing AndAlso box.Text.IndexOfAny(New Char() {"."c, ","c}) < 0 Then Return
        e.Handled = True
    End Sub

    ' comma decimal separator (what Arabic numpads type) is read the same as a dot
    Private Shared Function TryParseQty(text As String, ByRef qty As Decimal) As Boolean
        ' Null text is treated as empty and fails to parse.
        Dim chars = (If(text, "")).ToCharArray()
        For i = 0 To chars.Length - 1
            ' Each decimal digit is rewritten to its ASCII form by numeric value, so an
            ' Arabic-Indic digit worth 7 becomes '7'.
            If Char.IsDigit(chars(i)) Then chars(i) = ChrW(AscW("0"c) + CInt(Char.GetNumericValue(chars(i))))
        Next
        ' Commas become dots before an invariant parse, so "1,5" reads as 1.5 and "1,234" reads as
        ' 1.234, not 1234. A leading minus still parses, and callers reject negatives themselves.
        Dim normalized = New String(chars).Trim().Replace(","c, "."c)
        Return Decimal.TryParse(normalized, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, qty)
    End Function

    Private Sub OnReorderCellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
        ' Validation runs only for a real edit of the quantity column; leaving the cell outside
        ' edit mode is ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex <> colRequiredQty.Index OrElse Not dgvReorder.IsCurrentCellInEditMode Then Return
        Dim qty As Decimal
        ' Invalid or negative input sets the row error and cancels, which keeps the user in the
        ' cell.
        If Not TryParseQty(Convert.ToString(e.FormattedValue), qty) OrElse qty < 0D Then
            dgvReorder.Rows(e.RowIndex).ErrorText = "اكتب كمية صفر أو أكبر (من غير سالب)."
            e.Cancel = True
        Else
            dgvReorder.Rows(e.RowIndex).ErrorText = ""
            ' Records whether the cell value actually changed, for OnReorderCellEndEdit to read.
            requiredQtyEdited = dgvReorder.IsCurrentCellDirty
        End If
    End Sub

    Private Sub OnReorderCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex <> colRequiredQty.Index Then Return
        Dim row = dgvReorder.Rows(e.RowIndex)
        row.ErrorText = ""
        ' An unchanged cell is not rounded or stored; only the deferred row-view pass runs.
        If Not requiredQtyEdited Then
            BeginInvoke(CType(AddressOf ApplyRowView, MethodInvoker))
            Return
        End If
        requiredQtyEdited = False
        Dim qty As Decimal
        ' An unreadable or negative committed value falls back to 0.
        If Not TryParseQty(Convert.ToString(row.Cells(e.ColumnIndex).Value), qty) OrElse qty < 0D Then qty = 0D
        ' A positive value is rounded by NormalizeOnlineOrderRequiredQty; an explicit zero also
        ' unchecks the row.
        If qty > 0D Then
            ' round per the selected rounding option
            qty = NormalizeOnlineOrderRequiredQty(qty)
        Else
            row.Cells("colSelect").Value = False ' not ordered any more (explicit zero)
        End If
        Dim productID = CInt(Val(Convert.ToString(row.Cells("colProductID").Value)))
        ' Zero is stored as well, so an explicit zero survives a refresh; rows without a product
        ' id are not remembered and lose the edit on refresh.
        If productID > 0 Then editedRequiredQty(productID) = qty ' kept for re-applying after a grid refresh
        ' Writes the rounded value back into the cell and marks it as edited.
        ShowEditedQty(row, qty)
        BeginInvoke(CType(AddressOf ApplyRowView, MethodInvoker)) ' re-evaluate min-qty filter after this event settles the cell
    End Sub

    ''' <summary>Tint the edited cell so it's clear a value was changed manually.</summary>
    Private Sub ShowEditedQty(row As DataGridViewRow, qty As Decimal)
        ' Stores the value as an invariant "0.00" string, so 2.5 becomes "2.50", which TryParseQty
        ' reads back unchanged.
        Dim cell = row.Cells(colRequiredQty.Index)
        cell.Value = qty.ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        cell.Style.BackColor = Color.FromArgb(255, 250, 205)
        cell.Style.Font = New Font(dgvReorder.Font, FontStyle.Bold)
        cell.ToolTipText = "اتعدلت يدوي (بترجع للمحسوبة بعد ""إعادة تعيين"")"
    End Sub

    Private Sub ReapplyEditedQty()
        ' When no edits are stored there is nothing to restore; otherwise rows are matched to
        ' edits by product id.
        If editedRequiredQty.Count = 0 Then Return
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            Dim productID = CInt(Val(Convert.ToString(row.Cells("colProductID").Value)))
            Dim qty As Decimal
            If productID > 0 AndAlso editedRequiredQty.TryGetValue(productID, qty) Then ShowEditedQty(row, qty)
        Next
    End Sub

    ' ── status refresh; the tracking refresh runs every 30 ticks ──
    Private Sub OnAumetTimerTick(sender As Object, e As EventArgs)
        ' The status runs before the counter is incremented, so the first tick (0) recomputes
        ' readiness, and readiness is then recomputed on every multiple of 15.
        UpdateAumetStatus()
        aumetTimerTicks += 1
        ' Tracking reloads on every 30th tick, only while the form is visible and no cell is being
        ' edited; a skipped tick waits for the next multiple of 30.
        If aumetTimerTicks Mod 30 = 0 AndAlso
           Visible AndAlso Not dgvReorder.IsCurrentCellInEditMode Then
            ApplyAumetTracking()
        End If
    End Sub

End Class
