' The sales menu's suspended invoices and sale-without-stock settlement, each behind its catalogue
' key. The delivery fleet (whose button on the suspended invoices stays hidden) and the offers
' screen, which nothing else opens and the catalogue does not name, sit in the same menu and take
' the key of the screen they belong to: the suspended invoices and the product cards.
Partial Public Class frmMainMenu
    Friend WithEvents FleetManagementToolStripMenuItem As New ToolStripMenuItem("شاشة الفليت") With {.Name = "FleetManagementToolStripMenuItem"}
    Friend WithEvents PromotionsToolStripMenuItem As New ToolStripMenuItem("إدارة العروض والربحية") With {.Name = "PromotionsToolStripMenuItem"}

    Private Sub frmMainMenu_SalesLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim items = SalesToolStripMenuItemGroup.DropDownItems
        items.Insert(items.IndexOf(فواتيربيعمعلقةToolStripMenuItem) + 1, FleetManagementToolStripMenuItem)
        items.Insert(items.IndexOf(SaleWithoutStockSettlementToolStripMenuItem) + 1, PromotionsToolStripMenuItem)
    End Sub

    Private Sub فواتيربيعمعلقةToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles فواتيربيعمعلقةToolStripMenuItem.Click
        If Not HasScreenPermission("suspended_sales", فواتيربيعمعلقةToolStripMenuItem.Text) Then Return
        ShowScreen(If(Application.OpenForms.OfType(Of frmSuspendedSalesInvoices)().FirstOrDefault(Function(f) Not f.IsDisposed), New frmSuspendedSalesInvoices()))
    End Sub

    Private Sub FleetManagementToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FleetManagementToolStripMenuItem.Click
        If Not HasScreenPermission("suspended_sales", FleetManagementToolStripMenuItem.Text) Then Return
        OpenFleetManagementScreen()
    End Sub

    Private Sub SaleWithoutStockSettlementToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaleWithoutStockSettlementToolStripMenuItem.Click
        If Not HasScreenPermission("sale_without_stock_settlement", SaleWithoutStockSettlementToolStripMenuItem.Text) Then Return
        ShowScreen(New frmSaleWithoutStockSettlement() With {.CurrentUserId = lblUser.Text.Trim()})
    End Sub

    Private Sub PromotionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PromotionsToolStripMenuItem.Click
        If Not HasScreenPermission("product_master", PromotionsToolStripMenuItem.Text) Then Return
        ShowScreen(New frmPromotions())
    End Sub
End Class
