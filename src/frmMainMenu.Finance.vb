' Finance accounts, cash movements, shifts and currencies joined to the main menu.
Partial Class frmMainMenu
    ' The drawer hand-over and the financial position have no catalogue item; like other menu
    ' items outside the catalogue, they take the key EmployeeHelper derives from their names.
    Friend WithEvents PosShiftCloseMenuItem As New ToolStripMenuItem("تسليم درج نقطة البيع") With {.Name = "PosShiftCloseMenuItem"}
    ''' <summary>
    ''' Like PosShiftCloseMenuItem, this item is built in code with an explicit Name, and its click
    ''' handler checks that Name lowercased with menu in front: FinancialPositionMenuItem gives
    ''' menufinancialpositionmenuitem.
    ''' </summary>
    Friend WithEvents FinancialPositionMenuItem As New ToolStripMenuItem("المركز المالي الحالي") With {.Name = "FinancialPositionMenuItem"}

    ''' <summary>
    ''' Runs on Load. Inserting at an anchor's IndexOf puts the new item directly above that anchor
    ''' and pushes the anchor down, so the drawer hand-over lands just above the shift report and
    ''' the financial position just above currencies. Both anchors must already be in this accounts
    ''' drop-down. The second IndexOf is read after the first insert, so its position already counts
    ''' the new item.
    ''' </summary>
    Private Sub AddFinanceMenuItems(sender As Object, e As EventArgs) Handles MyBase.Load
        AccountsToolStripMenuItemGroup.DropDownItems.Insert(AccountsToolStripMenuItemGroup.DropDownItems.IndexOf(shiftCloseReportMenuItem), PosShiftCloseMenuItem)
        AccountsToolStripMenuItemGroup.DropDownItems.Insert(AccountsToolStripMenuItemGroup.DropDownItems.IndexOf(CurrenciesMenuItem), FinancialPositionMenuItem)
    End Sub

    Private Sub FinanceAccountsMenuItem_Click(sender As Object, e As EventArgs) Handles البنوكالخزننقاطالبيعToolStripMenuItem1.Click
        If Not HasScreenPermission("finance_accounts", البنوكالخزننقاطالبيعToolStripMenuItem1.Text) Then Return
        ShowScreen(New frmFinanceAccounts())
    End Sub

    Private Sub FinanceMovementMenuItem_Click(sender As Object, e As EventArgs) Handles صرفوتوريدنقديةToolStripMenuItem1.Click
        If Not HasScreenPermission("finance_expense", صرفوتوريدنقديةToolStripMenuItem1.Text) Then Return
        ' The movement form takes the trimmed user id through its constructor, not through a
        ' CurrentUserId property as the employee screens do.
        ShowScreen(New frmFinanceMovement(lblUser.Text.Trim()))
    End Sub

    Private Sub CustomerReceiptMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click
        If Not HasScreenPermission("customer_receipt", ToolStripMenuItem2.Text) Then Return
        ' Opens the same form as the cash movement item, with the CustomerReceipt preset and
        ' behind its own key, so receipts can be allowed without general cash movements.
        ShowScreen(New frmFinanceMovement(lblUser.Text.Trim(), FinanceMovementPreset.CustomerReceipt))
    End Sub

    Private Sub AccountNotificationsMenuItem_Click(sender As Object, e As EventArgs) Handles اشعــــارخصــمدائـــنToolStripMenuItem.Click
        If Not HasScreenPermission("payment_notice", اشعــــارخصــمدائـــنToolStripMenuItem.Text) Then Return
        ShowScreen(New frmAccountNotifications(lblUser.Text.Trim()))
    End Sub

    Private Sub CashMovementReviewMenuItem_Click(sender As Object, e As EventArgs) Handles CashMovementReviewToolStripMenuItem.Click
        If Not HasScreenPermission("cash_movement_review", CashMovementReviewToolStripMenuItem.Text) Then Return
        ' The review screen receives both the trimmed user id and the user type.
        ShowScreen(New frmCashMovementReview(lblUser.Text.Trim(), lblUserType.Text.Trim()))
    End Sub

    Private Sub PosShiftCloseMenuItem_Click(sender As Object, e As EventArgs) Handles PosShiftCloseMenuItem.Click
        ' This is a derived key, not a catalogue one. Renaming PosShiftCloseMenuItem's Name
        ' without changing this string would leave the check on a key that no longer matches the
        ' one derived from the name.
        If Not HasScreenPermission("menuposshiftclosemenuitem", PosShiftCloseMenuItem.Text) Then Return
        ShowScreen(New frmPosShiftClose(lblUser.Text.Trim(), lblUserType.Text.Trim(), Nothing, ""))
    End Sub

    Private Sub ShiftReportMenuItem_Click(sender As Object, e As EventArgs) Handles shiftCloseReportMenuItem.Click
        If Not HasScreenPermission("shift_report", shiftCloseReportMenuItem.Text) Then Return
        ShowScreen(New frmPosShiftReport())
    End Sub

    Private Sub FinancialPositionMenuItem_Click(sender As Object, e As EventArgs) Handles FinancialPositionMenuItem.Click
        If Not HasScreenPermission("menufinancialpositionmenuitem", FinancialPositionMenuItem.Text) Then Return
        ShowScreen(New frmFinancialPosition())
    End Sub

    Private Sub CurrenciesMenuItem_Click(sender As Object, e As EventArgs) Handles CurrenciesMenuItem.Click
        If Not HasScreenPermission("currencies", CurrenciesMenuItem.Text) Then Return
        ShowScreen(New frmCurrencies())
    End Sub

    Private Sub CurrencyCashMenuItem_Click(sender As Object, e As EventArgs) Handles CurrencyCashMenuItem.Click
        If Not HasScreenPermission("currency_cash", CurrencyCashMenuItem.Text) Then Return
        ShowScreen(New frmCurrencyCash())
    End Sub
End Class
