' The accounting screens of the main menu: the chart of accounts and journals (general daybook
' item) and the accounting reports (trial balance, general ledger, profit and loss), each behind its
' catalogue key. Automatic posting runs beside the main menu's other background work, once a minute,
' the interval after which the posting worker looks at a document again.
Partial Public Class frmMainMenu

    Private WithEvents ProfitAndLossToolStripMenuItem As New ToolStripMenuItem("الأرباح والخسائر") With {.Name = "ProfitAndLossToolStripMenuItem"}
    ''' <summary>
    ''' 60000 ms gives one pass a minute. It is a Windows Forms timer, so Tick runs on the UI
    ''' thread.
    ''' </summary>
    Private ReadOnly _accountingTimer As New Timer With {.Interval = 60000}
    Private _accountingRunning As Boolean

    Private Sub frmMainMenu_AccountingLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Placed right after the general ledger item; if IndexOf returned -1, the item would go
        ' first.
        AccountsToolStripMenuItemGroup.DropDownItems.Insert(AccountsToolStripMenuItemGroup.DropDownItems.IndexOf(GeneralLedgerToolStripMenuItem) + 1, ProfitAndLossToolStripMenuItem)
        ' The login fills lblUser before Show, so it already holds the user id when Load runs.
        AccountingJournalHelper.AccountingSessionUser = lblUser.Text.Trim()
        AddHandler _accountingTimer.Tick, AddressOf AccountingTimer_Tick
        _accountingTimer.Start()
    End Sub

    Private Async Sub AccountingTimer_Tick(sender As Object, e As EventArgs)
        ' Skips a tick while the previous pass is still running, so passes never overlap. The
        ' check and the set both happen on the UI thread.
        If _accountingRunning Then Return
        _accountingRunning = True
        ' Read on the UI thread and captured, so the background pass uses the connection that is
        ' current at this tick.
        Dim connectionString As String = cs
        Try
            Await Task.Run(Sub() AccountingOperationalPostingHelper.RunAutomaticAccounting(connectionString))
        Catch ex As Exception
            ' A failed pass is only logged; the next tick tries again.
            OpenPerfTrace.LogLine("Background", "automatic accounting: " & ex.Message)
        Finally
            _accountingRunning = False
        End Try
    End Sub

    Private Sub frmMainMenu_AccountingClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stops the ticks once the menu is closed.
        _accountingTimer.Stop()
    End Sub

    Private Sub OpenAccountingReports(tab As Integer)
        Dim reports As New frmAccountingReports(cs)
        reports.SelectReportTab(tab)
        ShowScreen(reports)
    End Sub

    Private Sub TrialBalanceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TrialBalanceToolStripMenuItem.Click
        If Not HasScreenPermission("trial_balance", TrialBalanceToolStripMenuItem.Text) Then Return
        ' The report kind's value is passed as the tab index. The ledger instead uses the index
        ' that frmAccountingReports exposes.
        OpenAccountingReports(JournalReportKind.TrialBalance)
    End Sub

    Private Sub GeneralLedgerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GeneralLedgerToolStripMenuItem.Click
        If Not HasScreenPermission("general_ledger", GeneralLedgerToolStripMenuItem.Text) Then Return
        OpenAccountingReports(frmAccountingReports.LedgerTabIndex)
    End Sub

    Private Sub ProfitAndLossToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProfitAndLossToolStripMenuItem.Click
        If Not HasScreenPermission("profit_loss", ProfitAndLossToolStripMenuItem.Text) Then Return
        OpenAccountingReports(JournalReportKind.IncomeStatement)
    End Sub

    Private Sub GeneralDaybookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GeneralDaybookToolStripMenuItem.Click
        If Not HasScreenPermission("general_daybook", GeneralDaybookToolStripMenuItem.Text) Then Return
        ShowScreen(New frmAccountingJournal(cs, lblUser.Text.Trim()))
    End Sub
End Class
