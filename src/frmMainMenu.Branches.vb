' The branches menu: stock requests and transfers between branches, issue vouchers,
' cash transfers, the branches' documents and balances, reconciling with the head office and the
' sync history. The catalogue names none of these screens, so each item takes the key EmployeeHelper
' derives from its name. The branch setup opens from the warehouses screen. The main menu's branch
' sync timer runs RunBranchSyncCycle.
Partial Public Class frmMainMenu
    Friend WithEvents BranchesToolStripMenuItemGroup As New ToolStripMenuItem("الفروع") With {.Name = "BranchesToolStripMenuItemGroup"}
    Friend WithEvents BranchStockRequestMenuItem As New ToolStripMenuItem("طلبات الأصناف بين الفروع") With {.Name = "BranchStockRequestMenuItem"}
    Friend WithEvents BranchStockTransferMenuItem As New ToolStripMenuItem("تحويل الأصناف بين الفروع") With {.Name = "BranchStockTransferMenuItem"}
    Friend WithEvents StockTransferRequestMenuItem As New ToolStripMenuItem("طلب تحويل أصناف") With {.Name = "StockTransferRequestMenuItem"}
    Friend WithEvents StockIssueReceiveMenuItem As New ToolStripMenuItem("استلام إذن صرف") With {.Name = "StockIssueReceiveMenuItem"}
    Friend WithEvents BranchCashTransferMenuItem As New ToolStripMenuItem("تحويل النقدية بين الفروع") With {.Name = "BranchCashTransferMenuItem"}
    Friend WithEvents BranchDocumentsMenuItem As New ToolStripMenuItem("حركة الفروع") With {.Name = "BranchDocumentsMenuItem"}
    Friend WithEvents BranchFinanceBalancesMenuItem As New ToolStripMenuItem("أرصدة خزن الفروع") With {.Name = "BranchFinanceBalancesMenuItem"}
    Friend WithEvents PartyBranchBalancesMenuItem As New ToolStripMenuItem("أرصدة العملاء والموردين في كل الأماكن") With {.Name = "PartyBranchBalancesMenuItem"}
    Friend WithEvents BranchReconcileMenuItem As New ToolStripMenuItem("مطابقة الفرع مع الإدارة") With {.Name = "BranchReconcileMenuItem"}
    Friend WithEvents SyncHistoryMenuItem As New ToolStripMenuItem("سجل المزامنة بين الفروع") With {.Name = "SyncHistoryMenuItem"}

    Private Sub frmMainMenu_BranchesLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        BranchesToolStripMenuItemGroup.DropDownItems.AddRange(New ToolStripItem() {BranchStockRequestMenuItem, BranchStockTransferMenuItem, StockTransferRequestMenuItem, StockIssueReceiveMenuItem, BranchCashTransferMenuItem, BranchDocumentsMenuItem, BranchFinanceBalancesMenuItem, PartyBranchBalancesMenuItem, BranchReconcileMenuItem, SyncHistoryMenuItem})
        MenuStrip1.Items.Insert(MenuStrip1.Items.IndexOf(StockToolStripMenuItemGroup) + 1, BranchesToolStripMenuItemGroup)
    End Sub

    ''' <summary>
    ''' One pass of the synchronisation between branches: the head office stages changed master data
    ''' for its branches, a branch stages its changed stock, cash and customer/supplier balances for
    ''' the head office, then the dispatcher pushes the outbox into the other servers' inboxes and
    ''' applies this inbox, a branch backs up to the head office share and old sync rows are purged.
    ''' Each helper decides from its own settings whether it acts here; one step's failure is logged
    ''' and the next still runs. A database with no branch set up does nothing.
    ''' </summary>
    Friend Shared Sub RunBranchSyncCycle(connectionString As String)
        If Not BranchSyncHelper.HasConfiguredBranchSyncWarehouse(connectionString) Then Return
        For Each syncStep As Action In New Action() {
                Sub() MasterDataPumpHelper.QueueChangedMasterData(connectionString),
                Sub() BranchProductBalanceHelper.QueueChangedBranchBalances(connectionString),
                Sub() BranchFinanceSyncHelper.QueueChangedBranchFinanceBalances(connectionString),
                Sub() BranchPartyBalanceHelper.QueueChangedBranchPartyBalances(connectionString),
                Sub() BranchSyncDispatcherHelper.ProcessPendingBranchSync(connectionString),
                Sub() BranchBackupHelper.RunBranchBackupCycle(connectionString),
                Sub() BranchReconcileHelper.PurgeOldSyncRows(connectionString)}
            Try
                syncStep()
            Catch ex As Exception
                OpenPerfTrace.LogLine("Background", "branch sync: " & ex.Message)
            End Try
        Next
    End Sub

    Private Sub BranchStockRequestMenuItem_Click(sender As Object, e As EventArgs) Handles BranchStockRequestMenuItem.Click
        If Not HasScreenPermission("menubranchstockrequestmenuitem", BranchStockRequestMenuItem.Text) Then Return
        ShowScreen(New frmBranchStockRequest() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub BranchStockTransferMenuItem_Click(sender As Object, e As EventArgs) Handles BranchStockTransferMenuItem.Click
        If Not HasScreenPermission("menubranchstocktransfermenuitem", BranchStockTransferMenuItem.Text) Then Return
        ShowScreen(New frmBranchStockTransfer() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub StockTransferRequestMenuItem_Click(sender As Object, e As EventArgs) Handles StockTransferRequestMenuItem.Click
        If Not HasScreenPermission("menustocktransferrequestmenuitem", StockTransferRequestMenuItem.Text) Then Return
        ShowScreen(New frmStockTransferRequest() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub StockIssueReceiveMenuItem_Click(sender As Object, e As EventArgs) Handles StockIssueReceiveMenuItem.Click
        If Not HasScreenPermission("menustockissuereceivemenuitem", StockIssueReceiveMenuItem.Text) Then Return
        ShowScreen(New frmStockIssueReceive() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub BranchCashTransferMenuItem_Click(sender As Object, e As EventArgs) Handles BranchCashTransferMenuItem.Click
        If Not HasScreenPermission("menubranchcashtransfermenuitem", BranchCashTransferMenuItem.Text) Then Return
        ShowScreen(New frmBranchCashTransfer() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub BranchDocumentsMenuItem_Click(sender As Object, e As EventArgs) Handles BranchDocumentsMenuItem.Click
        If Not HasScreenPermission("menubranchdocumentsmenuitem", BranchDocumentsMenuItem.Text) Then Return
        ShowScreen(New frmBranchDocuments())
    End Sub

    Private Sub BranchFinanceBalancesMenuItem_Click(sender As Object, e As EventArgs) Handles BranchFinanceBalancesMenuItem.Click
        If Not HasScreenPermission("menubranchfinancebalancesmenuitem", BranchFinanceBalancesMenuItem.Text) Then Return
        ShowScreen(New frmBranchFinanceBalances())
    End Sub

    Private Sub PartyBranchBalancesMenuItem_Click(sender As Object, e As EventArgs) Handles PartyBranchBalancesMenuItem.Click
        If Not HasScreenPermission("menupartybranchbalancesmenuitem", PartyBranchBalancesMenuItem.Text) Then Return
        ShowScreen(New frmPartyBranchBalances())
    End Sub

    Private Sub BranchReconcileMenuItem_Click(sender As Object, e As EventArgs) Handles BranchReconcileMenuItem.Click
        If Not HasScreenPermission("menubranchreconcilemenuitem", BranchReconcileMenuItem.Text) Then Return
        ShowScreen(New frmBranchReconcile())
    End Sub

    Private Sub SyncHistoryMenuItem_Click(sender As Object, e As EventArgs) Handles SyncHistoryMenuItem.Click
        If Not HasScreenPermission("menusynchistorymenuitem", SyncHistoryMenuItem.Text) Then Return
        ShowScreen(New frmSyncHistory())
    End Sub
End Class
