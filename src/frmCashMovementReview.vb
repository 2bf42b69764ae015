''' <summary>
''' Shows cash shift handovers and finance movements from a chosen date range so a reviewer can mark
''' each one reviewed or flag it for clarification, and can post or settle the cash behind it.
''' Refresh loads every row for the dates into _rows. ApplyFilters then copies the rows that pass
''' the combo and text filters into a fresh table bound to dgvMovements. The selected row feeds the
''' details text, the review history tab and the linked journal tab. Tabs built in code add a
''' transit account grid with approve and return actions, shift difference settlement, and a
''' settlement log. Only the two-argument constructor sets the user; without it CanReview fails and
''' the form closes on load.
''' </summary>
Public Class frmCashMovementReview
    ''' <summary>
    ''' Stays empty when the parameterless constructor is used, and CanReview then returns False.
    ''' </summary>
    Private _currentUserId As String = ""
    Private _currentUserType As String = ""
    ''' <summary>
    ''' Holds every row from the last reload, before filtering. It is Nothing until the first
    ''' refresh, so ApplyFilters returns early until then.
    ''' </summary>
    Private _rows As DataTable
    ''' <summary>
    ''' Set during Form_Load so that setting the combo indices does not trigger Filter_Changed.
    ''' </summary>
    Private _loading As Boolean
    Private ReadOnly _journalTab As New TabPage("القيد المحاسبي")
    ''' <summary>
    ''' Filled only by LoadLinkedJournal, and cleared by ShowSelection on every selection change.
    ''' </summary>
    Private ReadOnly _journalGrid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    Public Sub New()
        InitializeComponent()
        ' Caps the height at 760 or the screen working area minus 40, whichever is smaller; a
        ' 700-pixel working area gives 660.
        Height = Math.Min(760, Screen.PrimaryScreen.WorkingArea.Height - 40)
        tabDetails.Height = 260
        lblHint.Text = "المراجعة لا تنقل النقدية. لاعتماد الاستلام أو رد المبلغ استخدم تبويب الحساب الوسيط؛ وتسوية الفروق بقيد مستقل."
        _journalTab.Controls.Add(_journalGrid)
        Dim postJournal As New Button() With {.Dock = DockStyle.Top, .Height = 34, .Text = "توليد قيد التحويل / تسليم الشيفت المحدد"}
        _journalTab.Controls.Add(postJournal)
        AddHandler postJournal.Click, AddressOf PostSelectedTransfer
        tabDetails.TabPages.Add(_journalTab)
        ' Adds the transit and settlement log tabs after the journal tab, so the tab order is the
        ' designer tabs, then journal, transit and log.
        InitializeTransitReview()
    End Sub

    ''' <summary>
    ''' The controls here live only in local variables that the lambdas capture, so they can be
    ''' reached only through these handlers.
    ''' </summary>
    Private Sub InitializeTransitReview()
        Dim transitTab As New TabPage("الحساب الوسيط وتسويات الفروق")
        Dim transitGrid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
        Dim transitActions As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 64, .RightToLeft = RightToLeft.Yes, .AutoScroll = True}
        Dim transitRefresh As New Button() With {.Text = "تحديث الوسيط", .AutoSize = True}
        Dim approveTransit As New Button() With {.Text = "اعتماد الاستلام", .AutoSize = True}
        Dim returnTransit As New Button() With {.Text = "رد المبلغ للمصدر", .AutoSize = True}
        Dim settleShiftDifference As New Button() With {.Text = "تسوية فرق الشيفت المحدد بالأعلى", .AutoSize = True}
        Dim transitNote As New TextBox() With {.Width = 420, .MaxLength = 500}
        transitActions.Controls.AddRange(New Control() {transitRefresh, approveTransit, returnTransit, settleShiftDifference, New Label() With {.Text = "سبب الاعتماد / الرد / التسوية", .AutoSize = True}, transitNote})
        transitTab.Controls.Add(transitGrid)
        transitTab.Controls.Add(transitActions)
        tabDetails.TabPages.Add(transitTab)

        ' Reloads the transit grid and relabels it. Each column lookup is by name, so a missing
        ' column throws, and the Catch shows the message.
        Dim loadTransitGrid = Sub()
                                  Try
                                      transitGrid.DataSource = CashTransitHelper.LoadCashTransit(cs)
                                      ' Hides the id and revision columns, which the lookup by
                                      ' name still requires to exist.
                                      Dim obsolete() As String = {"SourceAccountID", "DestinationAccountID", "TransitAccountID", "PolicyRevision"}
                                      For Each columnName As String In obsolete
                                          transitGrid.Columns(columnName).Visible = False
                                      Next
                                      Dim labels As New Dictionary(Of String, String) From {{"SourceKind", "نوع المصدر"}, {"SourceID", "رقم المصدر"}, {"SourceName", "من"}, {"DestinationName", "الجهة المطلوبة"}, {"Amount", "المبلغ"}, {"State", "الحالة PENDING / APPROVED / RETURNED"}, {"ResolutionNote", "سبب التسوية"}, {"ResolvedBy", "المعتمد"}, {"ResolvedAt", "وقت الاعتماد"}, {"ResolutionMovementID", "حركة الاستلام أو الرد"}}
                                      For Each item In labels
                                          transitGrid.Columns(item.Key).HeaderText = item.Value
                                      Next
                                      ' Overrides the State header that the dictionary loop above
                                      ' had just set.
                                      transitGrid.Columns("State").HeaderText = "حالة المبلغ"
                                      transitGrid.Columns("CreatedAt").HeaderText = "وقت التسليم"
                                      transitGrid.Columns("CreatedBy").HeaderText = "مسجل التسليم"
                                      ' Gives each listed column the DisplayIndex of its array
                                      ' position, 0 through 11, so SourceName shows first and
                                      ' CreatedBy last.
                                      Dim canonicalOrder As String() = {"SourceName", "DestinationName", "Amount", "State", "SourceKind", "SourceID", "ResolutionMovementID", "ResolutionNote", "ResolvedBy", "ResolvedAt", "CreatedAt", "CreatedBy"}
                                      For index As Integer = 0 To canonicalOrder.Length - 1
                                          transitGrid.Columns(canonicalOrder(index)).DisplayIndex = index
                                      Next
                                  Catch ex As Exception
                                      MessageBox.Show(ex.Message, "الحساب الوسيط")
                                  End Try
                              End Sub
        ' Changes only the displayed text; the bound value stays the raw code. A State code
        ' outside the three cases shows unchanged, and any SourceKind other than SHIFT shows as a
        ' cash transfer.
        AddHandler transitGrid.CellFormatting, Sub(sender, args)
                                                   If args.Value Is Nothing Then Return
                                                   If transitGrid.Columns(args.ColumnIndex).Name = "State" Then
                                                       Select Case Convert.ToString(args.Value)
                                                           Case "PENDING" : args.Value = "بانتظار اعتماد الاستلام"
                                                           Case "APPROVED" : args.Value = "تم الاستلام"
                                                           Case "RETURNED" : args.Value = "تم الرد للمصدر"
                                                       End Select
                                                   ElseIf transitGrid.Columns(args.ColumnIndex).Name = "SourceKind" Then
                                                       args.Value = If(Convert.ToString(args.Value) = "SHIFT", "تسليم شيفت", "تحويل نقدية")
                                                   End If
                                               End Sub
        AddHandler transitRefresh.Click, Sub() loadTransitGrid()

        ' Shared by both buttons: returned False approves receipt at the destination, and True
        ' sends the amount back to the source.
        Dim resolveTransit = Sub(returned As Boolean)
                                 Try
                                     If transitGrid.CurrentRow Is Nothing Then Throw New ApplicationException("اختر مبلغًا معلقًا من جدول الوسيط.")
                                     ' Assumes the grid is bound to a DataTable, because
                                     ' DirectCast throws if DataBoundItem is not a DataRowView.
                                     Dim source = DirectCast(transitGrid.CurrentRow.DataBoundItem, DataRowView).Row
                                     ' Declining the prompt returns before any call, so nothing is
                                     ' written.
                                     If MessageBox.Show(If(returned, "رد المبلغ إلى رصيد المصدر؟", "اعتماد وصول المبلغ إلى رصيد الجهة المستلمة؟"), "تأكيد حركة نقدية", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
                                     ' Passes the note text as entered, which may be empty, and
                                     ' gets back the id of the movement that resolved the transit
                                     ' entry.
                                     Dim movementId = CashTransitHelper.ResolveCashTransit(cs, Convert.ToString(source("SourceKind")), Convert.ToInt32(source("SourceID")), returned, _currentUserId, transitNote.Text)
                                     loadTransitGrid()
                                     ' Reloads the main list as well, because resolving a transit
                                     ' entry records a cash movement.
                                     ReloadRows()
                                     MessageBox.Show("تمت التسوية. حركة رقم " & movementId.ToString())
                                 Catch ex As Exception
                                     MessageBox.Show(ex.Message, "لم تتم التسوية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                 End Try
                             End Sub
        AddHandler approveTransit.Click, Sub() resolveTransit(False)
        AddHandler returnTransit.Click, Sub() resolveTransit(True)

        ' Reads its selection from the main movements grid through SelectedRow, not from the
        ' transit grid.
        AddHandler settleShiftDifference.Click, Sub()
                                                    Try
                                                        Dim source = SelectedRow()
                                                        If source Is Nothing OrElse Convert.ToString(source("SourceKind")) <> "SHIFT" Then Throw New ApplicationException("اختر شيفتًا به فرق من الجدول العلوي.")
                                                        Dim difference = CDec(source("Difference"))
                                                        Dim defaultEmployeeId As Integer? = Nothing
                                                        ' Only a shortage, a negative difference, asks who
                                                        ' bears it. Zero or a surplus goes straight to the
                                                        ' confirmation with defaultEmployeeId left Nothing.
                                                        If difference < 0 Then
                                                            Using pick As New Form With {.Text = "معالجة عجز الشيفت", .Size = New Size(530, 200), .StartPosition = FormStartPosition.CenterParent}
                                                                Dim chargeTo As New ComboBox() With {.Dock = DockStyle.Top, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "FullName", .ValueMember = "EmployeeID"}
                                                                Dim staff = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT EmployeeID,FullName FROM dbo.Employee WHERE ISNULL(IsDeleted,0)=0 ORDER BY FullName")
                                                                ' Inserts a row with EmployeeID 0 at the top, which
                                                                ' stands for charging the shortage to the cash
                                                                ' difference expense and not to an employee.
                                                                Dim expense = staff.NewRow() : expense("EmployeeID") = 0 : expense("FullName") = "تحميل العجز على مصروف فروق النقدية" : staff.Rows.InsertAt(expense, 0)
                                                                chargeTo.DataSource = staff
                                                                Dim confirm As New Button() With {.Text = "تأكيد جهة تحميل العجز", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
                                                                pick.Controls.Add(chargeTo)
                                                                pick.Controls.Add(confirm)
                                                                ' Closing the dialog any other way aborts the whole
                                                                ' settlement; the Return still disposes the dialog
                                                                ' through Using.
                                                                If pick.ShowDialog(Me) <> DialogResult.OK Then Return
                                                                ' Picking employee 17 sets defaultEmployeeId to 17,
                                                                ' while picking the top row (0) leaves it Nothing.
                                                                If CInt(chargeTo.SelectedValue) > 0 Then defaultEmployeeId = CInt(chargeTo.SelectedValue)
                                                            End Using
                                                        End If
                                                        If MessageBox.Show("تسجيل تسوية الفرق بقيد مستقل مع الاحتفاظ بفرق الشيفت الأصلي؟", "تأكيد التسوية", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return
                                                        ' Passes the difference with its sign, so the helper
                                                        ' receives a shortage as negative and a surplus as
                                                        ' positive.
                                                        Dim journalId = CashTransitHelper.SettleCashDifference(cs, Convert.ToInt32(source("SourceID")), defaultEmployeeId, difference, _currentUserId, transitNote.Text)
                                                        ReloadRows()
                                                        MessageBox.Show("تم تسجيل قيد التسوية رقم " & journalId.ToString())
                                                    Catch ex As Exception
                                                        MessageBox.Show(ex.Message, "تسوية فرق الشيفت", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                                    End Try
                                                End Sub
        ' The transit grid is loaded lazily, each time its tab is selected.
        AddHandler tabDetails.SelectedIndexChanged, Sub()
                                                        If tabDetails.SelectedTab Is transitTab Then loadTransitGrid()
                                                    End Sub

        Dim historyTab As New TabPage("سجل تسويات الفروق")
        Dim historyGrid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells}
        historyTab.Controls.Add(historyGrid)
        tabDetails.TabPages.Add(historyTab)
        ' A second handler on the same event, alongside History_Selected and the transit handler;
        ' each one acts only when its own tab is selected.
        AddHandler tabDetails.SelectedIndexChanged, Sub()
                                                        If tabDetails.SelectedTab IsNot historyTab Then Return
                                                        Try
                                                            ' Called before the query, which reads
                                                            ' dbo.CashDifferenceSettlement.
                                                            CashTransitHelper.EnsureCashTransitSchema(cs)
                                                            ' The LEFT JOIN keeps settlements that have no
                                                            ' employee, which show with an empty employee name;
                                                            ' the newest settlements come first.
                                                            historyGrid.DataSource = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT s.ShiftID AS [الشيفت],s.Difference AS [الفرق الأصلي],e.FullName AS [الموظف المحمل],s.JournalID AS [قيد التسوية],s.Reason AS [السبب]," & AccountingJournalHelper.DisplayEmployeeSql(cs, "CashDifferenceSettlement", "s", "ByEmployeeID", "s.CreatedBy") & " AS [المحاسب],s.CreatedAt AS [التاريخ] FROM dbo.CashDifferenceSettlement s LEFT JOIN dbo.Employee e ON e.EmployeeID=s.EmployeeID ORDER BY s.CreatedAt DESC")
                                                        Catch ex As Exception
                                                            MessageBox.Show(ex.Message, "سجل التسويات")
                                                        End Try
                                                    End Sub
    End Sub

    Public Sub New(currentUserId As String, currentUserType As String)
        ' Chains to the parameterless constructor so all tabs and handlers exist before the user
        ' fields are set.
        Me.New()
        _currentUserId = currentUserId
        _currentUserType = currentUserType
    End Sub

    Private Function CanReview() As Boolean
        ' Asks EmployeeHelper on every call instead of caching the answer, so Form_Load,
        ' SaveReview and PostSelectedTransfer each recheck access when they run.
        Return Not String.IsNullOrWhiteSpace(_currentUserId) AndAlso EmployeeHelper.GetCurrentUserAllowedScreenKeys(cs, _currentUserId, _currentUserType).Contains("cash_movement_review")
    End Function

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If Not CanReview() Then
                MessageBox.Show("ليس لديك صلاحية مراجعة الحركات النقدية.")
                ' Closes the form from inside Load when the user lacks the cash_movement_review
                ' key, and returns before any schema call.
                Close() : Return
            End If
            ' Raised before the combo indices change; it is lowered only if every setup step
            ' succeeds.
            _loading = True
            dtpFrom.Value = Date.Today
            dtpTo.Value = Date.Today
            cmbState.SelectedIndex = 0
            cmbSource.SelectedIndex = 0
            ' OrElse short-circuits, so if the finance schema check returns False the shift schema
            ' check is never made.
            If Not FinanceMovementHelper.EnsureFinanceMovementSchema(cs) OrElse Not PosShiftHelper.EnsurePosShiftSchema(cs) Then Throw New InvalidOperationException("تعذر تحميل بيانات الحركات.")
            CashMovementReviewHelper.EnsureCashMovementReviewSchema(cs)
            _loading = False
            ' No rows are loaded on open; the label asks the user to press the refresh button,
            ' whose caption is read from the button itself.
            lblSummary.Text = "اختار الفترة واضغط «" & btnRefresh.Text.Trim() & "» لعرض الحركات."
            txtDetails.Text = ""
        Catch ex As Exception
            MessageBox.Show(ex.Message, "مراجعة الحركات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Any setup failure closes the form after the warning.
            Close()
        End Try
    End Sub

    ''' <summary>
    ''' Exceptions are not caught here; Refresh_Click, resolveTransit, the settle handler,
    ''' SaveReview and PostSelectedTransfer each catch them.
    ''' </summary>
    Private Sub ReloadRows()
        ' The StepTimer scope covers only the database load, not the filtering.
        Using OpenPerfTrace.StepTimer("CashMovementReview", "search") : _rows = CashMovementReviewHelper.LoadCashMovementReviews(cs, dtpFrom.Value, dtpTo.Value) : End Using
        ApplyFilters()
    End Sub
    Private Sub Refresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        Try
            ReloadRows()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تعذر التحديث", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Private Sub Filter_Changed(sender As Object, e As EventArgs) Handles cmbState.SelectedIndexChanged, cmbSource.SelectedIndexChanged, txtSearch.TextChanged
        If Not _loading Then ApplyFilters()
    End Sub
    ''' <summary>
    ''' Rebuilds the filtered table on each call: it copies the schema of _rows with Clone, imports
    ''' each row that passes, and keeps the counters and total for those rows only.
    ''' </summary>
    Private Sub ApplyFilters()
        If _rows Is Nothing Then Return
        Dim view As DataTable = _rows.Clone()
        Dim search = txtSearch.Text.Trim()
        Dim pending = 0, approvedCount = 0
        Dim total As Decimal = 0D
        For Each row As DataRow In _rows.Rows
            Dim state = CStr(row("ReviewStatus"))
            ' Index 0 shows all rows, index 1 hides rows already reviewed, and from index 2 up a
            ' row must match the combo text exactly, so those items must be literal ReviewStatus
            ' values.
            If cmbState.SelectedIndex = 1 AndAlso state = "تمت المراجعة" Then Continue For
            If cmbState.SelectedIndex >= 2 AndAlso state <> cmbState.Text Then Continue For
            ' Source index 0 keeps both kinds; 1 keeps only SHIFT and 2 keeps only MOVEMENT.
            If cmbSource.SelectedIndex = 1 AndAlso CStr(row("SourceKind")) <> "SHIFT" Then Continue For
            If cmbSource.SelectedIndex = 2 AndAlso CStr(row("SourceKind")) <> "MOVEMENT" Then Continue For
            ' CStr throws on DBNull, so the columns read with CStr must never be null, while those
            ' read with Convert.ToString may be.
            Dim rowText = String.Join(" ", Convert.ToString(row("SourceID")), CStr(row("FromName")), CStr(row("ToName")), Convert.ToString(row("EmployeeName")), CStr(row("Reason")), CStr(row("SourceNotes")), Convert.ToString(row("ReviewNote")), Convert.ToString(row("OperationName")))
            ' Does a case-insensitive substring search over the space-joined fields; searching
            ' "ali" matches "Ali" in EmployeeName, and a match may span two adjacent fields.
            If search <> "" AndAlso rowText.IndexOf(search, StringComparison.CurrentCultureIgnoreCase) < 0 Then Continue For
            view.ImportRow(row) : total += CDec(row("Amount"))
            ' Any status other than reviewed, including the needs-clarification status, counts as
            ' pending.
            If state = "تمت المراجعة" Then approvedCount += 1 Else pending += 1
        Next
        ' Each call binds a new table, so the headers and formats below are set again every time.
        dgvMovements.DataSource = view
        If dgvMovements.Columns.Contains("AccountingStatus") Then dgvMovements.Columns("AccountingStatus").HeaderText = "حالة الترحيل المحاسبي" : dgvMovements.Columns("AccountingStatus").MinimumWidth = 220
        If dgvMovements.Columns.Contains("AccountingJournalID") Then dgvMovements.Columns("AccountingJournalID").HeaderText = "رقم القيد"
        Dim arabic As New Dictionary(Of String, String) From {{"SourceKind", "نوع الحركة"}, {"SourceID", "رقم"}, {"MovementDate", "التاريخ"}, {"OperationName", "العملية"}, {"FromName", "من"}, {"ToName", "إلى"}, {"Amount", "المبلغ"}, {"ExpectedCash", "المتوقع في الدرج"}, {"ActualCash", "الفعلي في الدرج"}, {"Difference", "الفرق"}, {"EmployeeName", "الموظف"}, {"Reason", "السبب"}, {"SourceNotes", "ملاحظات الحركة"}, {"ReviewStatus", "حالة المراجعة"}, {"ReviewNote", "ملاحظة المراجع"}, {"ReviewedBy", "المراجع"}, {"ReviewedAt", "وقت المراجعة"}}
        For Each pair In arabic
            If dgvMovements.Columns.Contains(pair.Key) Then
                dgvMovements.Columns(pair.Key).HeaderText = pair.Value
                ' The condition is True only for Amount, ExpectedCash, ActualCash and Difference.
                ' For Amount the inner And is False, so Not makes it True. For Reason the And is
                ' True, Not makes it False, and Reason is not Difference.
                If Not (pair.Key <> "Amount" AndAlso pair.Key <> "ExpectedCash" AndAlso pair.Key <> "ActualCash") OrElse pair.Key = "Difference" Then dgvMovements.Columns(pair.Key).DefaultCellStyle.Format = "N2"
            End If
        Next
        lblSummary.Text = $"الحركات: {view.Rows.Count}     |     بانتظار المراجعة: {pending}     |     تمت مراجعتها: {approvedCount}     |     إجمالي مبالغ الحركات المعروضة: {total:N2}"
        ' Rebinding can change the current row, so the details and dependent grids are refreshed
        ' here.
        ShowSelection()
    End Sub

    Private Function SelectedRow() As DataRow
        If dgvMovements.CurrentRow Is Nothing Then Return Nothing
        ' TryCast returns Nothing when the grid is not bound to a DataTable view.
        Dim view = TryCast(dgvMovements.CurrentRow.DataBoundItem, DataRowView)
        Return If(view Is Nothing, Nothing, view.Row)
    End Function
    Private Sub Movements_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles dgvMovements.CellFormatting
        ' Unlike the transit grid, this handler leaves unknown kinds untouched and sets
        ' FormattingApplied only for the two known kinds.
        If e.Value Is Nothing OrElse dgvMovements.Columns(e.ColumnIndex).Name <> "SourceKind" Then Return
        Dim kind = Convert.ToString(e.Value)
        If kind <> "SHIFT" AndAlso kind <> "MOVEMENT" Then Return
        e.Value = If(kind = "SHIFT", "تسليم شيفت", "حركة مالية")
        e.FormattingApplied = True
    End Sub
    Private Sub Selection_Changed(sender As Object, e As EventArgs) Handles dgvMovements.SelectionChanged
        ShowSelection()
    End Sub
    Private Sub ShowSelection()
        Dim row = SelectedRow()
        ' Clears the dependent panes first, so no stale note, history or journal stays on screen
        ' once the selection changes.
        txtReviewNote.Clear() : dgvHistory.DataSource = Nothing : _journalGrid.DataSource = Nothing
        ' Approve is disabled for rows already reviewed, while the note button stays available for
        ' any selected row.
        btnApprove.Enabled = row IsNot Nothing AndAlso CStr(row("ReviewStatus")) <> "تمت المراجعة"
        btnNote.Enabled = row IsNot Nothing
        If row Is Nothing Then txtDetails.Text = "لا توجد حركة محددة. اختر حركة من القائمة لعرض تفاصيلها." : Return
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine($"{row("OperationName")} رقم {row("SourceID")}  |  {row("MovementDate"):yyyy/MM/dd HH:mm}  |  المبلغ: {row("Amount"):N2}")
        sb.AppendLine("من: " & CStr(row("FromName")) & "    إلى: " & CStr(row("ToName")))
        sb.AppendLine("الموظف: " & Convert.ToString(row("EmployeeName")) & "    السبب: " & CStr(row("Reason")))
        ' Drawer figures apply only to shift rows; they show expected, actual and difference next
        ' to the amount handed over.
        If CStr(row("SourceKind")) = "SHIFT" Then sb.AppendLine($"المتوقع: {row("ExpectedCash"):N2}    الفعلي: {row("ActualCash"):N2}    الفرق: {row("Difference"):N2}    المسلّم: {row("Amount"):N2}")
        sb.AppendLine("ملاحظات الحركة: " & CStr(row("SourceNotes")))
        sb.AppendLine("المراجعة: " & CStr(row("ReviewStatus")) & "    آخر ملاحظة: " & Convert.ToString(row("ReviewNote")))
        sb.AppendLine("الترحيل المحاسبي: " & CStr(row("AccountingStatus")) & "    رقم القيد: " & Convert.ToString(row("AccountingJournalID")))
        txtDetails.Text = sb.ToString()
        ' History and journal are queried only while their tab is visible; otherwise
        ' History_Selected loads them when the tab is opened.
        If tabDetails.SelectedTab Is tabHistory Then LoadHistory()
        If tabDetails.SelectedTab Is _journalTab Then LoadLinkedJournal()
    End Sub

    Private Sub History_Selected(sender As Object, e As EventArgs) Handles tabDetails.SelectedIndexChanged
        If tabDetails.SelectedTab Is tabHistory Then LoadHistory()
        If tabDetails.SelectedTab Is _journalTab Then LoadLinkedJournal()
    End Sub

    Private Sub LoadLinkedJournal()
        _journalGrid.DataSource = Nothing
        Dim row = SelectedRow()
        ' A row with no AccountingJournalID leaves the grid empty without querying.
        If row Is Nothing OrElse IsDBNull(row("AccountingJournalID")) Then Return
        Try
            ' Returns one row per journal line in LineID order, with account code and name joined
            ' in and the journal id passed as a parameter.
            _journalGrid.DataSource = AccountingJournalHelper.ReadAccountingTable(cs, "SELECT j.JournalID AS [رقم القيد],j.EntryDate AS [التاريخ],a.Code AS [كود الحساب],a.Name AS [الحساب],l.Debit AS [مدين],l.Credit AS [دائن],l.Description AS [البيان] FROM dbo.AccountingJournal j JOIN dbo.AccountingJournalLine l ON l.JournalID=j.JournalID JOIN dbo.AccountingAccount a ON a.AccountID=l.AccountID WHERE j.JournalID=@id ORDER BY l.LineID", New SqlClient.SqlParameter("@id", CInt(row("AccountingJournalID"))))
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تعذر عرض القيد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub LoadHistory()
        Dim row = SelectedRow()
        If row Is Nothing Then Return
        ' History is keyed by the pair of source kind and source id, because ids alone may repeat
        ' across the two kinds.
        Try : dgvHistory.DataSource = CashMovementReviewHelper.LoadCashReviewHistory(cs, CStr(row("SourceKind")), CInt(row("SourceID")))
        Catch ex As Exception : MessageBox.Show(ex.Message, "تعذر تحميل سجل المراجعة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : End Try
    End Sub
    Private Sub Approve_Click(sender As Object, e As EventArgs) Handles btnApprove.Click
        SaveReview("تمت المراجعة")
    End Sub
    Private Sub Note_Click(sender As Object, e As EventArgs) Handles btnNote.Click
        SaveReview("تحتاج توضيح")
    End Sub
    ''' <summary>
    ''' Reads the row as it was at the last reload: CurrentHash and ReviewID go to the helper
    ''' together with the new state and note, and the list is reloaded after a successful save.
    ''' </summary>
    Private Sub SaveReview(state As String)
        Dim row = SelectedRow() : If row Is Nothing Then Return
        Try
            ' Rechecks access at save time, not only at load.
            If Not CanReview() Then Throw New InvalidOperationException("ليس لديك صلاحية مراجعة الحركات النقدية.")
            CashMovementReviewHelper.SaveCashMovementReview(cs, CStr(row("SourceKind")), CInt(row("SourceID")), CStr(row("CurrentHash")), CLng(row("ReviewID")), state, txtReviewNote.Text, _currentUserId, PosShiftHelper.GetUserDisplayName(cs, _currentUserId))
            ReloadRows()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "لم يتم حفظ المراجعة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Private Sub Close_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub PostSelectedTransfer()
        Try
            ' Posting needs both the review key and the finance_accounts key; the allowed keys are
            ' fetched once here and once more inside CanReview.
            If Not CanReview() OrElse Not EmployeeHelper.GetCurrentUserAllowedScreenKeys(cs, _currentUserId, _currentUserType).Contains("finance_accounts") Then Throw New ApplicationException("تحتاج صلاحية الحسابات المالية والمراجعة.")
            Dim row = SelectedRow() : If row Is Nothing Then Throw New ApplicationException("اختر حركة تحويل أو تسليم شيفت.")
            ' Runs the three schema checks in this order before posting, on every click.
            AccountingJournalHelper.EnsureJournalSchema(cs) : AccountingCutoverHelper.EnsureAccountingCutoverSchema(cs) : AccountingTransferHelper.EnsureAccountingTransferSchema(cs)
            ' The last argument tells the helper whether the selected row is a shift handover
            ' (True) or a finance movement (False); the returned journal id is then shown after
            ' the reload.
            Dim journalId = AccountingTransferHelper.PostAccountingTransfer(cs, CInt(row("SourceID")), _currentUserId, CStr(row("SourceKind")) = "SHIFT")
            ReloadRows() : MessageBox.Show("القيد المرتبط بالحركة: " & journalId.ToString())
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ترحيل التحويل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
End Class
