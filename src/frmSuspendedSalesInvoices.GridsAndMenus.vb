' Provides the suspended sales invoices screen's grids, menus, keyboard shortcuts and filter
' reset. The invoices grid gets a checkbox column and a context menu, and the items grid becomes a
' mostly read-only grid with combo columns for expiry and unit. Line commands (add, change
' quantity, delete) all follow the same steps: check a selected invoice, check the edit policy,
' capture the shown revision and processor user, then call a throwaway frmPOS to write the change.
' The shared _itemEditInProgress flag is raised while that runs. The grid is then reloaded and the
' same invoice reselected. On Load the filter combos are bound first and then ResetForm applies
' defaults and runs the first search.
Imports System.ComponentModel


Imports ClosedXML
Imports ClosedXML.Excel

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Adds the checkbox selection column only once; the Contains guard makes repeated calls
    ''' harmless, and a missing grid is skipped.
    ''' </summary>
    Private Sub ConfigureInvoiceSelection()
        If dgwInvoices Is Nothing OrElse dgwInvoices.Columns.Contains(InvoiceSelectedColumnName) Then
            Return
        End If

        Dim selectColumn As New DataGridViewCheckBoxColumn() With {
            .Name = InvoiceSelectedColumnName,
            .HeaderText = "تحديد",
            .Width = 60,
            .ReadOnly = False,
            .SortMode = DataGridViewColumnSortMode.NotSortable
        }
        ' Inserted at index 0 so the checkbox is the first column. Row-wide multi-selection is
        ' switched on together with it.
        dgwInvoices.Columns.Insert(0, selectColumn)
        dgwInvoices.MultiSelect = True
        dgwInvoices.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    End Sub

    ''' <summary>
    ''' Builds the select-all button lazily on the footer panel; a non-null btnSelectAll means it
    ''' already exists, so the click handler is never attached twice.
    ''' </summary>
    Private Sub EnsureSelectAllButton()
        If btnSelectAll IsNot Nothing Then
            Return
        End If

        btnSelectAll = New Button() With {
            .Name = "btnSelectAll",
            .BackColor = Color.DarkSlateGray,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte)),
            .ForeColor = Color.White,
            .Location = New Point(716, 11),
            .Size = New Size(105, 35),
            .Text = "تحديد الكل",
            .Anchor = AnchorStyles.Right
        }
        pnlFooter.Controls.Add(btnSelectAll)
        AddHandler btnSelectAll.Click, AddressOf btnSelectAll_Click
    End Sub

    ''' <summary>
    ''' Creates the invoices grid context menu once; because of the guard, the KeyDown handler is
    ''' also attached only once.
    ''' </summary>
    Private Sub EnsureInvoiceContextMenu()
        If _invoiceContextMenu IsNot Nothing Then
            Return
        End If

        _invoiceContextMenu = New ContextMenuStrip() With {
            .RightToLeft = RightToLeft.Yes,
            .ShowImageMargin = False
        }

        Dim changeDeliveryEmployeeItem As New ToolStripMenuItem("تغيير مندوب التوصيل")
        AddHandler changeDeliveryEmployeeItem.Click, AddressOf ChangeSelectedInvoiceDeliverySalesman
        _invoiceContextMenu.Items.Add(changeDeliveryEmployeeItem)

        _invoiceContextMenu.Items.Add("اختيار فاتورة", Nothing, AddressOf SelectOnlyCurrentInvoice)

        _invoiceContextMenu.Items.Add(New ToolStripSeparator())
        _invoiceContextMenu.Items.Add(New ToolStripMenuItem("إضافة صنف", Nothing, Sub(sender, e) AddItemToSelectedInvoice()) With {.ShortcutKeyDisplayString = "Ins"})
        ' The delete entry calls the existing delete button handler directly, so menu deletes
        ' follow exactly the same path as the footer button.
        _invoiceContextMenu.Items.Add(New ToolStripMenuItem("حذف الفاتورة", Nothing, Sub(sender, e) btnDelete_Click(btnDelete, EventArgs.Empty)))

        dgwInvoices.ContextMenuStrip = _invoiceContextMenu
        AddHandler dgwInvoices.KeyDown, AddressOf SuspendedGrids_KeyDown
    End Sub

    ''' <summary>
    ''' Builds the items grid menu once. Nothing happens when the grid is absent, which also keeps
    ''' the KeyDown and CellMouseDown handlers from being added twice.
    ''' </summary>
    Private Sub EnsureItemsContextMenu()
        If _itemsContextMenu IsNot Nothing OrElse dgwItems Is Nothing Then
            Return
        End If

        _itemsContextMenu = New ContextMenuStrip() With {
            .RightToLeft = RightToLeft.Yes,
            .ShowImageMargin = False
        }
        _itemsContextMenu.Items.Add(New ToolStripMenuItem("إضافة صنف", Nothing, Sub(sender, e) AddItemToSelectedInvoice()) With {.ShortcutKeyDisplayString = "Ins"})
        _itemsContextMenu.Items.Add(New ToolStripMenuItem("تعديل الكمية", Nothing, Sub(sender, e) ChangeSelectedItemQty()) With {.ShortcutKeyDisplayString = "F2"})
        _itemsContextMenu.Items.Add(New ToolStripMenuItem("حذف صنف", Nothing, Sub(sender, e) DeleteSelectedItem()) With {.ShortcutKeyDisplayString = "Ctrl+Del"})

        dgwItems.ContextMenuStrip = _itemsContextMenu
        AddHandler dgwItems.KeyDown, AddressOf SuspendedGrids_KeyDown

        ' Right-clicking a cell makes it current before the menu opens. GetSelectedItemRow reads
        ' CurrentRow, so without this the menu would act on the previously focused line rather
        ' than the clicked one.
        AddHandler dgwItems.CellMouseDown,
            Sub(sender, e)
                If e.Button = MouseButtons.Right AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                    dgwItems.CurrentCell = dgwItems.Rows(e.RowIndex).Cells(e.ColumnIndex)
                End If
            End Sub
    End Sub

    ''' <summary>
    ''' Shared by both grids. Insert (no modifiers) adds an item from either grid, while Ctrl+Delete
    ''' and F2 apply only when the items grid raised the event. Setting Handled stops the grid's own
    ''' handling of these keys.
    ''' </summary>
    Private Sub SuspendedGrids_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Insert AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            AddItemToSelectedInvoice()
        ElseIf sender Is dgwItems AndAlso e.KeyCode = Keys.Delete AndAlso e.Control Then
            e.Handled = True
            DeleteSelectedItem()
        ElseIf sender Is dgwItems AndAlso e.KeyCode = Keys.F2 AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            ChangeSelectedItemQty()
        End If
    End Sub

    ''' <summary>
    ''' Returns the focused items row, or Nothing when the grid is missing, has no current row, or
    ''' the current row is the blank new-row placeholder.
    ''' </summary>
    Private Function GetSelectedItemRow() As DataGridViewRow
        If dgwItems IsNot Nothing AndAlso dgwItems.CurrentRow IsNot Nothing AndAlso Not dgwItems.CurrentRow.IsNewRow Then
            Return dgwItems.CurrentRow
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts real item lines, leaving out the new-row placeholder.
    ''' </summary>
    Private Function CountItemRows() As Integer
        Dim count As Integer = 0
        For Each row As DataGridViewRow In dgwItems.Rows
            If Not row.IsNewRow Then
                count += 1
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Fills the processor user name and type from the open main menu's labels, or empty strings
    ''' when no main menu is open; the serial always comes from GetCurrentUserSerial.
    ''' </summary>
    Private Sub GetProcessorUser(ByRef userName As String, ByRef userType As String, ByRef userSerial As String)
        Dim frmMainMenu = GetOpenMainMenu()
        userName = If(frmMainMenu IsNot Nothing, frmMainMenu.lblUser.Text, "")
        userType = If(frmMainMenu IsNot Nothing, frmMainMenu.lblUserType.Text, "")
        userSerial = GetCurrentUserSerial()
    End Sub

    ''' <summary>
    ''' Reloads the suspended list and reselects the edited invoice so the items grid shows its
    ''' updated lines after an edit.
    ''' </summary>
    Private Sub AfterInvoiceItemsEdited(invoiceId As Integer)
        LoadSuspendedInvoices()
        SelectInvoiceRow(invoiceId)
    End Sub

    ''' <summary>
    ''' Adds a product line to the selected suspended invoice through frmPOS. Returns early when no
    ''' invoice is selected (id 0 or less) or when the edit policy refuses.
    ''' </summary>
    Private Sub AddItemToSelectedInvoice()
        Dim invoiceId As Integer = GetSelectedInvoiceId()
        If invoiceId <= 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة معلقة أولاً.", "إضافة صنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then
            Return
        End If

        ' The revision is captured before frmPOS opens, so it is the one the grid showed when the
        ' command started. It is passed along with the edit.
        Dim expectedRevision As Long? = _selectedInvoiceRevision
        Dim userName As String = ""
        Dim userType As String = ""
        Dim userSerial As String = ""
        GetProcessorUser(userName, userType, userSerial)

        ' The flag is cleared in Finally, so it never stays raised after an exception. The reload
        ' below runs whether the add succeeded, failed or was dismissed.
        _itemEditInProgress = True
        Try
            Try
                Using frmPOS As New frmPOS()
                    frmPOS.AddProductToSuspendedInvoiceDirectly(invoiceId, expectedRevision, Me, userName, userType, userSerial)
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, "إضافة صنف", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            _itemEditInProgress = False
        End Try

        AfterInvoiceItemsEdited(invoiceId)
    End Sub

    ''' <summary>
    ''' Changes the quantity of the focused line. Both an invoice and a non-placeholder item row are
    ''' required before the policy check runs.
    ''' </summary>
    Private Sub ChangeSelectedItemQty()
        Dim invoiceId As Integer = GetSelectedInvoiceId()
        Dim itemRow As DataGridViewRow = GetSelectedItemRow()
        If invoiceId <= 0 OrElse itemRow Is Nothing Then
            MessageBox.Show("اختار الصنف الأول.", "تعديل الكمية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then
            Return
        End If

        Dim expectedRevision As Long? = _selectedInvoiceRevision
        ' The row index and the id read from the hidden column are taken now, before the dialog,
        ' and frmPOS later uses them to locate the line.
        Dim lineRowIndex As Integer = itemRow.Index
        Dim lineId As Integer = CInt(Val(itemRow.Cells(ItemProductIdColumnName).Value))
        Dim currentQty As Decimal = CDec(Val(itemRow.Cells("colQty").Value))
        Dim itemName As String = Convert.ToString(itemRow.Cells("colItemName").Value)
        Dim unitText As String = Convert.ToString(itemRow.Cells("colUnitName").FormattedValue)

        _itemEditInProgress = True
        Try
            Dim newQty As Decimal? = PromptForItemQty(itemName, unitText, currentQty)
            ' Cancelling, or keeping the same number, returns from inside Try. Finally still
            ' clears the flag, but the reload below is skipped. Because the dialog rounds, a
            ' stored 2.6 shows as 3, and confirming it counts as a change.
            If Not newQty.HasValue OrElse newQty.Value = currentQty Then
                Return
            End If

            Dim userName As String = ""
            Dim userType As String = ""
            Dim userSerial As String = ""
            GetProcessorUser(userName, userType, userSerial)

            Try
                Using frmPOS As New frmPOS()
                    frmPOS.SetSuspendedInvoiceLineQtyDirectly(invoiceId, expectedRevision, Me, userName, userType, userSerial, lineRowIndex, lineId, newQty.Value)
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message, "تعديل الكمية", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            _itemEditInProgress = False
        End Try

        AfterInvoiceItemsEdited(invoiceId)
    End Sub

    ''' <summary>
    ''' Removes the focused line after confirmation. The confirmation text says the quantity returns
    ''' to stock and the deletion is recorded in the deleted suspended invoices report.
    ''' </summary>
    Private Sub DeleteSelectedItem()
        Dim invoiceId As Integer = GetSelectedInvoiceId()
        Dim itemRow As DataGridViewRow = GetSelectedItemRow()
        If invoiceId <= 0 OrElse itemRow Is Nothing Then
            MessageBox.Show("اختار الصنف الأول.", "حذف صنف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' With one line or fewer left, the whole invoice is sent through the invoice delete
        ' handler instead. This happens before the edit-policy check.
        If CountItemRows() <= 1 Then
            btnDelete_Click(btnDelete, EventArgs.Empty)
            Return
        End If

        If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then
            Return
        End If

        Dim expectedRevision As Long? = _selectedInvoiceRevision
        Dim lineRowIndex As Integer = itemRow.Index
        Dim lineId As Integer = CInt(Val(itemRow.Cells(ItemProductIdColumnName).Value))
        Dim itemName As String = Convert.ToString(itemRow.Cells("colItemName").Value)

        _itemEditInProgress = True
        Try
            ' No is the default button. Answering anything but Yes returns without reloading the
            ' grid.
            If MessageBox.Show("حذف الصنف «" & itemName & "» من الفاتورة المعلقة رقم " & GetInvoiceNumberForConfirmation(invoiceId) & "؟" & vbCrLf & "الكمية هترجع للمخزن، والحذف هيتسجل في تقرير الفواتير المعلقة المحذوفة.", "حذف صنف", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                Return
            End If

            Dim userName As String = ""
            Dim userType As String = ""
            Dim userSerial As String = ""
            GetProcessorUser(userName, userType, userSerial)

            Try
                Using frmPOS As New frmPOS()
                    frmPOS.RemoveSuspendedInvoiceLineDirectly(invoiceId, expectedRevision, Me, userName, userType, userSerial, lineRowIndex, lineId)
                End Using
            Catch ex As Exception
                ' Unlike the add and quantity paths, the full exception is also written to the
                ' perf trace log before the message is shown.
                OpenPerfTrace.LogLine("SuspendedEdit", "delete item failed: " & ex.ToString())
                MessageBox.Show(ex.Message, "حذف صنف", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Finally
            _itemEditInProgress = False
        End Try

        AfterInvoiceItemsEdited(invoiceId)
    End Sub

    ''' <summary>
    ''' Shows a modal quantity dialog and returns the chosen whole number, or Nothing if the user
    ''' cancels or closes it.
    ''' </summary>
    Private Function PromptForItemQty(productName As String, unitName As String, currentQty As Decimal) As Decimal?
        Using frm As New Form()
            frm.Text = "تعديل الكمية"
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.StartPosition = FormStartPosition.CenterParent
            frm.MinimizeBox = False
            frm.MaximizeBox = False
            frm.ShowInTaskbar = False
            frm.RightToLeft = RightToLeft.Yes
            frm.RightToLeftLayout = True
            frm.ClientSize = New Size(380, 150)
            frm.Font = New Font("Tahoma", 10)

            ' The unit is appended in parentheses only when its trimmed text is non-empty.
            Dim lblName As New Label With {
                .Text = productName & If(unitName.Trim() <> "", "  (" & unitName.Trim() & ")", ""),
                .AutoSize = False,
                .Location = New Point(12, 12),
                .Size = New Size(356, 40)
            }

            ' The starting value is rounded and clamped to the allowed 1–100000 range, so it can
            ' never throw on assignment. For example, 0 becomes 1, 250000 becomes 100000, and 2.5
            ' becomes 2 because Math.Round rounds halves to even.
            Dim nudQty As New NumericUpDown With {
                .Location = New Point(12, 60),
                .Width = 150,
                .DecimalPlaces = 0,
                .Minimum = 1,
                .Maximum = 100000,
                .Value = Math.Max(1D, Math.Min(100000D, Math.Round(currentQty)))
            }

            Dim btnOkay As New Button With {
                .Text = "موافق",
                .DialogResult = DialogResult.OK,
                .Location = New Point(180, 105),
                .Size = New Size(90, 32)
            }
            Dim btnCancel As New Button With {
                .Text = "إلغاء",
                .DialogResult = DialogResult.Cancel,
                .Location = New Point(278, 105),
                .Size = New Size(90, 32)
            }

            frm.Controls.AddRange(New Control() {lblName, nudQty, btnOkay, btnCancel})
            frm.AcceptButton = btnOkay
            frm.CancelButton = btnCancel

            ' When the dialog opens, all the text is selected so typing replaces the old quantity.
            AddHandler frm.Shown, Sub(sender, e) nudQty.Select(0, nudQty.Text.Length)

            If frm.ShowDialog(Me) <> DialogResult.OK Then
                Return Nothing
            End If

            Return CDec(nudQty.Value)
        End Using
    End Function

    ''' <summary>
    ''' Checks only the current invoice's box and clears every other row, then makes that row the
    ''' grid selection.
    ''' </summary>
    Private Sub SelectOnlyCurrentInvoice(sender As Object, e As EventArgs)
        Dim currentRow As DataGridViewRow = dgwInvoices.CurrentRow
        If currentRow Is Nothing OrElse currentRow.IsNewRow Then
            Return
        End If

        ' Commits any pending checkbox edit first, so the loop's values are not overwritten by an
        ' uncommitted cell.
        dgwInvoices.EndEdit()
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If Not row.IsNewRow Then
                row.Cells(InvoiceSelectedColumnName).Value = (row Is currentRow)
            End If
        Next

        SelectInvoiceGridRow(currentRow)
        ' The select-all button goes back to its select-all label, since the selection is no
        ' longer all rows.
        btnSelectAll.Text = "تحديد الكل"
    End Sub

    ''' <summary>
    ''' Prepares the items grid. It can be called more than once: each column is replaced or added
    ''' only when not already in the wanted form. Afterwards every column is read-only except expiry
    ''' and unit, which follow CanEditSuspendedItemUnits.
    ''' </summary>
    Private Sub ConfigureItemsGrid()
        If dgwItems Is Nothing Then
            Return
        End If

        dgwItems.ReadOnly = False
        dgwItems.EditMode = DataGridViewEditMode.EditOnEnter
        dgwItems.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgwItems.MultiSelect = False

        ' A non-combo expiry column is swapped for a combo column. The old display index is used
        ' as the insert position, capped at the column count.
        If dgwItems.Columns.Contains("colExpiry") AndAlso TypeOf dgwItems.Columns("colExpiry") IsNot DataGridViewComboBoxColumn Then
            Dim oldColumn As DataGridViewColumn = dgwItems.Columns("colExpiry")
            Dim displayIndex As Integer = oldColumn.DisplayIndex
            dgwItems.Columns.Remove(oldColumn)
            Dim expiryColumn As New DataGridViewComboBoxColumn() With {
                .Name = "colExpiry",
                .HeaderText = "الصلاحية",
                .DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton,
                .FlatStyle = FlatStyle.Flat,
                .Width = 95,
                .ReadOnly = False,
                .SortMode = DataGridViewColumnSortMode.NotSortable
            }
            expiryColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgwItems.Columns.Insert(Math.Min(displayIndex, dgwItems.Columns.Count), expiryColumn)
        End If

        ' The unit column keeps its index, width and display position when it is replaced by a
        ' combo. The display index is set after insertion and capped at the last column.
        If dgwItems.Columns.Contains("colUnitName") AndAlso TypeOf dgwItems.Columns("colUnitName") IsNot DataGridViewComboBoxColumn Then
            Dim oldColumn As DataGridViewColumn = dgwItems.Columns("colUnitName")
            Dim columnIndex As Integer = oldColumn.Index
            Dim displayIndex As Integer = oldColumn.DisplayIndex
            Dim columnWidth As Integer = oldColumn.Width
            dgwItems.Columns.Remove(oldColumn)
            Dim unitColumn As New DataGridViewComboBoxColumn() With {
                .Name = "colUnitName",
                .HeaderText = "الوحدة",
                .DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing,
                .FlatStyle = FlatStyle.Flat,
                .Width = columnWidth,
                .SortMode = DataGridViewColumnSortMode.NotSortable
            }
            unitColumn.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgwItems.Columns.Insert(Math.Min(columnIndex, dgwItems.Columns.Count), unitColumn)
            unitColumn.DisplayIndex = Math.Min(displayIndex, dgwItems.Columns.Count - 1)
        End If

        ' These are added as editable, but the loop below makes every column read-only anyway.
        EnsureItemsGridTextColumn(ItemBatchBalanceColumnName, "رصيد الباتش", 95, False)
        EnsureItemsGridTextColumn(ItemTotalBalanceColumnName, "الرصيد الإجمالي", 95, False)
        EnsureItemsGridHiddenColumn(ItemLineIdColumnName)
        EnsureItemsGridHiddenColumn(ItemProductIdColumnName)
        EnsureItemsGridHiddenColumn(ItemBarcodeColumnName)
        EnsureItemsGridHiddenColumn(ItemUnitFactorColumnName)
        EnsureItemsGridHiddenColumn(ItemBaseQtyColumnName)
        EnsureItemsGridHiddenColumn(ItemStoredExpiryColumnName)

        ' Locks every column first; the permission checks that follow then reopen only expiry and
        ' unit.
        For Each column As DataGridViewColumn In dgwItems.Columns
            column.ReadOnly = True
        Next

        Dim canEditUnits As Boolean = CanEditSuspendedItemUnits()
        Dim expiryComboColumn As DataGridViewComboBoxColumn =
            TryCast(If(dgwItems.Columns.Contains("colExpiry"), dgwItems.Columns("colExpiry"), Nothing), DataGridViewComboBoxColumn)

        If dgwItems.Columns.Contains("colExpiry") Then
            dgwItems.Columns("colExpiry").ReadOnly = Not canEditUnits
            dgwItems.Columns("colExpiry").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End If
        If expiryComboColumn IsNot Nothing Then
            ' Without edit permission, the drop-down button is also hidden, so the combo looks
            ' like plain text.
            expiryComboColumn.DisplayStyle = If(
                canEditUnits,
                DataGridViewComboBoxDisplayStyle.DropDownButton,
                DataGridViewComboBoxDisplayStyle.Nothing
            )
        End If
        Dim unitComboColumn As DataGridViewComboBoxColumn =
            TryCast(If(dgwItems.Columns.Contains("colUnitName"), dgwItems.Columns("colUnitName"), Nothing), DataGridViewComboBoxColumn)
        If unitComboColumn IsNot Nothing Then
            unitComboColumn.ReadOnly = Not canEditUnits
            unitComboColumn.DisplayStyle = If(
                canEditUnits,
                DataGridViewComboBoxDisplayStyle.DropDownButton,
                DataGridViewComboBoxDisplayStyle.Nothing
            )
        End If

        If dgwItems.Columns.Contains(ItemBatchBalanceColumnName) Then
            dgwItems.Columns(ItemBatchBalanceColumnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgwItems.Columns(ItemBatchBalanceColumnName).DefaultCellStyle.Format = "N2"
        End If
        If dgwItems.Columns.Contains(ItemTotalBalanceColumnName) Then
            dgwItems.Columns(ItemTotalBalanceColumnName).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgwItems.Columns(ItemTotalBalanceColumnName).DefaultCellStyle.Format = "N2"
        End If
        ' Column order: expiry at display position 7 (or last if fewer columns), followed by batch
        ' balance and then total balance. The last two read the display index of the column before
        ' them, so this order of assignments matters.
        If dgwItems.Columns.Contains("colExpiry") Then
            dgwItems.Columns("colExpiry").DisplayIndex = Math.Min(7, dgwItems.Columns.Count - 1)
        End If
        If dgwItems.Columns.Contains(ItemBatchBalanceColumnName) Then
            dgwItems.Columns(ItemBatchBalanceColumnName).DisplayIndex = Math.Min(dgwItems.Columns("colExpiry").DisplayIndex + 1, dgwItems.Columns.Count - 1)
        End If
        If dgwItems.Columns.Contains(ItemTotalBalanceColumnName) Then
            dgwItems.Columns(ItemTotalBalanceColumnName).DisplayIndex = Math.Min(dgwItems.Columns(ItemBatchBalanceColumnName).DisplayIndex + 1, dgwItems.Columns.Count - 1)
        End If
        If dgwItems.Columns.Contains("colItemName") Then
            dgwItems.Columns("colItemName").MinimumWidth = 220
        End If

        dgwItems.ScrollBars = ScrollBars.Both
    End Sub

    ''' <summary>
    ''' Creates the column, or updates and shows an existing one with the same name, so repeated
    ''' setup calls never add duplicates.
    ''' </summary>
    Private Sub EnsureItemsGridTextColumn(columnName As String, headerText As String, width As Integer, isReadOnly As Boolean)
        If dgwItems.Columns.Contains(columnName) Then
            With dgwItems.Columns(columnName)
                .HeaderText = headerText
                .Width = width
                .ReadOnly = isReadOnly
                .Visible = True
            End With
            Return
        End If

        Dim column As New DataGridViewTextBoxColumn() With {
            .Name = columnName,
            .HeaderText = headerText,
            .Width = width,
            .ReadOnly = isReadOnly
        }
        dgwItems.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Hidden columns hold per-line data such as ids, barcode, unit factor, base quantity and
    ''' stored expiry. An existing one is just hidden again.
    ''' </summary>
    Private Sub EnsureItemsGridHiddenColumn(columnName As String)
        If dgwItems.Columns.Contains(columnName) Then
            dgwItems.Columns(columnName).Visible = False
            Return
        End If

        Dim column As New DataGridViewTextBoxColumn() With {
            .Name = columnName,
            .Visible = False
        }
        dgwItems.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Builds the fleet button once, hidden. Whatever later shows it decides when it becomes
    ''' visible.
    ''' </summary>
    Private Sub EnsureFleetButton()
        If btnFleet IsNot Nothing Then
            Return
        End If

        btnFleet = New Button() With {
            .Name = "btnFleet",
            .BackColor = Color.Teal,
            .FlatStyle = FlatStyle.Flat,
            .Font = New Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte)),
            .ForeColor = Color.White,
            .Location = New Point(743, 11),
            .Size = New Size(157, 35),
            .Text = "شاشة الفليت",
            .Anchor = AnchorStyles.Right,
            .Visible = False
        }
        pnlFooter.Controls.Add(btnFleet)
        AddHandler btnFleet.Click, AddressOf btnFleet_Click
    End Sub

    ''' <summary>
    ''' Any change of delivery employee filter triggers the automatic search.
    ''' </summary>
    Private Sub DeliveryEmployeeFilterChanged(sender As Object, e As EventArgs) Handles cmbDeliveryEmployeeFilter.SelectedIndexChanged
        TriggerAutoSearch()
    End Sub

    ''' <summary>
    ''' Applies the configured default invoice period to the date filters. Unless forced, it does
    ''' nothing when the period equals the one applied last time.
    ''' </summary>
    Private Sub ApplyConfiguredInvoicePeriod(Optional force As Boolean = False)

        Dim defaultPeriod As String = InvoicePeriodSettings.GetInvoiceDefaultPeriod(True)

        If Not force AndAlso defaultPeriod = appliedInvoiceDefaultPeriod Then
            Return
        End If

        ' The loading flag is restored to its earlier value rather than cleared, so a caller that
        ' already raised it, such as ResetForm, keeps it raised.
        Dim oldLoading = _isFilterLoading
        _isFilterLoading = True

        Try
            dtpDateFrom.Value = InvoicePeriodSettings.GetInvoiceInitialDateFrom(cs, defaultPeriod)

            ' End of today: midnight tomorrow minus one second, which gives 23:59:59 today.
            dtpDateTo.Value = Today.Date.AddDays(1).AddSeconds(-1)

            ' The period "All" turns the date filter off, disables both pickers and relabels the
            ' from-date as all dates.
            useInvoiceDateFilter = (defaultPeriod <> "All")
            dtpDateFrom.Enabled = useInvoiceDateFilter
            dtpDateTo.Enabled = useInvoiceDateFilter
            lblDateFrom.Text = If(useInvoiceDateFilter, "من تاريخ", "كل التواريخ")

            ' ✅ احفظ آخر مرة اتطبق فيها
            appliedInvoiceDefaultPeriod = defaultPeriod
        Finally
            _isFilterLoading = oldLoading
        End Try

    End Sub



    ''' <summary>
    ''' Restores every filter to its default with the loading flag raised, then enables the timer
    ''' and runs one search.
    ''' </summary>
    Public Sub ResetForm()
        _isFilterLoading = True
        ApplyConfiguredInvoicePeriod(True)
        txtInvoiceNoFilter.Text = ""
        txtCustomerNameFilter.Text = ""
        ' The setting is in seconds and the timer works in milliseconds; for example 30 becomes
        ' 30000.
        _autoSearchTimer.Interval = AppRuntimeSettings.GetSuspendedInvoicesAutoSearchIntervalSeconds() * 1000
        chkAutoSearch.Checked = AppRuntimeSettings.GetSuspendedInvoicesAutoSearchEnabled()
        If cmbWarehouseFilter.Items.Count > 0 Then
            Try
                ' Prefers the default sale warehouse; if that throws, it falls back to the first
                ' entry.
                WarehouseHelper.SelectDefaultWarehouseInCombo(cmbWarehouseFilter, cs, "Sale")
            Catch
                cmbWarehouseFilter.SelectedIndex = 0
            End Try
        End If
        If cmbPaymentMethodFilter.Items.Count > 0 Then
            ' In AllExceptCredit mode the payment filter is cleared with Nothing; otherwise it is
            ' set to 2.
            If SalesSuspendPolicy.GetSalesSuspendMode(cs) = SalesSuspendMode.AllExceptCredit Then
                SelectPaymentMethodFilter(Nothing)
            Else
                SelectPaymentMethodFilter(2)
            End If
        End If
        If cmbDeliveryEmployeeFilter IsNot Nothing AndAlso cmbDeliveryEmployeeFilter.Items.Count > 0 Then
            cmbDeliveryEmployeeFilter.SelectedIndex = 0
        End If
        ResetDeliveryStatusFilter()
        _isFilterLoading = False

        ' Timer state is applied only after all filters are set and the flag is lowered, and the
        ' first search follows.
        _autoSearchSettingsLoaded = True
        _autoSearchTimer.Enabled = chkAutoSearch.Checked


        LoadSuspendedInvoices()
    End Sub

    Private Sub frmSuspendedSalesInvoices_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skipped in the designer so no database or settings access runs at design time.
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            Exit Sub
        End If

        ' The combos must be filled before ResetForm, which selects their default entries.
        LoadWarehouseFilter()
        BindPaymentMethodFilter()
        BindDeliveryEmployeeFilter()
        ResetForm()
    End Sub

    ''' <summary>
    ''' Makes sure the warehouse schema exists before filling the filter combo. Any failure is shown
    ''' as a message, and the form still loads.
    ''' </summary>
    Private Sub LoadWarehouseFilter()

        Try
            WarehouseHelper.EnsureWarehouseSchema(cs)
            WarehouseHelper.LoadWarehousesIntoFilterCombo(cmbWarehouseFilter, cs, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub
End Class
