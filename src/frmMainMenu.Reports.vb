' The sales, purchase and stock reports joined to the reports menu. Items of the
' catalogue check its key; the reports with no catalogue item sit in the same menu and, like other
' menu items outside the catalogue, take the key EmployeeHelper derives from their names.
Partial Class frmMainMenu
    ''' <summary>
    ''' Seven report items are built in code. Each item's Name, lowercased with menu in front, is
    ''' the key its click handler checks; for example, SalesDaysReportMenuItem gives
    ''' menusalesdaysreportmenuitem.
    ''' </summary>
    Friend WithEvents SalesDaysReportMenuItem As New ToolStripMenuItem("تقرير مبيعات أيام") With {.Name = "SalesDaysReportMenuItem"}
    Friend WithEvents AbcReportMenuItem As New ToolStripMenuItem("تحليل ABC") With {.Name = "AbcReportMenuItem"}
    Friend WithEvents SalesmanSalesReportMenuItem As New ToolStripMenuItem("مبيعات المناديب") With {.Name = "SalesmanSalesReportMenuItem"}
    Friend WithEvents SalesItemAuditReportMenuItem As New ToolStripMenuItem("تقرير متابعة أصناف فواتير البيع") With {.Name = "SalesItemAuditReportMenuItem"}
    Friend WithEvents ItemPurchaseMovementReportMenuItem As New ToolStripMenuItem("حركة مشتريات أصناف في الفترة") With {.Name = "ItemPurchaseMovementReportMenuItem"}
    Friend WithEvents SupplierPurchaseTotalsReportMenuItem As New ToolStripMenuItem("إجمالي مشتريات ومرتجعات موردين") With {.Name = "SupplierPurchaseTotalsReportMenuItem"}
    Friend WithEvents OperatingExpenseReportMenuItem As New ToolStripMenuItem("تقرير مصروفات التشغيل") With {.Name = "OperatingExpenseReportMenuItem"}

    ''' <summary>
    ''' Runs on Load. Each Insert at an anchor's IndexOf places the new item directly above that
    ''' anchor, so every anchor named here must already be in the reports drop-down. IndexOf is read
    ''' again for each call, so earlier inserts do not throw off later positions.
    ''' </summary>
    Private Sub AddReportsMenuItems(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim items = ReportsToolStripMenuItemGroup.DropDownItems
        items.Insert(items.IndexOf(itemSalesReportMenuItem), SalesDaysReportMenuItem)
        items.Insert(items.IndexOf(ProductPriceChangeReportToolStripMenuItem), AbcReportMenuItem)
        items.Insert(items.IndexOf(purchaseSummaryReportMenuItem), SalesItemAuditReportMenuItem)
        ' Three inserts share the ledger as anchor, and each lands just above it. With the ledger
        ' at 10, item purchase movement goes to 10 and the ledger to 11; supplier totals go to 11
        ' and the ledger to 12; salesman sales go to 12 and the ledger to 13. This leaves the
        ' three reports in that order above the ledger.
        items.Insert(items.IndexOf(SalesmanLedgerToolStripMenuItem), ItemPurchaseMovementReportMenuItem)
        items.Insert(items.IndexOf(SalesmanLedgerToolStripMenuItem), SupplierPurchaseTotalsReportMenuItem)
        items.Insert(items.IndexOf(SalesmanLedgerToolStripMenuItem), SalesmanSalesReportMenuItem)
        items.Insert(items.IndexOf(expiryReportMenuItem), OperatingExpenseReportMenuItem)
    End Sub

    ''' <summary>
    ''' Every report handler here builds a new form per click and hands it to ShowScreen; whether an
    ''' earlier form is reused is left to ShowScreen.
    ''' </summary>
    Private Sub totalsReportMenuItem_Click(sender As Object, e As EventArgs) Handles totalsReportMenuItem.Click
        If Not HasScreenPermission("totals_report", totalsReportMenuItem.Text) Then Return
        ShowScreen(New frmTotalsReport())
    End Sub

    Private Sub SalesDaysReportMenuItem_Click(sender As Object, e As EventArgs) Handles SalesDaysReportMenuItem.Click
        ' This key must change together with the item's Name above, since it is that Name
        ' lowercased with menu in front.
        If Not HasScreenPermission("menusalesdaysreportmenuitem", SalesDaysReportMenuItem.Text) Then Return
        ShowScreen(New frmSalesDaysReport())
    End Sub

    Private Sub itemSalesReportMenuItem_Click(sender As Object, e As EventArgs) Handles itemSalesReportMenuItem.Click
        If Not HasScreenPermission("item_sales_report", itemSalesReportMenuItem.Text) Then Return
        ShowScreen(New frmItemSalesReport())
    End Sub

    Private Sub مبيعاتكلصنفToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles مبيعاتكلصنفToolStripMenuItem.Click
        If Not HasScreenPermission("product_sales_stats", مبيعاتكلصنفToolStripMenuItem.Text) Then Return
        ' The product_sales_stats key guards frmProductsLedger; access follows the key, not the
        ' form's name.
        ShowScreen(New frmProductsLedger())
    End Sub

    Private Sub AbcReportMenuItem_Click(sender As Object, e As EventArgs) Handles AbcReportMenuItem.Click
        ' Like the other items built in code above, this report has no catalogue item, so it can
        ' only be granted through the derived key.
        If Not HasScreenPermission("menuabcreportmenuitem", AbcReportMenuItem.Text) Then Return
        ShowScreen(New frmAbcReport())
    End Sub

    Private Sub ProductPriceChangeReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ProductPriceChangeReportToolStripMenuItem.Click
        ' price_change_report is the anchor for the ABC item inserted above it.
        If Not HasScreenPermission("price_change_report", ProductPriceChangeReportToolStripMenuItem.Text) Then Return
        ShowScreen(New frmProductPriceChangeReport())
    End Sub

    Private Sub SalesItemAuditReportMenuItem_Click(sender As Object, e As EventArgs) Handles SalesItemAuditReportMenuItem.Click
        If Not HasScreenPermission("menusalesitemauditreportmenuitem", SalesItemAuditReportMenuItem.Text) Then Return
        ShowScreen(New frmSalesItemAuditReport())
    End Sub

    Private Sub purchaseSummaryReportMenuItem_Click(sender As Object, e As EventArgs) Handles purchaseSummaryReportMenuItem.Click
        If Not HasScreenPermission("purchase_summary_report", purchaseSummaryReportMenuItem.Text) Then Return
        ' purchase_summary_report is the anchor for the audit item inserted above it.
        ShowScreen(New frmPurchaseSummaryReport())
    End Sub

    Private Sub purchaseDetailedReportMenuItem_Click(sender As Object, e As EventArgs) Handles purchaseDetailedReportMenuItem.Click
        If Not HasScreenPermission("purchase_detailed_report", purchaseDetailedReportMenuItem.Text) Then Return
        ShowScreen(New frmPurchaseDetailedReport())
    End Sub

    Private Sub ItemPurchaseMovementReportMenuItem_Click(sender As Object, e As EventArgs) Handles ItemPurchaseMovementReportMenuItem.Click
        ' Along with supplier totals and salesman sales, this is one of the three reports the Load
        ' handler stacks above the salesman ledger.
        If Not HasScreenPermission("menuitempurchasemovementreportmenuitem", ItemPurchaseMovementReportMenuItem.Text) Then Return
        ShowScreen(New frmItemPurchaseMovementReport())
    End Sub

    Private Sub SupplierPurchaseTotalsReportMenuItem_Click(sender As Object, e As EventArgs) Handles SupplierPurchaseTotalsReportMenuItem.Click
        If Not HasScreenPermission("menusupplierpurchasetotalsreportmenuitem", SupplierPurchaseTotalsReportMenuItem.Text) Then Return
        ShowScreen(New frmSupplierPurchaseTotalsReport())
    End Sub

    Private Sub SalesmanSalesReportMenuItem_Click(sender As Object, e As EventArgs) Handles SalesmanSalesReportMenuItem.Click
        If Not HasScreenPermission("menusalesmansalesreportmenuitem", SalesmanSalesReportMenuItem.Text) Then Return
        ShowScreen(New frmSalesmanSalesReport())
    End Sub

    Private Sub SalesmanLedgerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalesmanLedgerToolStripMenuItem.Click
        If Not HasScreenPermission("salesman_ledger", SalesmanLedgerToolStripMenuItem.Text) Then Return
        ' The salesman_ledger key opens frmSalesmanStatement, whose menu item anchors three
        ' inserted reports.
        ShowScreen(New frmSalesmanStatement())
    End Sub

    Private Sub SuspendedDeletionsReportMenuItem_Click(sender As Object, e As EventArgs) Handles SuspendedDeletionsReportMenuItem.Click
        If Not HasScreenPermission("suspended_deletions_report", SuspendedDeletionsReportMenuItem.Text) Then Return
        ' This catalogue item is not inserted on Load, so its place comes from the menu's existing
        ' layout.
        ShowScreen(New frmSuspendedSaleDeletionsReport())
    End Sub

    Private Sub OperatingExpenseReportMenuItem_Click(sender As Object, e As EventArgs) Handles OperatingExpenseReportMenuItem.Click
        ' This is the last of the seven inserted items; it sits just above the expiry report in
        ' the menu.
        If Not HasScreenPermission("menuoperatingexpensereportmenuitem", OperatingExpenseReportMenuItem.Text) Then Return
        ShowScreen(New frmOperatingExpenseReport())
    End Sub
End Class
