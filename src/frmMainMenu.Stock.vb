' The products, stock and warehouses menu, each item behind its catalogue key. Screens with no
' catalogue item sit in the same menu and take the permission of the screen they belong to. The
' expiry ticker runs along the window when its setting is on.
Partial Public Class frmMainMenu

    ''' <summary>
    ''' The six items below exist only in code, so they are not in the designer's menu; each one has
    ''' its own Click handler and permission key further down.
    ''' </summary>
    Private WithEvents UnitMasterToolStripMenuItem As New ToolStripMenuItem("وحدات الأصناف") With {.Name = "UnitMasterToolStripMenuItem"}
    Private WithEvents ShortageNotebookToolStripMenuItem As New ToolStripMenuItem("كشكول النواقص") With {.Name = "ShortageNotebookToolStripMenuItem"}
    Private WithEvents PlaceProductBalanceToolStripMenuItem As New ToolStripMenuItem("رصيد الصنف في الأماكن") With {.Name = "PlaceProductBalanceToolStripMenuItem"}
    Private WithEvents PeriodicInventoryReportToolStripMenuItem As New ToolStripMenuItem("تقرير الجرد") With {.Name = "PeriodicInventoryReportToolStripMenuItem"}
    Private WithEvents StockTransfersReportToolStripMenuItem As New ToolStripMenuItem("تقرير التحويلات المخزنية") With {.Name = "StockTransfersReportToolStripMenuItem"}
    Private WithEvents ChangeWarehouseToolStripMenuItem As New ToolStripMenuItem("تغيير مكان العمل") With {.Name = "ChangeWarehouseToolStripMenuItem"}
    ''' <summary>
    ''' Stays Nothing until the ticker setting is first found on; after that the same control is
    ''' kept and only hidden or re-docked, never removed from Controls.
    ''' </summary>
    Private _expiryTicker As ExpiryTicker

    Private Sub frmMainMenu_StockLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' AddRange puts the six items after whatever the designer already placed in the group, in
        ' the order of this array.
        StockToolStripMenuItemGroup.DropDownItems.AddRange(New ToolStripItem() {UnitMasterToolStripMenuItem, ShortageNotebookToolStripMenuItem, PlaceProductBalanceToolStripMenuItem, PeriodicInventoryReportToolStripMenuItem, StockTransfersReportToolStripMenuItem, ChangeWarehouseToolStripMenuItem})
        ' Runs once before the subscription so the window opens matching the current settings even
        ' if SettingsChanged never fires.
        ApplyExpiryTickerSettings()
        ' SettingsChanged is reached through the type name, so it is a shared event that can
        ' outlive this form; the FormClosed handler below removes the handler for that reason.
        AddHandler ExpiryTicker.SettingsChanged, AddressOf ExpiryTicker_SettingsChanged
    End Sub

    Private Sub frmMainMenu_StockClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Without this, the shared event would keep a reference to the closed menu and keep
        ' calling ApplyExpiryTickerSettings on it.
        RemoveHandler ExpiryTicker.SettingsChanged, AddressOf ExpiryTicker_SettingsChanged
    End Sub

    Private Sub ExpiryTicker_SettingsChanged(sender As Object, e As EventArgs)
        ApplyExpiryTickerSettings()
    End Sub

    ''' <summary>Shows the ticker at the top (position 0) or bottom (1) of the window, or hides it.</summary>
    Private Sub ApplyExpiryTickerSettings()
        ' When the setting is off, a ticker that was never created stays uncreated; one that
        ' exists is only hidden, so turning the setting back on reuses it.
        If Not AppRuntimeSettings.GetExpiryTickerEnabled() Then
            If _expiryTicker IsNot Nothing Then _expiryTicker.Visible = False
            Return
        End If
        If _expiryTicker Is Nothing Then
            ' Created lazily on the first enabled call, then added to Controls once; later calls
            ' skip this block.
            _expiryTicker = New ExpiryTicker() With {.Name = "expiryTicker"}
            Controls.Add(_expiryTicker)
        End If
        ' Only the value 1 docks at the bottom; 0 and any other value fall to DockStyle.Top.
        _expiryTicker.Dock = If(AppRuntimeSettings.GetExpiryTickerPosition() = 1, DockStyle.Bottom, DockStyle.Top)
        _expiryTicker.Visible = True
        ' Called after docking and showing, on every apply, so the ticker re-reads its own
        ' settings each time SettingsChanged fires.
        _expiryTicker.ApplySettings()
    End Sub

    Private Sub ProductToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ProductToolStripMenuItem2.Click
        ' This item and the product-screen item below check different catalogue keys but open the
        ' same card through OpenProductCard.
        If Not HasScreenPermission("product_master", ProductToolStripMenuItem2.Text) Then Return
        OpenProductCard()
    End Sub

    Private Sub شاشةالأصنافToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles شاشةالأصنافToolStripMenuItem.Click
        If Not HasScreenPermission("product_screen", شاشةالأصنافToolStripMenuItem.Text) Then Return
        OpenProductCard()
    End Sub

    Private Sub OpenProductCard()
        Dim card As New frmProduct()
        ' The card receives the user labels untrimmed, unlike the stock balance screen, which gets
        ' trimmed values.
        card.lblUser.Text = lblUser.Text
        card.lblUserType.Text = lblUserType.Text
        ShowScreen(card)
    End Sub

    Private Sub حالةالمخزونToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles حالةالمخزونToolStripMenuItem.Click
        If Not HasScreenPermission("stock_balance", حالةالمخزونToolStripMenuItem.Text) Then Return
        ShowScreen(New frmCurrentStock() With {.CurrentUserId = lblUser.Text.Trim(), .CurrentUserType = lblUserType.Text.Trim()})
    End Sub

    Private Sub حركةصنفToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles حركةصنفToolStripMenuItem.Click
        If Not HasScreenPermission("item_movement", حركةصنفToolStripMenuItem.Text) Then Return
        ShowScreen(New frmItemMovement())
    End Sub

    Private Sub جردالمخزونToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles جردالمخزونToolStripMenuItem.Click
        If Not HasScreenPermission("stock_audit", جردالمخزونToolStripMenuItem.Text) Then Return
        Dim audit As New frmPeriodicInventory()
        ' The user context is set before ShowScreen, so the screen has it from the moment it
        ' appears.
        audit.SetUserContext(lblUser.Text, lblUserType.Text)
        ShowScreen(audit)
    End Sub

    Private Sub تحويلمخزنيToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles تحويلمخزنيToolStripMenuItem.Click
        If Not HasScreenPermission("warehouse_transfer", تحويلمخزنيToolStripMenuItem.Text) Then Return
        Dim transfer As New frmWarehouseTransfer()
        transfer.SetUserContext(lblUser.Text, lblUserType.Text)
        ShowScreen(transfer)
    End Sub

    Private Sub ترميزمراكزالبيعToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ترميزمراكزالبيعToolStripMenuItem1.Click
        If Not HasScreenPermission("warehouse_master", ترميزمراكزالبيعToolStripMenuItem1.Text) Then Return
        ShowScreen(New frmWarehouseMaster())
    End Sub

    Private Sub BarcodeLabelPrintingToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BarcodeLabelPrintingToolStripMenuItem.Click
        If Not HasScreenPermission("barcode_labels", BarcodeLabelPrintingToolStripMenuItem.Text) Then Return
        ShowScreen(New frmBarcodeLabelPrinting())
    End Sub

    Private Sub expiryReportMenuItem_Click(sender As Object, e As EventArgs) Handles expiryReportMenuItem.Click
        If Not HasScreenPermission("expiry_report", expiryReportMenuItem.Text) Then Return
        ShowScreen(New frmExpiryReport())
    End Sub

    Private Sub UnitMasterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnitMasterToolStripMenuItem.Click
        ' Granting or revoking product_master changes access to both the product card and this
        ' units screen.
        If Not HasScreenPermission("product_master", UnitMasterToolStripMenuItem.Text) Then Return
        ShowScreen(New frmUnitMaster())
    End Sub

    Private Sub ShortageNotebookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShortageNotebookToolStripMenuItem.Click
        ' The shortage notebook and place balance screens share the stock_balance key with the
        ' stock status screen.
        If Not HasScreenPermission("stock_balance", ShortageNotebookToolStripMenuItem.Text) Then Return
        ShowScreen(New frmShortageNotebook())
    End Sub

    Private Sub PlaceProductBalanceToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PlaceProductBalanceToolStripMenuItem.Click
        If Not HasScreenPermission("stock_balance", PlaceProductBalanceToolStripMenuItem.Text) Then Return
        ShowScreen(New frmPlaceProductBalance())
    End Sub

    Private Sub PeriodicInventoryReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PeriodicInventoryReportToolStripMenuItem.Click
        If Not HasScreenPermission("stock_audit", PeriodicInventoryReportToolStripMenuItem.Text) Then Return
        ShowScreen(New frmPeriodicInventoryReport())
    End Sub

    Private Sub StockTransfersReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StockTransfersReportToolStripMenuItem.Click
        If Not HasScreenPermission("warehouse_transfer", StockTransfersReportToolStripMenuItem.Text) Then Return
        ShowScreen(New frmStockTransfersReport())
    End Sub

    Private Sub ChangeWarehouseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChangeWarehouseToolStripMenuItem.Click
        If Not HasScreenPermission("warehouse_master", ChangeWarehouseToolStripMenuItem.Text) Then Return
        ' Opens modally over the menu, and Using disposes it once the dialog closes, unlike the
        ' screens opened through ShowScreen.
        Using frm As New frmChangeWarehouse()
            frm.ShowDialog(Me)
        End Using
    End Sub

End Class
