' Drives the shortage-notebook form's tracking panel, the grid's right-click menu and Delete key,
' and its filter controls: warehouse, a category checklist shown in a popup panel, stock state,
' and a typed balance range. In the category checklist, item 0 is an "all" entry and the real
' categories follow it. ApplyCategoryFilterSelectionChange reconciles the pending item index and
' check state held in fields, while categoryFilterLoading makes programmatic check changes skip
' that logic. The suspendSearch, screenInitialized and _searched flags decide when a filter change
' reruns SearchData. Deleting or editing a product also calls SearchData(0, 0) so the grid shows
' the result.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Text

Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ' === الدوال الجديدة لإدارة لوحة المتابعة ===
    Private Sub PositionDetailsPanel()
        ' تموضع اللوحة متصلة بالجزء السفلي لزر الإخفاء (أسفل شريط الفلاتر)
        pnlDetails.Location = New Point(0, btnToggleDetails.Bottom + 2)
        ' تمديد اللوحة لتغطية كل الفراغ المتبقي في pnlContent
        pnlDetails.Height = Math.Max(100, pnlContent.ClientSize.Height - pnlDetails.Top)
    End Sub

    ''' <summary>
    ''' Positioning and filling happen before the panel becomes visible, so it appears already laid
    ''' out with the current row's data. The toggle button is brought to front last so it stays
    ''' clickable above the panel.
    ''' </summary>
    Private Sub SetDetailsVisible(visible As Boolean)
        If visible Then
            PositionDetailsPanel()
            FillDetailsFromCurrentSelection()
        End If

        pnlDetails.Visible = visible
        If visible Then pnlDetails.BringToFront()
        btnToggleDetails.Text = If(visible, "▶ إخفاء المتابعة", "◀ متابعة الصنف")
        btnToggleDetails.BringToFront()
    End Sub

    ''' <summary>
    ''' Builds the menu only once; the early return keeps repeated calls from adding duplicate menu
    ''' items and duplicate grid handlers.
    ''' </summary>
    Private Sub BuildGridContextMenu()
        If gridContextMenu IsNot Nothing Then Return
        gridContextMenu = New ContextMenuStrip() With {.RightToLeft = RightToLeft.Yes}
        Dim mnuDelete As New ToolStripMenuItem("حذف من كشكول النواقص") With {.ShortcutKeyDisplayString = "Del"}
        AddHandler mnuDelete.Click, Sub(sender As Object, e As EventArgs)
                                        DeleteCurrentFromNotebook()
                                    End Sub
        gridContextMenu.Items.Add(mnuDelete)

        Dim mnuEditProduct As New ToolStripMenuItem("تعديل كارت الصنف")
        AddHandler mnuEditProduct.Click, Sub(sender As Object, e As EventArgs)
                                             EditCurrentProductCard()
                                         End Sub
        gridContextMenu.Items.Add(mnuEditProduct)

        ' تعيين القائمة على الشبكة ومعالجة الكليك اليمين على الصف
        dgwShortage.ContextMenuStrip = gridContextMenu
        ' A right-click on a data row makes that row current, so the menu commands act on the
        ' clicked row and not the old selection. CurrentCell must be a visible cell. A click on
        ' the row header (column -1) or a hidden column therefore falls back to the first visible
        ' column, and nothing changes if no column is visible.
        AddHandler dgwShortage.CellMouseDown, Sub(sender As Object, e As DataGridViewCellMouseEventArgs)
                                                  If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 Then Return
                                                  Dim targetColumnIndex As Integer = If(e.ColumnIndex >= 0 AndAlso dgwShortage.Columns(e.ColumnIndex).Visible, e.ColumnIndex, -1)
                                                  If targetColumnIndex < 0 Then
                                                      For Each column As DataGridViewColumn In dgwShortage.Columns
                                                          If column.Visible Then
                                                              targetColumnIndex = column.Index
                                                              Exit For
                                                          End If
                                                      Next
                                                  End If
                                                  If targetColumnIndex >= 0 Then dgwShortage.CurrentCell = dgwShortage.Rows(e.RowIndex).Cells(targetColumnIndex)
                                              End Sub
        ' Suppresses the menu when there is no current row, e.g. over an empty grid.
        AddHandler gridContextMenu.Opening, Sub(sender As Object, e As System.ComponentModel.CancelEventArgs)
                                                e.Cancel = dgwShortage.CurrentRow Is Nothing OrElse dgwShortage.Rows.Count = 0
                                            End Sub
        ' اختصار Del للحذف من الخلية الحالية
        AddHandler dgwShortage.KeyDown, Sub(sender As Object, e As KeyEventArgs)
                                            ' Marking the key handled stops the grid's own Delete
                                            ' processing after the notebook deletion runs.
                                            If e.KeyCode = Keys.Delete Then
                                                e.Handled = True
                                                DeleteCurrentFromNotebook()
                                            End If
                                        End Sub
    End Sub

    Private Sub EditCurrentProductCard()
        Dim row As DataGridViewRow = dgwShortage.CurrentRow
        If row Is Nothing OrElse row.IsNewRow Then Return

        ' Val returns 0 for an empty or non-numeric cell, so a missing id becomes 0 instead of
        ' throwing.
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        ProductDealingHelper.OpenProductCardForEdit(Me, productId)
        ' Re-queries so any changes saved on the product card show in the grid.
        SearchData(0, 0)
    End Sub

    ''' <summary>
    ''' Confirms, dismisses the product for the currently selected warehouse and current user,
    ''' refreshes the grid, then reselects a row near the one removed.
    ''' </summary>
    Private Sub DeleteCurrentFromNotebook()
        Dim row As DataGridViewRow = dgwShortage.CurrentRow
        If row Is Nothing OrElse row.IsNewRow Then
            MessageBox.Show("الرجاء اختيار صنف أولاً", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        ' Rows without a positive id are ignored silently after the selection check.
        If productId <= 0 Then Return

        Dim productName As String = Convert.ToString(row.Cells("colProductName").Value).Trim()
        Dim confirmText As String = "هل تريد حذف الصنف """ & productName & """ من كشكول النواقص؟" & vbCrLf &
                                    "سيختفي من الكشكول حتى يدخله رصيد جديد، أو تضيفه للكشكول يدويًا مرة أخرى."
        ' Button2 (No) is the default, so pressing Enter on the prompt does not delete.
        If MessageBox.Show(confirmText, "حذف من كشكول النواقص", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return

        ' The index is captured before SearchData rebuilds the rows, because the row object is not
        ' usable afterwards.
        Dim currentRowIndex As Integer = row.Index
        Try
            ShortageNotebookHelper.DismissProductFromShortageNotebook(cs, productId, WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse), ShortageNotebookHelper.GetShortageNotebookCurrentUserName())
        Catch ex As Exception
            ' On failure the grid is left untouched and no refresh happens.
            MessageBox.Show("تعذر حذف الصنف من كشكول النواقص." & vbCrLf & ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        SearchData(0, 0)

        If dgwShortage.Rows.Count > 0 Then
            ' Clamps to the new last row: deleting index 4 of 5 rows leaves 4 rows, so Min(4, 3)
            ' selects index 3.
            Dim targetRowIndex As Integer = Math.Min(currentRowIndex, dgwShortage.Rows.Count - 1)
            ' The first visible column is used because CurrentCell cannot be set to a hidden cell.
            For Each column As DataGridViewColumn In dgwShortage.Columns
                If column.Visible Then
                    dgwShortage.CurrentCell = dgwShortage.Rows(targetRowIndex).Cells(column.Index)
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub LoadWarehouseFilter()
        ' The flag stays raised while the combo is filled and is cleared in Finally even if
        ' loading throws.
        warehouseFilterLoading = True
        Try
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouse, cs, "")
        Finally
            warehouseFilterLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Every entry, including the "all" entry, starts checked, so by default no category
    ''' restriction applies.
    ''' </summary>
    Private Sub LoadCategoryFilter()
        categoryFilterLoading = True
        Try
            clbCategoryFilter.Items.Clear()
            clbCategoryFilter.Items.Add(CategoryFilterAllText, True)
            For Each categoryName As String In GetAvailableProductCategories()
                clbCategoryFilter.Items.Add(categoryName, True)
            Next
            UpdateCategoryFilterButtonText()
        Finally
            categoryFilterLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns trimmed, non-blank category names sorted by name. Any database error is swallowed,
    ''' so the result can be empty or hold only the rows read before the failure.
    ''' </summary>
    Private Function GetAvailableProductCategories() As List(Of String)
        Dim categories As New List(Of String)()
        Try
            Using cnVal As New SqlConnection(cs)
                cnVal.Open()
                Dim sql As String =
                    "SELECT LTRIM(RTRIM(CategoryName)) AS CategoryName" & vbCrLf &
                    "FROM dbo.Category" & vbCrLf &
                    "WHERE LTRIM(RTRIM(ISNULL(CategoryName, ''))) <> ''" & vbCrLf &
                    "ORDER BY LTRIM(RTRIM(CategoryName))"
                Using cmdVal As New SqlCommand(sql, cnVal)
                    Using rdrVal As SqlDataReader = cmdVal.ExecuteReader()
                        Do While rdrVal.Read()
                            categories.Add(rdrVal("CategoryName").ToString().Trim())
                        Loop
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return categories
    End Function

    ''' <summary>
    ''' The stock-state combo is bound to a small DataTable of value/text pairs; the "all" row
    ''' reuses the category filter's all caption.
    ''' </summary>
    Private Sub LoadStockStateFilter()
        Dim dt As New DataTable()
        dt.Columns.Add("Value", GetType(Integer))
        dt.Columns.Add("DisplayText", GetType(String))
        dt.Rows.Add(StockStateAll, CategoryFilterAllText)
        dt.Rows.Add(StockStateWithBalance, "بها رصيد")
        dt.Rows.Add(StockStateWithoutBalance, "بدون رصيد")

        ' The binding is cleared before Items.Clear because a bound combo's items cannot be
        ' modified. DisplayMember and ValueMember are set before the new DataSource so the first
        ' bind uses them.
        cmbStockState.DataSource = Nothing
        cmbStockState.Items.Clear()
        cmbStockState.DisplayMember = "DisplayText"
        cmbStockState.ValueMember = "Value"
        cmbStockState.DataSource = dt
        cmbStockState.SelectedValue = StockStateAll
    End Sub

    ''' <summary>
    ''' Restores every filter to its default with suspendSearch raised, so the individual control
    ''' changes do not each trigger a search. It then clears the details, marks the screen as not
    ''' searched and clears the report grids.
    ''' </summary>
    Public Sub Reset()
        suspendSearch = True
        Try
            txtSearch.Text = ""
            txtBalanceFrom.Text = ""
            txtBalanceTo.Text = ""
            nudSalesDays.Value = 30
            chkIncludeNoStock.Checked = True
            chkIncludeReorder.Checked = True
            chkIncludeManual.Checked = True
            LoadHighlightSettings()
            SelectAllCategories()
            ' A bound combo is reset by value 0; an unbound one falls back to its first item.
            If cmbWarehouse.DataSource IsNot Nothing Then
                cmbWarehouse.SelectedValue = 0
            ElseIf cmbWarehouse.Items.Count > 0 Then
                cmbWarehouse.SelectedIndex = 0
            End If
            If cmbStockState.DataSource IsNot Nothing Then
                cmbStockState.SelectedValue = StockStateAll
            ElseIf cmbStockState.Items.Count > 0 Then
                cmbStockState.SelectedIndex = 0
            End If
            If cmbOrderedFilter.Items.Count > 0 Then
                cmbOrderedFilter.SelectedIndex = 0
            End If
        Finally
            suspendSearch = False
        End Try

        ClearDetails()
        _searched = False
        ReportProductFilters.ClearReportGrids(Me)
    End Sub

    ''' <summary>
    ''' categoryFilterLoading keeps these programmatic checks out of
    ''' ApplyCategoryFilterSelectionChange; the button caption is refreshed once afterwards.
    ''' </summary>
    Private Sub SelectAllCategories()
        categoryFilterLoading = True
        Try
            For itemIndex As Integer = 0 To clbCategoryFilter.Items.Count - 1
                clbCategoryFilter.SetItemChecked(itemIndex, True)
            Next
        Finally
            categoryFilterLoading = False
        End Try
        UpdateCategoryFilterButtonText()
    End Sub

    ''' <summary>
    ''' An empty set means "no category restriction". It is returned when the list has only the all
    ''' entry or when that entry is checked. Name matching is case-insensitive.
    ''' </summary>
    Private Function GetSelectedCategoryNames() As HashSet(Of String)
        Dim selectedCategories As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If clbCategoryFilter.Items.Count <= 1 Then Return selectedCategories
        If clbCategoryFilter.GetItemChecked(0) Then Return selectedCategories

        For itemIndex As Integer = 1 To clbCategoryFilter.Items.Count - 1
            If clbCategoryFilter.GetItemChecked(itemIndex) Then
                Dim categoryName As String = clbCategoryFilter.Items(itemIndex).ToString().Trim()
                If categoryName <> "" Then selectedCategories.Add(categoryName)
            End If
        Next

        Return selectedCategories
    End Function

    ''' <summary>
    ''' Caption rules: none or all checked shows the all text, one name shows it, two are joined
    ''' with an Arabic comma, and more show the first name plus a count. For example, 3 of 5
    ''' categories checked gives "first +2".
    ''' </summary>
    Private Sub UpdateCategoryFilterButtonText()
        Dim selectedNames As New List(Of String)()
        If clbCategoryFilter.Items.Count > 1 Then
            For itemIndex As Integer = 1 To clbCategoryFilter.Items.Count - 1
                If clbCategoryFilter.GetItemChecked(itemIndex) Then
                    selectedNames.Add(clbCategoryFilter.Items(itemIndex).ToString())
                End If
            Next
        End If

        ' Math.Max keeps the comparison at 0 when the list is empty, so an empty list also shows
        ' the all text.
        If selectedNames.Count = 0 OrElse selectedNames.Count = Math.Max(0, clbCategoryFilter.Items.Count - 1) Then
            btnCategoryFilter.Text = CategoryFilterAllText
        ElseIf selectedNames.Count = 1 Then
            btnCategoryFilter.Text = selectedNames(0)
        ElseIf selectedNames.Count = 2 Then
            btnCategoryFilter.Text = selectedNames(0) & "، " & selectedNames(1)
        Else
            btnCategoryFilter.Text = selectedNames(0) & " +" & (selectedNames.Count - 1).ToString()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no change is pending or another programmatic update is running. Toggling
    ''' item 0 sets every category to the same state. Otherwise the categories are counted: zero
    ''' checked re-checks everything, because an empty selection reverts to all. Any other count
    ''' checks the all entry only when every category is checked; for example, 3 of 4 checked leaves
    ''' it unchecked.
    ''' </summary>
    Private Sub ApplyCategoryFilterSelectionChange()
        If pendingCategoryItemIndex < 0 OrElse categoryFilterLoading Then Return

        categoryFilterLoading = True
        Try
            If pendingCategoryItemIndex = 0 Then
                Dim shouldCheckAll As Boolean = (pendingCategoryCheckState = CheckState.Checked)
                For itemIndex As Integer = 1 To clbCategoryFilter.Items.Count - 1
                    clbCategoryFilter.SetItemChecked(itemIndex, shouldCheckAll)
                Next
            Else
                Dim checkedCount As Integer = 0
                For itemIndex As Integer = 1 To clbCategoryFilter.Items.Count - 1
                    If clbCategoryFilter.GetItemChecked(itemIndex) Then checkedCount += 1
                Next

                If checkedCount = 0 Then
                    clbCategoryFilter.SetItemChecked(0, True)
                    For itemIndex As Integer = 1 To clbCategoryFilter.Items.Count - 1
                        clbCategoryFilter.SetItemChecked(itemIndex, True)
                    Next
                Else
                    clbCategoryFilter.SetItemChecked(0, checkedCount = clbCategoryFilter.Items.Count - 1)
                End If
            End If
        Finally
            ' The pending state is reset in Finally, so a second call without a new change returns
            ' immediately.
            categoryFilterLoading = False
            pendingCategoryItemIndex = -1
            pendingCategoryCheckState = CheckState.Unchecked
        End Try

        UpdateCategoryFilterButtonText()
        ' Filter changes re-query only after the screen is initialised and a first search has run,
        ' and not during a Reset.
        If screenInitialized AndAlso Not suspendSearch AndAlso _searched Then SearchData(0, 0)
    End Sub

    ''' <summary>
    ''' Recursively hooks MouseDown on every control outside the category popup so a click elsewhere
    ''' can dismiss it. Popup controls are skipped so clicks inside the popup keep it open.
    ''' </summary>
    Private Sub RegisterCategoryPopupDismissHandlers(parent As Control)
        If parent Is Nothing Then Return
        If Not IsCategoryPopupControl(parent) Then
            AddHandler parent.MouseDown, AddressOf OutsideCategoryPopup_MouseDown
        End If
        For Each child As Control In parent.Controls
            RegisterCategoryPopupDismissHandlers(child)
        Next
    End Sub

    ''' <summary>
    ''' Walks up the parent chain, so any descendant of the button, popup panel or checklist counts
    ''' as part of the popup.
    ''' </summary>
    Private Function IsCategoryPopupControl(control As Control) As Boolean
        Dim currentControl As Control = control
        While currentControl IsNot Nothing
            If currentControl Is btnCategoryFilter OrElse currentControl Is pnlCategoryFilterPopup OrElse currentControl Is clbCategoryFilter Then
                Return True
            End If
            currentControl = currentControl.Parent
        End While
        Return False
    End Function

    Private Sub HideCategoryFilterPopup()
        pnlCategoryFilterPopup.Visible = False
    End Sub

    ''' <summary>
    ''' Re-parents the popup onto the form itself so it can float over other panels instead of being
    ''' clipped by its original container.
    ''' </summary>
    Private Sub EnsureCategoryPopupHost()
        If pnlCategoryFilterPopup.Parent IsNot Me Then
            Controls.Add(pnlCategoryFilterPopup)
        End If
        PositionCategoryFilterPopup()
        pnlCategoryFilterPopup.BringToFront()
    End Sub

    Private Sub PositionCategoryFilterPopup()
        ' Converts the button's bottom-left corner from its parent's coordinates to screen and
        ' then to form-client coordinates.
        Dim buttonPosition As Point = PointToClient(btnCategoryFilter.Parent.PointToScreen(New Point(btnCategoryFilter.Left, btnCategoryFilter.Bottom)))
        Dim popupLeft As Integer = buttonPosition.X
        Dim popupTop As Integer = buttonPosition.Y

        ' Shifts left to stay inside the form with a 4-pixel margin: form width 800, popup 250 and
        ' left 700 give 950 > 800, so left becomes 546.
        If popupLeft + pnlCategoryFilterPopup.Width > ClientSize.Width Then
            popupLeft = Math.Max(0, ClientSize.Width - pnlCategoryFilterPopup.Width - 4)
        End If
        If popupTop + pnlCategoryFilterPopup.Height > ClientSize.Height Then
            ' buttonPosition.Y is the button's bottom, so subtracting the button height and the
            ' popup height places the popup directly above the button, clamped at 0.
            popupTop = Math.Max(buttonPosition.Y - btnCategoryFilter.Height - pnlCategoryFilterPopup.Height, 0)
        End If

        pnlCategoryFilterPopup.Location = New Point(popupLeft, popupTop)
    End Sub

    ''' <summary>
    ''' The four highlight checkboxes take their state from the stored runtime settings.
    ''' </summary>
    Private Sub LoadHighlightSettings()
        chkColorNoStock.Checked = AppRuntimeSettings.GetShortageNotebookHighlightNoStockEnabled()
        chkColorReorder.Checked = AppRuntimeSettings.GetShortageNotebookHighlightReorderEnabled()
        chkColorManual.Checked = AppRuntimeSettings.GetShortageNotebookHighlightManualEnabled()
        chkColorCombined.Checked = AppRuntimeSettings.GetShortageNotebookHighlightCombinedEnabled()
    End Sub

    ''' <summary>
    ''' Blank input succeeds with Nothing, meaning "no value". The Arabic decimal separator and
    ''' commas become dots. Every Unicode decimal digit is mapped to its ASCII digit, so
    ''' Arabic-Indic "١٢٫٥" becomes "12.5". The invariant culture is tried first, then the current
    ''' culture.
    ''' </summary>
    Private Function TryParseOptionalDecimal(inputText As String, ByRef parsedValue As Decimal?) As Boolean
        parsedValue = Nothing

        Dim normalized As String = If(inputText, "").Trim()
        If normalized = "" Then Return True

        normalized = normalized.Replace("٫", ".").Replace(","c, "."c)
        normalized = New String(normalized.Select(Function(ch) If(Char.IsDigit(ch), ChrW(AscW("0"c) + CInt(Char.GetNumericValue(ch))), ch)).ToArray())

        Dim parsed As Decimal
        If Decimal.TryParse(normalized, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, parsed) Then
            parsedValue = parsed
            Return True
        End If

        If Decimal.TryParse(normalized, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, parsed) Then
            parsedValue = parsed
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both bounds are optional. An unparsable box or From greater than To shows a warning, focuses
    ''' and selects the offending box, and returns False; equal bounds pass.
    ''' </summary>
    Private Function TryGetBalanceRange(ByRef balanceFrom As Decimal?, ByRef balanceTo As Decimal?) As Boolean
        If Not TryParseOptionalDecimal(txtBalanceFrom.Text, balanceFrom) Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة في الرصيد من", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceFrom.Focus()
            txtBalanceFrom.SelectAll()
            Return False
        End If

        If Not TryParseOptionalDecimal(txtBalanceTo.Text, balanceTo) Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة في الرصيد إلى", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceTo.Focus()
            txtBalanceTo.SelectAll()
            Return False
        End If

        If balanceFrom.HasValue AndAlso balanceTo.HasValue AndAlso balanceFrom.Value > balanceTo.Value Then
            MessageBox.Show("الرصيد من يجب ألا يكون أكبر من الرصيد إلى", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtBalanceFrom.Focus()
            txtBalanceFrom.SelectAll()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' A blank input yields 0 and a negative value is rejected. Unlike the balance range, no
    ''' control is focused on failure.
    ''' </summary>
    Private Function TryParseNonNegativeDecimal(inputText As String, fieldCaption As String, ByRef parsedValue As Decimal) As Boolean
        Dim nullableValue As Decimal? = Nothing
        If Not TryParseOptionalDecimal(inputText, nullableValue) Then
            MessageBox.Show("الرجاء إدخال قيمة صحيحة في " & fieldCaption, "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        parsedValue = If(nullableValue, 0D)
        If parsedValue < 0 Then
            MessageBox.Show(fieldCaption & " لا يمكن أن يكون أقل من صفر", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

End Class
