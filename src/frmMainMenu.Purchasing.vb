' The purchasing items of the main menu: purchase invoice, suppliers, supplier payment, online
' purchase orders and the purchase discount/tax adjustment.
Partial Public Class frmMainMenu

    Private Sub PurchaseEntryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PurchaseEntryToolStripMenuItem.Click
        If Not HasScreenPermission("purchase_entry", PurchaseEntryToolStripMenuItem.Text) Then Return
        ' The purchase entry is created and shown by PurchaseEntryManager instead of ShowScreen.
        ' It gets the user id and type untrimmed, unlike the other items in this menu that pass
        ' them.
        PurchaseEntryManager.CreateAndShowPurchaseEntry(lblUser.Text, lblUserType.Text)
    End Sub

    Private Sub MmmmmToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MmmmmToolStripMenuItem.Click
        If Not HasScreenPermission("vendor_entry", MmmmmToolStripMenuItem.Text) Then Return
        Dim supplierList As New frmSupplierRecord()
        ' Emptied before the form is handed to ShowScreen, so anything the form reads from lblSet
        ' while loading sees no value.
        supplierList.lblSet.Text = ""
        ShowScreen(supplierList)
    End Sub

    Private Sub SupplierPaymentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SupplierPaymentsToolStripMenuItem.Click
        If Not HasScreenPermission("supplier_payment", SupplierPaymentsToolStripMenuItem.Text) Then Return
        ' The supplier list hands its choice to this same (default) instance.
        frmPayment.lblUser.Text = lblUser.Text.Trim()
        ' A visible default instance is only brought to the front and keeps what it holds; a
        ' hidden one goes through ShowScreen. The user label is refreshed in both cases.
        If frmPayment.Visible Then
            frmPayment.Activate()
        Else
            ShowScreen(frmPayment)
        End If
    End Sub

    Private Sub طلباتالشراءToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles طلباتالشراءToolStripMenuItem.Click
        If Not HasScreenPermission("purchase_orders", طلباتالشراءToolStripMenuItem.Text) Then Return
        ShowScreen(New frmPurchaseOrderHistory())
    End Sub

    Private Sub PurchaseInvoiceAdjustmentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PurchaseInvoiceAdjustmentToolStripMenuItem.Click
        If Not HasScreenPermission("purchase_invoice_adjustment", PurchaseInvoiceAdjustmentToolStripMenuItem.Text) Then Return
        ' The adjustment screen takes the trimmed user id and type as properties.
        ShowScreen(New frmPurchaseInvoiceAdjustment() With {.CurrentUserId = lblUser.Text.Trim(), .CurrentUserType = lblUserType.Text.Trim()})
    End Sub
End Class
