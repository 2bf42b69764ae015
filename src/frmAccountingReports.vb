''' <summary>
''' Builds a right-to-left report window that turns a tab choice, a date range and, on the ledger
''' tab, an account into a `JournalReportResult` shown in a grid and exportable to Excel. Setup,
''' chart reading and report queries run on `Task.Run`, and `SetBusy` locks the inputs meanwhile.
''' The `busy`, `chartLoaded` and `chartLoading` flags stop overlapping work. Every filter or tab
''' change goes through `ResetReport`, which drops the current report, so an export always matches
''' the filters last used to load.
''' </summary>
Public Class frmAccountingReports
    Inherits Form

    ''' <summary>
    ''' `LoadReport` passes the selected tab index on as the `JournalReportKind`, so this index
    ''' names the tab that needs an account chosen in the combo box.
    ''' </summary>
    Public Const LedgerTabIndex As Integer = 1

    Private ReadOnly db As String
    Private ReadOnly tabs As New TabControl With {
        .Dock = DockStyle.Top, .Height = 42, .RightToLeftLayout = True}
    Private ReadOnly fromDate As New DateTimePicker With {
        .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd", .Width = 140,
        .Value = New DateTime(Today.Year, Today.Month, 1)}
    Private ReadOnly toDate As New DateTimePicker With {
        .Format = DateTimePickerFormat.Custom, .CustomFormat = "yyyy/MM/dd", .Width = 140}
    Private ReadOnly account As New ComboBox With {
        .Width = 310, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly search As New Button With {
        .Text = "عرض التقرير", .Width = 115, .Height = 34,
        .BackColor = Color.DarkSlateGray, .ForeColor = Color.White}
    Private ReadOnly export As New Button With {
        .Text = "تصدير إكسيل", .Width = 115, .Height = 34,
        .BackColor = Color.ForestGreen, .ForeColor = Color.White, .Enabled = False}
    Private ReadOnly summary As New Label With {
        .Dock = DockStyle.Top, .Height = 55, .BackColor = Color.FromArgb(230, 241, 240),
        .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly notice As New Label With {
        .Dock = DockStyle.Bottom, .Height = 88, .Padding = New Padding(10),
        .BackColor = Color.WhiteSmoke}
    Private ReadOnly grid As New DataGridView With {
        .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .RowHeadersVisible = False,
        .BackgroundColor = Color.White, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect}
    ''' <summary>
    ''' Set only by `ShowReport` and cleared by `ResetReport`; `SaveExcel` does nothing while it is
    ''' `Nothing`.
    ''' </summary>
    Private report As JournalReportResult
    Private busy As Boolean
    Private chartLoaded As Boolean
    Private chartLoading As Boolean

    Public Sub New(connectionString As String)
        db = connectionString
        Text = "التقارير المالية — شجرة الحسابات"
        Size = New Size(1220, 760)
        MinimumSize = New Size(1040, 640)
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)

        Dim title As New Label With {
            .Text = Text, .Dock = DockStyle.Top, .Height = 60, .BackColor = Color.DarkSlateGray,
            .ForeColor = Color.White, .Font = New Font("Tahoma", 16, FontStyle.Bold),
            .TextAlign = ContentAlignment.MiddleCenter}
        For Each tabName In {"ميزان المراجعة", "أستاذ الحساب", "قائمة الدخل",
                             "المركز المالي", "اليومية", "النقدية والبنوك",
                             "حقوق الملكية", "حالة الترحيل"}
            tabs.TabPages.Add(tabName)
        Next
        Dim filter As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 100,
            .Padding = New Padding(10), .WrapContents = True}
        filter.Controls.Add(New Label With {.Text = "من", .AutoSize = True, .Padding = New Padding(0, 7, 0, 0)})
        filter.Controls.Add(fromDate)
        filter.Controls.Add(New Label With {.Text = "إلى / في", .AutoSize = True, .Padding = New Padding(0, 7, 0, 0)})
        filter.Controls.Add(toDate)
        filter.Controls.Add(account)
        filter.Controls.Add(search)
        filter.Controls.Add(export)
        ' WinForms docks controls from the last added to the first, so `title` and `notice` take
        ' the outer edges, then `tabs`, `filter` and `summary` stack downward, and `grid` fills
        ' the space left.
        Controls.Add(grid)
        Controls.Add(summary)
        Controls.Add(filter)
        Controls.Add(tabs)
        Controls.Add(title)
        Controls.Add(notice)
        grid.EnableHeadersVisualStyles = False
        grid.ColumnHeadersDefaultCellStyle.BackColor = Color.DarkSlateGray
        grid.ColumnHeadersDefaultCellStyle.ForeColor = Color.White
        grid.ColumnHeadersHeight = 40
        grid.RowTemplate.Height = 32
        grid.AlternatingRowsDefaultCellStyle.BackColor = Color.FromArgb(241, 247, 246)
        AddHandler search.Click, AddressOf LoadReport
        AddHandler export.Click, AddressOf SaveExcel
        AddHandler tabs.SelectedIndexChanged, Sub()
                                                  ResetReport()
                                                  ' The chart needs a window handle for its async UI
                                                  ' updates, so before the form is shown this is
                                                  ' skipped and `OnLoad` picks up the ledger tab
                                                  ' instead.
                                                  If tabs.SelectedIndex = LedgerTabIndex AndAlso IsHandleCreated Then LoadChartIfNeeded()
                                              End Sub
        AddHandler fromDate.ValueChanged, Sub() ResetReport()
        AddHandler toDate.ValueChanged, Sub() ResetReport()
        AddHandler account.SelectedIndexChanged, Sub() ResetReport()
        ' Any `Decimal` cell below zero is drawn in red, whatever its column.
        AddHandler grid.CellFormatting, Sub(sender, e)
                                            If TypeOf e.Value Is Decimal AndAlso CDec(e.Value) < 0 Then e.CellStyle.ForeColor = Color.Firebrick
                                        End Sub
        AcceptButton = search
        ' Sets the initial summary and notice texts and hides the account box unless the ledger
        ' tab starts selected.
        ResetReport()
    End Sub

    Public Sub SelectReportTab(index As Integer)
        ' Out-of-range indexes are ignored rather than thrown; the tab change then runs the same
        ' handler as a user click.
        If index >= 0 AndAlso index < tabs.TabPages.Count Then tabs.SelectedIndex = index
    End Sub

    Private Sub ResetReport()
        report = Nothing
        export.Enabled = False
        grid.DataSource = Nothing
        summary.Text = "اختر الفترة ثم عرض التقرير. المركز المالي يستخدم تاريخ «في» فقط."
        notice.Text = "مصدر التقارير هو القيود المحاسبية الجديدة. لا تشمل تلقائيًا الدفاتر القديمة أو الفواتير غير المرحلة."
        ' The fourth tab (index 3) is built from the end date alone, so the start picker stays
        ' disabled there, and also while work is running.
        fromDate.Enabled = Not busy AndAlso tabs.SelectedIndex <> 3
        ' Hidden rather than disabled, so the account filter takes no space on tabs that ignore
        ' it.
        account.Visible = tabs.SelectedIndex = LedgerTabIndex
    End Sub

    Private Sub SetBusy(value As Boolean)
        busy = value
        ' `export` is left alone here because `ResetReport` has already disabled it before any
        ' busy period begins.
        UseWaitCursor = value
        tabs.Enabled = Not value
        search.Enabled = Not value
        fromDate.Enabled = Not value AndAlso tabs.SelectedIndex <> 3
        toDate.Enabled = Not value
        account.Enabled = Not value
    End Sub

    Private Sub ShowReport(loaded As JournalReportResult)
        report = loaded
        grid.DataSource = report.Rows
        ' Sorting is turned off so rows keep the order the report returned, and the last-row
        ' highlight below stays on the row the report put last.
        For Each c As DataGridViewColumn In grid.Columns
            c.SortMode = DataGridViewColumnSortMode.NotSortable
            c.MinimumWidth = 100
            If c.ValueType Is GetType(Decimal) Then c.DefaultCellStyle.Format = "N2"
            If c.ValueType Is GetType(Date) Then c.DefaultCellStyle.Format = "yyyy/MM/dd"
            If c.Name = "الحساب" OrElse c.Name = "البيان" Then c.MinimumWidth = 240
        Next
        ' Highlights whichever row is last, with no check of its content.
        If grid.Rows.Count > 0 Then
            grid.Rows(grid.Rows.Count - 1).DefaultCellStyle.BackColor = Color.FromArgb(215, 235, 230)
        End If
        summary.Text = report.Summary
        notice.Text = report.Title & " — " & report.Period & vbCrLf & report.Notice
        export.Enabled = True
    End Sub

    Private Sub SaveExcel(sender As Object, e As EventArgs)
        If report Is Nothing Then Return
        Using d As New SaveFileDialog With {
            .Filter = "Excel Workbook (*.xlsx)|*.xlsx", .DefaultExt = "xlsx",
            .FileName = "تقرير مالي " & toDate.Value.ToString("yyyy-MM-dd") & ".xlsx"}
            If d.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                ' Any failure while writing is shown as a message and leaves the loaded report in
                ' place for another try.
                AccountingReportsHelper.ExportJournalReport(report, d.FileName)
                MessageBox.Show("تم تصدير التقرير.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Protected Overrides Async Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SetBusy(True)
        Try
            Using trace = OpenPerfTrace.StepTimer("AccountingReports", "open: setup")
                ' Setup runs once per opening, off the UI thread; the inputs stay locked until it
                ' ends, whether it succeeds or fails.
                Await Task.Run(Sub() AccountingAutomationHelper.EnsureAccountingSetup(db))
            End Using
            ' The window may be closed during the await, and touching its controls after that
            ' would fail.
            If IsDisposed Then Return
            ResetReport()
        Catch ex As Exception
            If Not IsDisposed Then notice.Text = "تعذر قراءة الشجرة. افتح شاشة شجرة الحسابات أولاً. " & ex.Message
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
        ' This runs after `SetBusy(False)`, because `LoadChartIfNeeded` returns at once while
        ' `busy` is set.
        If Not IsDisposed AndAlso tabs.SelectedIndex = LedgerTabIndex Then LoadChartIfNeeded()
    End Sub

    Private Async Sub LoadChartIfNeeded()
        ' A failed load leaves `chartLoaded` false, so selecting the ledger tab again retries it.
        If chartLoaded OrElse chartLoading OrElse busy OrElse IsDisposed Then Return
        chartLoading = True
        SetBusy(True)
        notice.Text = "جارٍ قراءة الحسابات…"
        Dim chart As DataTable
        Try
            Using trace = OpenPerfTrace.StepTimer("AccountingReports", "ledger tab: chart")
                chart = Await Task.Run(Function()
                                           ' The setup is repeated here so that the chart can be
                                           ' read even if the setup in `OnLoad` failed.
                                           AccountingAutomationHelper.EnsureAccountingSetup(db)
                                           Return AccountingJournalHelper.ReadChart(db)
                                       End Function)
            End Using
            If IsDisposed Then Return
            account.DisplayMember = "DisplayName"
            account.ValueMember = "AccountID"
            ' `DisplayMember` and `ValueMember` are set before binding so the list never shows raw
            ' row objects, and `account.SelectedValue` yields the account ID.
            account.DataSource = chart
            chartLoaded = True
            ' Replaces the loading message in `notice` with the default texts.
            ResetReport()
        Catch ex As Exception
            If Not IsDisposed Then notice.Text = "تعذر قراءة الشجرة. افتح شاشة شجرة الحسابات أولاً. " & ex.Message
        Finally
            chartLoading = False
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

    Private Async Sub LoadReport(sender As Object, e As EventArgs)
        ' Stops a second click, or Enter through `AcceptButton`, while a load is still running.
        If busy Then Return
        ' The tab index becomes the report kind directly, so reordering the tab pages changes
        ' which report each tab requests.
        Dim kind = CType(tabs.SelectedIndex, JournalReportKind)
        Dim start As Date = fromDate.Value.Date
        Dim finish As Date = toDate.Value.Date
        ' With no chart loaded or no account selected the ID is 0; it is still sent to
        ' `AccountingReportsHelper.ReadJournalReport` for every report kind.
        Dim ledgerAccountId = If(account.SelectedValue Is Nothing, 0, CInt(account.SelectedValue))
        ' All filter values are read before the reset and the background call, so the worker
        ' thread never touches a control.
        ResetReport()
        SetBusy(True)
        notice.Text = "جارٍ إعداد التقرير…"
        Try
            Dim loaded = Await Task.Run(Function() AccountingReportsHelper.ReadJournalReport(db, kind, start, finish, ledgerAccountId))
            If IsDisposed Then Return
            ShowReport(loaded)
        Catch ex As Exception
            If Not IsDisposed Then notice.Text = "تعذر عرض التقرير: " & ex.Message
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

End Class
