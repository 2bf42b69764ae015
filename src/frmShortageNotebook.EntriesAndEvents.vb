' Drives the shortage notebook screen's record actions and control events. Saving or closing works
' on the grid's current row: it checks the input, sends the row's cells and the detail boxes to
' ShortageNotebookHelper, then reloads through SearchData. Filter controls re-run SearchData(0, 0)
' only when the screen is initialized, searching is not suspended and a first search has already
' run (_searched). Category checklist changes are stored in pending fields and applied later
' through BeginInvoke. Highlight checkboxes save their state to AppRuntimeSettings before the rows
' are recoloured.
Imports System.Linq

Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Checks run in order: a selected row, the requested quantity, the received quantity,
    ''' over-receipt confirmation, then the product id. Any failure returns before the helper is
    ''' called, so nothing partial is saved.
    ''' </summary>
    Private Sub SaveCurrentEntry()
        Dim dgvRow = dgwShortage.CurrentRow
        If dgvRow Is Nothing OrElse dgvRow.IsNewRow Then
            MessageBox.Show("الرجاء اختيار صنف أولاً", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim requestedQty As Decimal = 0D
        ' On a parse failure, focus goes back to the box and its text is selected so the user can
        ' retype it at once.
        If Not TryParseNonNegativeDecimal(txtRequestedQty.Text, "الكمية المطلوبة", requestedQty) Then
            txtRequestedQty.Focus()
            txtRequestedQty.SelectAll()
            Return
        End If

        Dim receivedQty As Decimal = 0D
        If Not TryParseNonNegativeDecimal(txtReceivedQty.Text, "الكمية الواصلة", receivedQty) Then
            txtReceivedQty.Focus()
            txtReceivedQty.SelectAll()
            Return
        End If

        ' Confirmation is asked only when a positive request exists. For example, requested 3 and
        ' received 5 prompts, while requested 0 and received 5 saves without asking.
        If receivedQty > requestedQty AndAlso requestedQty > 0D Then
            Dim confirmResult = MessageBox.Show("الكمية الواصلة أكبر من المطلوبة. هل تريد المتابعة؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If confirmResult <> DialogResult.Yes Then
                txtReceivedQty.Focus()
                txtReceivedQty.SelectAll()
                Return
            End If
        End If

        ' Val reads the leading numeric part of the cell text, so text that is not a number gives
        ' 0 and is rejected by the check below.
        Dim productId As Integer = CInt(Val(dgvRow.Cells("colProductID").Value))
        If productId <= 0 Then
            MessageBox.Show("تعذر تحديد الصنف المطلوب", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim warehouseId As Integer? = Nothing
        ' The row's own warehouse takes precedence. When that cell gives 0 or less, the warehouse
        ' currently chosen in cmbWarehouse is used instead.
        Dim selectedWarehouseId As Integer = CInt(Val(dgvRow.Cells("colWarehouseID").Value))
        If selectedWarehouseId > 0 Then warehouseId = selectedWarehouseId Else warehouseId = WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse)

        ' A result of 0 or less is treated as failure below. When the source-form box is blank,
        ' the screen's own Arabic title is stored as the source.
        Dim savedEntryId As Integer = ShortageNotebookHelper.SaveShortageNotebookEntry(
            cs,
            productId,
            GetCellText(dgvRow, "colProductCode"),
            GetCellText(dgvRow, "colProductName"),
            warehouseId,
            GetCellText(dgvRow, "colWarehouseName"),
            ConvertCellToBoolean(dgvRow.Cells("colIsNoStock").Value),
            ConvertCellToBoolean(dgvRow.Cells("colIsReachedReorder").Value),
            True,
            CDec(Val(dgvRow.Cells("colCurrentQty").Value)),
            CDec(Val(dgvRow.Cells("colReorderPoint").Value)),
            CDec(Val(dgvRow.Cells("colAvgDailyConsumption").Value)),
            chkOrdered.Checked,
            requestedQty,
            receivedQty,
            txtSupplierName.Text.Trim(),
            txtNotes.Text.Trim(),
            ShortageNotebookHelper.GetShortageNotebookCurrentUserName(),
            If(txtSourceForm.Text.Trim() = String.Empty, "كشكول النواقص", txtSourceForm.Text.Trim()),
            txtSourceDocumentNo.Text.Trim())

        If savedEntryId <= 0 Then
            MessageBox.Show("تعذر حفظ بيانات كشكول النواقص", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        MessageBox.Show("تم حفظ بيانات الصنف في كشكول النواقص", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Reloads the grid with the saved product and entry id, unlike the plain searches that
        ' pass 0, 0.
        SearchData(productId, savedEntryId)
    End Sub

    Private Sub CloseCurrentEntry()
        Dim dgvRow = dgwShortage.CurrentRow
        If dgvRow Is Nothing OrElse dgvRow.IsNewRow Then
            MessageBox.Show("الرجاء اختيار صنف أولاً", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' An entry id of 0 or less means the row has no open notebook record, so there is nothing
        ' to close.
        Dim entryId As Integer = CInt(Val(dgvRow.Cells("colEntryID").Value))
        If entryId <= 0 Then
            MessageBox.Show("هذا الصنف ليس له سجل مفتوح في كشكول النواقص", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        Dim confirmResult = MessageBox.Show("هل تريد إغلاق السجل الحالي لهذا الصنف؟", "تأكيد الإغلاق", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If confirmResult <> DialogResult.Yes Then Return

        If Not ShortageNotebookHelper.CloseShortageNotebookEntry(cs, entryId, ShortageNotebookHelper.GetShortageNotebookCurrentUserName()) Then
            MessageBox.Show("تعذر إغلاق السجل الحالي", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        MessageBox.Show("تم إغلاق السجل الحالي", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' The product id is read again from the same row and passed with entry id 0, because the
        ' closed record no longer applies.
        SearchData(CInt(Val(dgvRow.Cells("colProductID").Value)), 0)
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchData(0, 0)
    End Sub

    Private Sub btnCategoryFilter_Click(sender As Object, e As EventArgs) Handles btnCategoryFilter.Click
        ' The popup host is prepared before its visibility is toggled. Focus and positioning
        ' happen only when the click opens the popup.
        EnsureCategoryPopupHost()
        pnlCategoryFilterPopup.Visible = Not pnlCategoryFilterPopup.Visible
        If pnlCategoryFilterPopup.Visible Then
            PositionCategoryFilterPopup()
            pnlCategoryFilterPopup.BringToFront()
            clbCategoryFilter.Focus()
        End If
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ' The popup is hidden before Reset so it does not stay open over the cleared filters.
        pnlCategoryFilterPopup.Visible = False
        Reset()
    End Sub

    Private Sub btnExportExcel_Click(sender As Object, e As EventArgs) Handles btnExportExcel.Click
        ExportExcel(dgwShortage)
    End Sub

    Private Sub btnSaveEntry_Click(sender As Object, e As EventArgs) Handles btnSaveEntry.Click
        SaveCurrentEntry()
    End Sub

    Private Sub btnCloseEntry_Click(sender As Object, e As EventArgs) Handles btnCloseEntry.Click
        CloseCurrentEntry()
    End Sub

    Private Sub dgwShortage_SelectionChanged(sender As Object, e As EventArgs) Handles dgwShortage.SelectionChanged
        FillDetailsFromCurrentSelection()
    End Sub

    Private Sub cmbWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWarehouse.SelectedIndexChanged
        ' warehouseFilterLoading stops a search from firing while the combo is being filled.
        ' Before the first search, filter changes do not trigger loading.
        If warehouseFilterLoading OrElse suspendSearch OrElse Not screenInitialized Then Return
        If Not _searched Then Return
        SearchData(0, 0)
    End Sub

    Private Sub clbCategoryFilter_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles clbCategoryFilter.ItemCheck
        If categoryFilterLoading Then Return
        ' ItemCheck fires before the checked state actually changes. The index and new state are
        ' therefore saved and applied after the event returns, queued with BeginInvoke.
        pendingCategoryItemIndex = e.Index
        pendingCategoryCheckState = e.NewValue
        BeginInvoke(New MethodInvoker(AddressOf ApplyCategoryFilterSelectionChange))
    End Sub

    Private Sub clbCategoryFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles clbCategoryFilter.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
            ' SuppressKeyPress keeps Enter or Escape from also being handled by the list after it
            ' closes the popup.
            e.SuppressKeyPress = True
            HideCategoryFilterPopup()
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is subscribed in code. It closes the
    ''' category popup on a mouse press while the popup is open.
    ''' </summary>
    Private Sub OutsideCategoryPopup_MouseDown(sender As Object, e As MouseEventArgs)
        If pnlCategoryFilterPopup.Visible Then
            HideCategoryFilterPopup()
        End If
    End Sub

    Private Sub cmbStockState_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbStockState.SelectedIndexChanged
        If suspendSearch OrElse Not screenInitialized Then Return
        If Not _searched Then Return
        SearchData(0, 0)
    End Sub

    Private Sub chkIncludeReason_CheckedChanged(sender As Object, e As EventArgs) Handles chkIncludeManual.CheckedChanged, chkIncludeReorder.CheckedChanged, chkIncludeNoStock.CheckedChanged
        If suspendSearch OrElse Not screenInitialized Then Return
        If Not _searched Then Return
        SearchData(0, 0)
    End Sub

    Private Sub chkColorHighlight_CheckedChanged(sender As Object, e As EventArgs) Handles chkColorNoStock.CheckedChanged, chkColorReorder.CheckedChanged, chkColorManual.CheckedChanged, chkColorCombined.CheckedChanged
        ' No _searched check here, because highlighting only changes colours on rows already
        ' loaded. Settings are saved first so the new choice persists even if recolouring fails.
        If Not screenInitialized Then Return
        SaveHighlightSettings()
        ApplyRowHighlighting()
    End Sub

    Private Sub SaveHighlightSettings()
        AppRuntimeSettings.SetShortageNotebookHighlightNoStockEnabled(chkColorNoStock.Checked)
        AppRuntimeSettings.SetShortageNotebookHighlightReorderEnabled(chkColorReorder.Checked)
        AppRuntimeSettings.SetShortageNotebookHighlightManualEnabled(chkColorManual.Checked)
        AppRuntimeSettings.SetShortageNotebookHighlightCombinedEnabled(chkColorCombined.Checked)
    End Sub

    Private Sub nudSalesDays_ValueChanged(sender As Object, e As EventArgs) Handles nudSalesDays.ValueChanged
        If suspendSearch OrElse Not screenInitialized Then Return
        If Not _searched Then Return
        SearchData(0, 0)
    End Sub

    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SearchData(0, 0)
        End If
    End Sub

    Private Sub txtBalance_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBalanceFrom.KeyDown, txtBalanceTo.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            SearchData(0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Allows control keys and digits, plus a single decimal separator of either '.' or ','. For
    ''' example, in "12." a further ',' is rejected because the text already holds '.'.
    ''' </summary>
    Private Sub txtNumeric_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtBalanceFrom.KeyPress, txtBalanceTo.KeyPress, txtRequestedQty.KeyPress, txtReceivedQty.KeyPress
        If Char.IsControl(e.KeyChar) OrElse Char.IsDigit(e.KeyChar) Then
            Return
        End If

        If e.KeyChar = "."c OrElse e.KeyChar = ","c Then
            Dim box = DirectCast(sender, TextBox)
            If box.Text.Contains(".") OrElse box.Text.Contains(",") Then
                e.Handled = True
            End If
            Return
        End If

        e.Handled = True
    End Sub

    Private Sub txtRequestedQty_TextChanged(sender As Object, e As EventArgs) Handles txtRequestedQty.TextChanged, txtReceivedQty.TextChanged
        ' Both quantity boxes share this handler, so the pending-quantity display is refreshed on
        ' every edit of either one.
        UpdatePendingQtyDisplay()
    End Sub

    Private Sub frmShortageNotebook_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Closes the category popup when the form loses activation, so it is not left floating
        ' over other docked windows.
        HideCategoryFilterPopup()
    End Sub

    Private Sub frmShortageNotebook_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Repositioning runs only while the popup is visible, so it stays anchored to its button
        ' after a resize.
        If pnlCategoryFilterPopup.Visible Then
            PositionCategoryFilterPopup()
        End If
    End Sub

    ''' <summary>
    ''' Commits a ticked checkbox cell at once, so CellValueChanged saves it without leaving the cell.
    ''' </summary>
    Private Sub CompleteGridEditCommit(sender As Object, e As EventArgs)
        If dgwShortage.IsCurrentCellDirty Then dgwShortage.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub

    Private Sub pnlFilters_Paint(sender As Object, e As PaintEventArgs) Handles pnlFilters.Paint

    End Sub

End Class
