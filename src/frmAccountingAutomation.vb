''' <summary>
''' A Windows form that shows and controls an automatic accounting process stored in a SQL database.
''' It reads one settings row (ID=1) and a list of per-document attempts. Its buttons switch the
''' automation flag, start a posting run, save a purchase tax treatment, or set a start date and
''' branch with carried-forward balances, and each database action ends in RefreshState, which
''' reloads the status text and grid. RefreshState disables the button panel while helper work runs
''' on a background thread. Errors from these actions appear in the status label instead of
''' propagating.
''' </summary>
Public Class frmAccountingAutomation
    Inherits Form
    ''' <summary>
    ''' db is the connection string passed to every helper call, and reviewer is the user name
    ''' recorded with saved changes.
    ''' </summary>
    Private ReadOnly db, reviewer As String
    Private ReadOnly status As New Label() With {.Dock = DockStyle.Top, .Height = 80}
    Private ReadOnly grid As New DataGridView() With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private ReadOnly actions As New FlowLayoutPanel() With {.Dock = DockStyle.Top, .Height = 155}
    Public Sub New(cs As String, user As String)
        db = cs : reviewer = user : Text = "التشغيل المحاسبي التلقائي" : Size = New Size(1150, 720) : MinimumSize = New Size(1050, 650) : RightToLeft = RightToLeft.Yes : RightToLeftLayout = True : Font = New Font("Tahoma", 10)
        Dim runButton As New Button() With {.Text = "ترحيل وتحديث", .AutoSize = True}, off As New Button() With {.Text = "إيقاف التلقائي", .AutoSize = True}, [on] As New Button() With {.Text = "تشغيل التلقائي", .AutoSize = True}, checkTransferred As New Button() With {.Text = "مراجعة الأرصدة المنقولة", .AutoSize = True}
        ' The range 1 to Int32.MaxValue means the CInt conversion in the tax handler cannot
        ' overflow.
        Dim seq As New NumericUpDown() With {.Minimum = 1, .Maximum = 2147483647, .Width = 100}
        ' The label says a zero amount means the purchase tax is treated as cost rather than
        ' deducted.
        Dim pAmount As New NumericUpDown() With {.DecimalPlaces = 2, .Maximum = 999999999, .Width = 130}, saveTax As New Button() With {.Text = "حفظ معاملة ضريبة الشراء", .AutoSize = True}
        Dim startDate As New DateTimePicker() With {.Format = DateTimePickerFormat.Short, .Width = 125}, branchName As New TextBox() With {.Text = "الفرع الرئيسي", .Width = 160, .MaxLength = 150}
        Dim initialBalance As New Button() With {.Text = "تحديد بداية بأرصدة منقولة", .AutoSize = True}
        actions.Controls.AddRange({runButton, off, [on], checkTransferred, New Label() With {.Text = "معرف الشراء", .AutoSize = True}, seq, New Label() With {.Text = "ضريبة قابلة للخصم (صفر = تكلفة)", .AutoSize = True}, pAmount, saveTax})
        actions.Controls.AddRange({New Label() With {.Text = "تاريخ البداية والفرع", .AutoSize = True}, startDate, branchName, initialBalance})
        AddHandler initialBalance.Click, Async Sub()
                                             Try
                                                 ' This handler refreshes with run=False, so saving
                                                 ' the start point does not trigger a posting run.
                                                 AccountingAutomationHelper.PrepareImportedAccountingStart(db, startDate.Value, branchName.Text, reviewer) : Await RefreshState(False)
                                             Catch ex As Exception
                                                 status.Text = ex.Message
                                             End Try
                                         End Sub
        Controls.Add(grid) : Controls.Add(actions) : Controls.Add(status)
        AddHandler Load, AddressOf LoadState
        AddHandler runButton.Click, AddressOf Run
        AddHandler off.Click, AddressOf Disable
        AddHandler [on].Click, AddressOf Enable
        AddHandler checkTransferred.Click, AddressOf OpenTransferredBalanceForm
        AddHandler saveTax.Click, Async Sub()
                                      Try
                                          ' This handler refreshes with run=True, so a posting run
                                          ' follows the saved tax treatment.
                                          AccountingAutomationHelper.SavePurchaseTaxTreatment(db, CInt(seq.Value), pAmount.Value, reviewer)
                                          Await RefreshState(True)
                                      Catch ex As Exception
                                          status.Text = ex.Message
                                      End Try
                                  End Sub
    End Sub
    Private Sub OpenTransferredBalanceForm()
        ' The dialog is modal, and Using disposes it once it closes.
        Using form As New frmAccountingClientStart(db, reviewer, 0)
            form.ShowDialog(Me)
        End Using
    End Sub
    Private Async Function SetEnabled(value As Boolean) As Task
        ' The same batch always sets the transfer worker row to disabled, whichever value is
        ' written to the automation flag.
        Try : AccountingJournalHelper.ReadAccountingTable(db, "UPDATE dbo.AccountingAutomation SET Enabled=@enabled WHERE ID=1; UPDATE dbo.AccountingTransferWorker SET Enabled=0 WHERE ID=1;", New SqlClient.SqlParameter("@enabled", value)) : Await RefreshState(False)
        Catch ex As Exception : status.Text = ex.Message
        End Try
    End Function
    Private Async Function RefreshState(run As Boolean) As Task
        ' The panel is disabled first so a second click cannot start an overlapping run while this
        ' one is awaited.
        Dim runAccounting = run : actions.Enabled = False
        Try
            ' The helper work runs off the UI thread, and the code after Await continues on the
            ' form's thread.
            Await Task.Run(Sub()
                               AccountingAutomationHelper.EnsureAccountingAutomation(db)
                               If runAccounting Then AccountingOperationalPostingHelper.RunAutomaticAccounting(db)
                           End Sub)
            ' The form may have closed during the await, so its controls are not touched after
            ' that.
            If IsDisposed Then Return
            ' This line reads Rows(0) directly, so a missing ID=1 row raises an exception that the
            ' status label then shows. In the grid, ERROR attempts sort first (CASE gives 0), then
            ' every group is ordered newest first.
            Dim t = AccountingJournalHelper.ReadAccountingTable(db, "SELECT * FROM dbo.AccountingAutomation WHERE ID=1") : status.Text = If(CBool(t.Rows(0)("Enabled")), "التلقائي يعمل. ", "التلقائي متوقف. ") & Convert.ToString(t.Rows(0)("LastResult")) & vbCrLf & "الأدوية المعفاة تختلف عن السلع الخاضعة؛ مبلغ المدخلات القابل للخصم يحدد بناءً على الفاتورة وتسجيل المنشأة." : grid.DataSource = AccountingJournalHelper.ReadAccountingTable(db, "SELECT SourceKind [المصدر],SourceID [المستند],LastAttempt [آخر فحص],State [الحالة],Message [التفاصيل] FROM dbo.AccountingAutoAttempt ORDER BY CASE State WHEN 'ERROR' THEN 0 ELSE 1 END,LastAttempt DESC")
        Catch ex As Exception
            status.Text = ex.Message
        Finally
            If Not IsDisposed Then actions.Enabled = True
        End Try
    End Function
    ''' <summary>
    ''' These Async Sub wrappers give the event and button handlers their required Sub signature.
    ''' Load shows the current state without posting.
    ''' </summary>
    Private Async Sub LoadState()
        Await RefreshState(False)
    End Sub
    Private Async Sub Run()
        Await RefreshState(True)
    End Sub
    Private Async Sub Disable()
        Await SetEnabled(False)
    End Sub
    Private Async Sub Enable()
        Await SetEnabled(True)
    End Sub
End Class
