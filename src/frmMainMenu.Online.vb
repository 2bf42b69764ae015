' Online ordering and the drug catalogues joined to the main menu: the reorder list by
' sales, the new items and prices browser (its default instance, which the receiving and reorder
' screens also open) and the catalogue's price changes. The catalogue names none of them; like
' other menu items outside it, they take the key EmployeeHelper derives from their names. The
' other online screens open from these and from the purchase orders history.
Partial Class frmMainMenu
    Friend WithEvents SalesBasedReorderMenuItem As New ToolStripMenuItem("أصناف حد الطلب حسب البيع") With {.Name = "SalesBasedReorderMenuItem"}
    Friend WithEvents NewItemsAndPricesMenuItem As New ToolStripMenuItem("أصناف وأسعار جديدة") With {.Name = "NewItemsAndPricesMenuItem"}
    Friend WithEvents CodnaPriceChangesMenuItem As New ToolStripMenuItem("Codna Items — الأسعار الجديدة") With {.Name = "CodnaPriceChangesMenuItem"}

    Private Sub AddOnlineMenuItems(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim items = PurchasesToolStripMenuItemGroup.DropDownItems
        Dim at = items.IndexOf(طلباتالشراءToolStripMenuItem) + 1
        items.Insert(at, CodnaPriceChangesMenuItem)
        items.Insert(at, NewItemsAndPricesMenuItem)
        items.Insert(at, SalesBasedReorderMenuItem)
    End Sub

    Private Sub SalesBasedReorderMenuItem_Click(sender As Object, e As EventArgs) Handles SalesBasedReorderMenuItem.Click
        If Not HasScreenPermission("menusalesbasedreordermenuitem", SalesBasedReorderMenuItem.Text) Then Return
        ShowScreen(New frmSalesBasedReorder())
    End Sub

    Private Sub NewItemsAndPricesMenuItem_Click(sender As Object, e As EventArgs) Handles NewItemsAndPricesMenuItem.Click
        If Not HasScreenPermission("menunewitemsandpricesmenuitem", NewItemsAndPricesMenuItem.Text) Then Return
        ShowScreen(frmNewItemsAndPrices)
    End Sub

    Private Sub CodnaPriceChangesMenuItem_Click(sender As Object, e As EventArgs) Handles CodnaPriceChangesMenuItem.Click
        If Not HasScreenPermission("menucodnapricechangesmenuitem", CodnaPriceChangesMenuItem.Text) Then Return
        ShowScreen(New frmCodnaPriceChanges())
    End Sub
End Class
