' Loads the finance account list in the background, lets the user narrow it by tab, pick one
' account and a date range, then loads a statement into a grid with opening, incoming, outgoing
' and closing totals that can be exported to an Excel workbook. OnLoad fills accountRows, picks
' the starting tab from the constructor arguments and calls SelectAccounts. Search_Click fetches
' the statement off the UI thread and passes it to ShowReport, whose stored report is what
' Export_Click writes. The shared loading flag makes SelectAccounts and Search_Click return early
' while it is set, including during initial setup and while a statement is loading.
Partial Public Class frmFinanceAccountStatement

    ''' <summary>
    ''' Stays Nothing until the account load succeeds, which also keeps the search button disabled.
    ''' </summary>
    Private accountRows As DataTable
    Private report As FinanceAccountStatementResult
    Private loading As Boolean
    ''' <summary>
    ''' Zero means no account is preselected after loading.
    ''' </summary>
    Private ReadOnly initialAccountId As Integer
    Private ReadOnly initialType As Integer

    Public Sub New(Optional accountId As Integer = 0, Optional accountType As Integer = 1)
        InitializeComponent()
        initialAccountId = accountId
        initialType = accountType
    End Sub

    Private Sub SelectAccounts()
        If loading OrElse accountRows Is Nothing Then Return
        ' Maps tab 0 to AccountType 0, tab 1 to 1, and tabs 2 and 3 to 3. Tabs 2 and 3 are then
        ' narrowed by flag, so tab 2 gives "AccountType=3 AND IsInsta=True".
        Dim selectedType = If(tabs.SelectedIndex = 0, 0, If(tabs.SelectedIndex = 1, 1, 3))
        Dim rows As New DataView(accountRows) With {.RowFilter = "AccountType=" & selectedType.ToString()}
        If tabs.SelectedIndex = 2 Then rows.RowFilter &= " AND IsInsta=True"
        If tabs.SelectedIndex = 3 Then rows.RowFilter &= " AND IsWallet=True"
        ' The source is detached first and reattached last, so the new view is bound once with
        ' both members already set.
        accounts.DataSource = Nothing
        accounts.DisplayMember = "DisplayText"
        accounts.ValueMember = "AccountID"
        accounts.DataSource = rows
        ' On the Insta tab, selects the first account whose upper-cased code and name contain the
        ' Latin or an Arabic spelling. Otherwise the binding's default selection stays.
        If tabs.SelectedIndex = 2 Then
            For Each row As DataRowView In rows
                Dim text = (CStr(row("AccountCode")) & " " & CStr(row("AccountName"))).ToUpperInvariant()
                If text.Contains("INSTA") OrElse text.Contains("انستا") OrElse text.Contains("إنستا") Then accounts.SelectedValue = row("AccountID") : Exit For
            Next
        End If
        ' Any statement on screen belonged to the previous list, so it is discarded.
        ClearReport()
    End Sub

    Private Sub ClearReport()
        report = Nothing
        export.Enabled = False
        grid.DataSource = Nothing
        summary.Text = "اختر الحساب والفترة ثم اضغط عرض الكشف"
        status.Text = If(tabs.SelectedIndex >= 2, "إنستا باي والمحفظة مرتبطان بحسابات المحافظ في البرنامج. الكشف يعرض كامل حركة الحساب المختار؛ إذا استُخدم للطريقتين فالرصيد مشترك بينهما.", "الكشف للقراءة فقط ويشمل رصيد أول الفترة والحركات والرصيد المتتابع.")
    End Sub

    Private Sub ShowReport(loaded As FinanceAccountStatementResult)
        report = loaded
        ' Row 0 is treated as the opening-balance row. It is tinted below and left out of the
        ' movement count, so 11 rows report 10 movements.
        grid.DataSource = report.Rows
        For Each column As DataGridViewColumn In grid.Columns
            column.SortMode = DataGridViewColumnSortMode.NotSortable
            column.MinimumWidth = 90
            If column.ValueType Is GetType(Decimal) Then
                column.DefaultCellStyle.Format = "N2"
                column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End If
        Next
        ' These lookups use the grid's column names. A name missing from report.Rows yields
        ' Nothing, and the property access then throws.
        grid.Columns("التاريخ").DefaultCellStyle.Format = "yyyy/MM/dd HH:mm"
        grid.Columns("التاريخ").MinimumWidth = 145
        grid.Columns("البيان").MinimumWidth = 260
        grid.Columns("ملاحظات").MinimumWidth = 220
        grid.Rows(0).DefaultCellStyle.BackColor = Color.FromArgb(230, 239, 245)
        summary.Text = $"أول الفترة: {report.Opening:N2}    |    الوارد: {report.Incoming:N2}    |    المنصرف: {report.Outgoing:N2}    |    آخر الفترة: {report.Closing:N2}    |    الحركات: {report.Rows.Rows.Count - 1}"
        status.Text = report.Note & If(tabs.SelectedIndex >= 2, " يعرض كامل الحساب؛ رصيد إنستا باي والمحفظة مشترك إذا كانا يستخدمان الحساب نفسه.", "")
        export.Enabled = True
    End Sub

    Private Sub SetBusy(value As Boolean)
        ' Setting loading here also keeps SelectAccounts and Search_Click inert until the load
        ' finishes.
        loading = value : Me.UseWaitCursor = value
        search.Enabled = Not value : tabs.Enabled = Not value : accounts.Enabled = Not value : fromDate.Enabled = Not value : toDate.Enabled = Not value
    End Sub

    Private Sub FormatCell(sender As Object, e As DataGridViewCellFormattingEventArgs)
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        ' Balances below zero are shown in red, and zero or positive balances in green.
        If grid.Columns(e.ColumnIndex).Name = "الرصيد" AndAlso TypeOf e.Value Is Decimal Then
            e.CellStyle.ForeColor = If(CDec(e.Value) < 0, Color.Firebrick, Color.DarkGreen)
        End If
    End Sub

    Private Sub Export_Click(sender As Object, e As EventArgs)
        If report Is Nothing Then Return
        Using dialog As New SaveFileDialog() With {.Filter = "Excel Workbook (*.xlsx)|*.xlsx", .DefaultExt = "xlsx", .FileName = "كشف حساب " & report.DateFrom.ToString("yyyy-MM-dd") & " إلى " & report.DateTo.ToString("yyyy-MM-dd") & ".xlsx"}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            Try
                FinanceAccountStatementHelper.ExportFinanceAccountStatement(report, dialog.FileName)
                MessageBox.Show("تم تصدير كشف الحساب إلى إكسيل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show("تعذر التصدير: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub

    Protected Overrides Async Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        loading = True
        search.Enabled = False
        status.Text = "جارٍ تحميل الحسابات…"
        Try
            Dim cs = ModCS.cs
            ' The connection string is copied on the UI thread, and the background lambda uses
            ' only that local copy.
            accountRows = Await Task.Run(Function() FinanceAccountStatementHelper.LoadStatementAccounts(cs))
            ' The form may have closed during the await. Exit Try skips the UI updates, but the
            ' Finally block still runs with its own disposal check.
            If Me.IsDisposed Then Exit Try
            tabs.SelectedIndex = If(initialType = 0, 0, If(initialType = 1, 1, 3))
            Dim selected = accountRows.Select("AccountID=" & initialAccountId.ToString())
            ' Type-3 accounts open on the wallet tab unless the requested account is flagged
            ' IsInsta, in which case they open on tab 2.
            If initialType = 3 AndAlso selected.Length > 0 AndAlso CBool(selected(0)("IsInsta")) Then tabs.SelectedIndex = 2
            ' Cleared before SelectAccounts, which would otherwise return without filling the
            ' list.
            loading = False
            SelectAccounts()
            ' Type 2 maps to the wallet tab, but no account is preselected for it.
            If initialAccountId > 0 AndAlso initialType <> 2 Then accounts.SelectedValue = initialAccountId
        Catch ex As Exception
            If Not Me.IsDisposed Then status.Text = "تعذر تحميل الحسابات: " & ex.Message
        Finally
            loading = False
            If Not Me.IsDisposed Then search.Enabled = accountRows IsNot Nothing
        End Try
    End Sub

    Private Async Sub Search_Click(sender As Object, e As EventArgs)
        ' While loading, the click is ignored silently. Otherwise a missing account or a start
        ' date after the end date gets a warning.
        If loading OrElse accounts.SelectedValue Is Nothing OrElse fromDate.Value.Date > toDate.Value.Date Then
            If Not loading Then MessageBox.Show("اختر حساباً وفترة صحيحة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' Dates are reduced to whole days and read on the UI thread before the background call.
        Dim accountId = CInt(accounts.SelectedValue), fromValue = fromDate.Value.Date, toValue = toDate.Value.Date
        Dim cs = ModCS.cs
        ClearReport()
        SetBusy(True)
        status.Text = "جارٍ إعداد كشف الحساب…"
        Try
            Dim renderedReport = Await Task.Run(Function() FinanceAccountStatementHelper.LoadFinanceAccountStatement(cs, accountId, fromValue, toValue))
            If Me.IsDisposed Then Exit Try
            ShowReport(renderedReport)
        Catch ex As Exception
            If Not Me.IsDisposed Then status.Text = "تعذر إعداد الكشف: " & ex.Message
        Finally
            ' Also resets loading, re-enabling SelectAccounts and later searches.
            If Not Me.IsDisposed Then SetBusy(False)
        End Try
    End Sub
End Class
