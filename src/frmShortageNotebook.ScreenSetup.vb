' Builds the shortage notebook screen once per form: on first load it checks the notebook schema,
' then sets up the grid, filters, colour menu and details popup, and finally calls Reset. The grid
' is read-only except for the ordered-from-supplier checkbox column. Ticking that column saves the
' row straight away through ShortageNotebookHelper and copies the result into the hidden grid
' columns and the details panel. The setup routines place their header controls relative to each
' other, so they must run in the order InitializeScreen and ConfigureGrid call them. Each setup
' routine checks whether its control already has a parent, so it adds controls and handlers only
' once.
Imports Sales_and_Inventory_System.ModCS

Partial Public Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private Sub frmShortageNotebook_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The flag stops a second Load from adding controls and handlers again.
        If screenInitialized Then
            Exit Sub
        End If

        ' If the schema check fails, the form stays blank and screenInitialized stays False, so a
        ' later Load tries again.
        If Not ShortageNotebookHelper.EnsureShortageNotebookSchema(cs) Then
            Exit Sub
        End If

        ' The flag is set only after setup finishes; if InitializeScreen throws, the next Load
        ' repeats the setup.
        InitializeScreen()
        screenInitialized = True
    End Sub

    Private Sub InitializeScreen()
        ' The grid is configured first because SetupDetailsToggle (called from ConfigureGrid)
        ' needs the context menu, and Reset runs last, after every filter combo has been filled.
        ConfigureGrid()
        LoadWarehouseFilter()
        LoadCategoryFilter()
        LoadStockStateFilter()
        EnsureCategoryPopupHost()
        RegisterCategoryPopupDismissHandlers(Me)
        [Reset]()
    End Sub

    Private Sub ConfigureGrid()
        ' These grid-level settings are partly overridden further down, where ReadOnly is set back
        ' to False so that one column can be edited.
        dgwShortage.AutoGenerateColumns = False
        dgwShortage.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgwShortage.MultiSelect = False
        dgwShortage.AllowUserToAddRows = False
        dgwShortage.AllowUserToDeleteRows = False
        dgwShortage.ReadOnly = True

        For Each column As DataGridViewColumn In dgwShortage.Columns
            column.SortMode = DataGridViewColumnSortMode.Automatic
        Next

        ' "0.00" always shows two decimals, so 3.456 appears as 3.46 and 5 appears as 5.00.
        colCurrentQty.DefaultCellStyle.Format = "0.00"
        colReorderPoint.DefaultCellStyle.Format = "0.00"
        colSalesPeriodQty.DefaultCellStyle.Format = "0.00"
        colAvgDailyConsumption.DefaultCellStyle.Format = "0.00"
        colRequestedQty.DefaultCellStyle.Format = "0.00"
        colReceivedQty.DefaultCellStyle.Format = "0.00"
        colPendingQty.DefaultCellStyle.Format = "0.00"
        colCreatedAt.DefaultCellStyle.Format = "dd/MM/yyyy HH:mm"
        ' The array literal lists the seven numeric columns so that both their cells and their
        ' headers are centred.
        For Each numeric As DataGridViewTextBoxColumn In {colCurrentQty, colReorderPoint, colSalesPeriodQty, colAvgDailyConsumption, colRequestedQty, colReceivedQty, colPendingQty}
            numeric.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            numeric.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        Next

        colProductCode.HeaderText = "كود الصنف"
        colProductName.HeaderText = "اسم الصنف"
        ' This column is bound to the Barcode field despite its name, and its header is set to
        ' match.
        colProductCategory.DataPropertyName = "Barcode"
        colProductCategory.HeaderText = "الكود الدولي"
        colCurrentQty.HeaderText = "الرصيد الحالي"
        colAvgDailyConsumption.HeaderText = "معدل البيع"
        colRequestedQty.HeaderText = "الكمية المطلوبة"

        'Technical columns:
        colReason.Visible = False
        colWarehouseName.Visible = False
        colReorderPoint.Visible = False
        colSalesPeriodQty.Visible = False
        colOrderedFromSupplier.Visible = False
        colReceivedQty.Visible = False
        colPendingQty.Visible = False
        colSupplierName.Visible = False
        colSourceForm.Visible = False
        colCreatedAt.Visible = False
        ' FillWeight values are relative to each other: when the columns fill the grid width, the
        ' name column (180) gets about 2.5 times the width of the code column (70).
        colProductCode.FillWeight = 70
        colProductName.FillWeight = 180
        colProductCategory.FillWeight = 95
        colCurrentQty.FillWeight = 75
        colAvgDailyConsumption.FillWeight = 75
        colRequestedQty.FillWeight = 75

        'colOrderedFromSupplier اصبح العمود الوحيد القابل للكتابه على الشبكه
        'ليستوعب تعليم الصنف بأنه تم طلبه من داخل الشبكه مباشرة.
        dgwShortage.ReadOnly = False
        For Each col As DataGridViewColumn In dgwShortage.Columns
            col.ReadOnly = True
        Next

        'Re-expose only the interactive columns we allow edits on.
        colOrderedFromSupplier.Visible = True
        colOrderedFromSupplier.ReadOnly = False
        colOrderedFromSupplier.HeaderText = "تم طلبه"
        colOrderedFromSupplier.FillWeight = 55

        ' The context menu must be built before SetupDetailsToggle, which adds its item only when
        ' gridContextMenu already exists.
        BuildGridContextMenu()
        SetupOrderedFilter()
        SetupDetailsToggle()
        'ترتيب الاعمدة بالسحب والافلات + حفظ ترتيب المستخدم.
        dgwShortage.AllowUserToOrderColumns = True
        ' The storage key and the names of the id and flag columns are passed on. ConfigureGrid
        ' itself never sets the visibility of these six columns.
        GridLayoutStore.Attach(dgwShortage, "ShortageNotebook.Grid",
                               {"colProductID", "colEntryID", "colWarehouseID",
                                "colIsNoStock", "colIsReachedReorder", "colHasNotebookEntry"})
    End Sub

    'إضافة فلتر «تم طلبه» (لم يتم طلبه / تم طلبه) إلى الشريط العلوي بجوار بقية
    'الفلاتر.
    Private Sub SetupOrderedFilter()
        ' Once the combo has a parent it has already been placed in the header, so this block runs
        ' only on the first call.
        If cmbOrderedFilter.Parent IsNot Nothing Then
            Exit Sub
        End If

        cmbOrderedFilter.Font = New Font("Microsoft Sans Serif", 9.0!, FontStyle.Bold)
        lblOrderedFilter.Font = New Font("Microsoft Sans Serif", 9.0!, FontStyle.Bold)
        ' The item positions are the filter values: GetOrderedFilter returns SelectedIndex
        ' directly, so changing the order of these items changes what the filter means.
        cmbOrderedFilter.Items.AddRange(New Object() {CategoryFilterAllText, "لم يتم طلبه", "تم طلبه"})
        cmbOrderedFilter.SelectedIndex = 0

        pnlHeader.Controls.Add(cmbOrderedFilter)
        pnlHeader.Controls.Add(lblOrderedFilter)
        ' The combo goes at x=8 and is centred vertically. For example, a 40-pixel header and a
        ' 21-pixel combo give (40-21)\2 = 9. Math.Max keeps the top at 0 when the header is
        ' shorter than the control.
        cmbOrderedFilter.Location = New Point(8, Math.Max(0, (pnlHeader.Height - cmbOrderedFilter.Height) \ 2))
        lblOrderedFilter.Location = New Point(cmbOrderedFilter.Right + 6, Math.Max(0, (pnlHeader.Height - lblOrderedFilter.PreferredHeight) \ 2))
        cmbOrderedFilter.BringToFront()
        lblOrderedFilter.BringToFront()

        'قائمة منسدلة صغيرة لإظهار او اخفاء (تلوين) فئات معيّنة من الاصناف داخل
        'الشبكة، بدلا من ألوان الخلفية الثابتة.
        SetupColorMenu()

        ' Every change of the ordered filter reloads through Reset.
        AddHandler cmbOrderedFilter.SelectedIndexChanged, Sub()
                                                              [Reset]()
                                                          End Sub
        AddHandler dgwShortage.CurrentCellDirtyStateChanged, AddressOf CompleteGridEditCommit
        AddHandler dgwShortage.CellValueChanged, AddressOf OrderedCell_ValueChanged
    End Sub

    ''' <summary>
    ''' The parent check stops the button and menu from being added twice.
    ''' </summary>
    Private Sub SetupColorMenu()
        If btnColors.Parent IsNot Nothing Then
            Exit Sub
        End If

        btnColors.Font = New Font("Microsoft Sans Serif", 9.0!, FontStyle.Bold)
        btnColors.FlatAppearance.BorderColor = Color.White
        pnlHeader.Controls.Add(btnColors)
        btnColors.Location = New Point(lblOrderedFilter.Right + 18, Math.Max(0, (pnlHeader.Height - btnColors.Height) \ 2))
        btnColors.BringToFront()

        Dim colorMenu As New ContextMenuStrip() With {
            .RightToLeft = RightToLeft.Yes
        }
        ' The four checkboxes stay as the state holders but are hidden. Each gets a matching menu
        ' item, in the same order as the array at the Opening handler. That handler matches items
        ' to checkboxes by index, so both arrays must list the checkboxes in the same order.
        For Each colorCheck As CheckBox In {chkColorNoStock, chkColorReorder, chkColorManual, chkColorCombined}
            colorCheck.Visible = False
            Dim colorItem As New ToolStripMenuItem(colorCheck.Text) With {
                .CheckOnClick = True,
                .ForeColor = colorCheck.ForeColor
            }
            AddHandler colorItem.CheckedChanged, Sub()
                                                     ' Each lambda captures its own checkbox and item
                                                     ' from this loop pass, so ticking an item changes
                                                     ' only its own checkbox.
                                                     colorCheck.Checked = colorItem.Checked
                                                 End Sub
            colorMenu.Items.Add(colorItem)
        Next

        ' Before the menu shows, each item is refreshed from its checkbox, so changes made to the
        ' checkboxes elsewhere are reflected.
        AddHandler colorMenu.Opening, Sub()
                                          Dim colorChecks As CheckBox() = {chkColorNoStock, chkColorReorder, chkColorManual, chkColorCombined}
                                          For i As Integer = 0 To colorChecks.Length - 1
                                              DirectCast(colorMenu.Items(i), ToolStripMenuItem).Checked = colorChecks(i).Checked
                                          Next
                                      End Sub
        AddHandler colorMenu.Closing, Sub(sender As Object, e As ToolStripDropDownClosingEventArgs)
                                          ' Cancelling closes caused by item clicks keeps the menu
                                          ' open, so several colour options can be toggled in one
                                          ' visit.
                                          If e.CloseReason = ToolStripDropDownCloseReason.ItemClicked Then
                                              e.Cancel = True
                                          End If
                                      End Sub
        AddHandler btnColors.Click, Sub()
                                        ' The menu opens just below the button's bottom-left
                                        ' corner.
                                        colorMenu.Show(btnColors, New Point(0, btnColors.Height))
                                    End Sub
    End Sub

    Private Function GetOrderedFilter() As Integer
        ' When nothing is selected, the result is treated as OrderedFilterAll; otherwise it is the
        ' item index as added in SetupOrderedFilter.
        If cmbOrderedFilter.SelectedIndex < 0 Then
            Return OrderedFilterAll
        End If

        Return cmbOrderedFilter.SelectedIndex
    End Function

    'Persist the "ordered from supplier" checkbox directly from the grid through
    'the shared save helper.
    Private Sub OrderedCell_ValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        ' orderedSaving blocks re-entry while a save is running. Header-row events (RowIndex -1)
        ' and changes in other columns are ignored.
        If orderedSaving OrElse e.RowIndex < 0 OrElse e.ColumnIndex <> colOrderedFromSupplier.Index Then
            Exit Sub
        End If

        Dim orderedCell As DataGridViewCell = dgwShortage.CurrentCell
        ' Only a change on the current cell counts as a user edit, so values written into other
        ' rows by code never trigger a save.
        If orderedCell Is Nothing OrElse orderedCell.RowIndex <> e.RowIndex OrElse orderedCell.ColumnIndex <> e.ColumnIndex Then
            Exit Sub
        End If

        Dim row As DataGridViewRow = dgwShortage.Rows(e.RowIndex)
        ' Val turns a blank or non-numeric cell into 0, so rows without a product id are skipped.
        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then
            Exit Sub
        End If

        Dim isOrdered As Boolean = ConvertCellToBoolean(row.Cells(e.ColumnIndex).Value)
        Dim rowWarehouseId As Integer = CInt(Val(row.Cells("colWarehouseID").Value))
        ' The row's own warehouse wins when it is positive; otherwise the warehouse selected in
        ' cmbWarehouse is used, which may be Nothing.
        Dim warehouseId As Integer? = If(rowWarehouseId > 0, New Integer?(rowWarehouseId), WarehouseHelper.GetSelectedWarehouseId(cmbWarehouse))

        orderedSaving = True
        Try
            ' Blank numeric cells become 0 through Val. A blank source form is replaced by the
            ' fixed screen name. The ninth argument is always True from this path.
            Dim entryId As Integer = ShortageNotebookHelper.SaveShortageNotebookEntry(
                cs,
                productId,
                GetCellText(row, "colProductCode"),
                GetCellText(row, "colProductName"),
                warehouseId,
                GetCellText(row, "colWarehouseName"),
                ConvertCellToBoolean(row.Cells("colIsNoStock").Value),
                ConvertCellToBoolean(row.Cells("colIsReachedReorder").Value),
                True,
                CDec(Val(row.Cells("colCurrentQty").Value)),
                CDec(Val(row.Cells("colReorderPoint").Value)),
                CDec(Val(row.Cells("colAvgDailyConsumption").Value)),
                isOrdered,
                CDec(Val(row.Cells("colRequestedQty").Value)),
                CDec(Val(row.Cells("colReceivedQty").Value)),
                GetCellText(row, "colSupplierName"),
                GetCellText(row, "colNotes"),
                ShortageNotebookHelper.GetShortageNotebookCurrentUserName(),
                If(GetCellText(row, "colSourceForm") <> "", GetCellText(row, "colSourceForm"), "كشكول النواقص"),
                GetCellText(row, "colSourceDocumentNo"))

            ' A non-positive id means the save failed, so the row is reloaded through SearchData
            ' to drop the unsaved tick. This Exit Sub still runs the Finally block but skips the
            ' filter refresh below.
            If entryId <= 0 Then
                MessageBox.Show("تعذر حفظ «تم طلبه» للصنف.",
                                "كشكول النواقص", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SearchData(productId, 0)
                Exit Sub
            End If

            ' The returned id and the has-entry flag are written into the hidden columns so that
            ' the row reflects the saved entry.
            row.Cells("colEntryID").Value = entryId
            row.Cells("colHasNotebookEntry").Value = True

            Dim currentRow As DataGridViewRow = dgwShortage.CurrentRow
            If currentRow IsNot Nothing AndAlso row.Index = currentRow.Index Then
                ' detailsLoading is raised while the details checkbox is set, so the change is
                ' marked as a load rather than a user edit.
                detailsLoading = True
                chkOrdered.Checked = isOrdered
                detailsLoading = False
                btnCloseEntry.Enabled = True
            End If
        Catch ex As Exception
            MessageBox.Show("تعذر حفظ «تم طلبه» للصنف." & vbCrLf & ex.Message,
                            "كشكول النواقص", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Cleared in Finally so that an exception or an early exit never leaves saving
            ' blocked.
            orderedSaving = False
        End Try

        'لتحديث قيمة عمود «تم طلبه» على الشبكة.
        If GetOrderedFilter() <> OrderedFilterAll Then
            ' With a filter active, the row may no longer match it. The reload is posted with
            ' BeginInvoke so that it runs after the grid has finished handling this cell event.
            BeginInvoke(New MethodInvoker(Sub()
                                              SearchData(0, 0)
                                          End Sub))
        End If
    End Sub

    'Hide the bulky details fields (ordered/supplier/notes) inside a collapsible
    'popup so the grid only shows the compact columns. The toggle button sits at
    'the top-left corner of the grid area, a double-click on a row opens the
    'panel, and Escape closes it.
    Private Sub SetupDetailsToggle()
        ' The toggle button's parent marks that setup is done, so handlers are not attached twice.
        If btnToggleDetails.Parent IsNot Nothing Then
            Exit Sub
        End If

        pnlDetails.Visible = False
        ' The panel is undocked and anchored to the top, bottom and left, so it floats over the
        ' grid as a popup instead of taking layout space.
        pnlDetails.Dock = DockStyle.None
        pnlDetails.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        pnlDetails.BorderStyle = BorderStyle.FixedSingle
        CompactDetailsPanel()

        btnToggleDetails.Font = New Font(Font.FontFamily, 9.0!, FontStyle.Bold)
        btnToggleDetails.FlatAppearance.BorderSize = 0
        pnlContent.Controls.Add(btnToggleDetails)
        btnToggleDetails.Location = New Point(2, 2)
        btnToggleDetails.Anchor = AnchorStyles.Top Or AnchorStyles.Left
        btnToggleDetails.BringToFront()

        AddHandler btnToggleDetails.Click, Sub()
                                               SetDetailsVisible(Not pnlDetails.Visible)
                                           End Sub

        AddHandler dgwShortage.CellDoubleClick, Sub(sender As Object, e As DataGridViewCellEventArgs)
                                                    ' Double-clicks on the ordered column are excluded
                                                    ' so that clicking the checkbox quickly does not
                                                    ' open the popup.
                                                    If e.RowIndex >= 0 AndAlso Not e.ColumnIndex = colOrderedFromSupplier.Index Then
                                                        SetDetailsVisible(True)
                                                    End If
                                                End Sub

        AddHandler pnlContent.Resize, Sub()
                                          ' Each resize reruns CompactDetailsPanel. Its
                                          ' restructuring part runs only once, but the notes
                                          ' alignment is recomputed every time.
                                          CompactDetailsPanel()
                                      End Sub

        'Expose the details popup from the right-click grid menu as well.
        If gridContextMenu IsNot Nothing Then
            Dim menuOpen As New ToolStripMenuItem("متابعة الصنف")
            AddHandler menuOpen.Click, Sub()
                                           SetDetailsVisible(True)
                                       End Sub
            ' Inserted at index 0 so that it is the first entry of the context menu.
            gridContextMenu.Items.Insert(0, menuOpen)
        End If

        AddHandler KeyDown, Sub(sender As Object, e As KeyEventArgs)
                                If e.KeyCode = Keys.Escape AndAlso pnlDetails.Visible Then
                                    SetDetailsVisible(False)
                                    e.Handled = True
                                End If
                            End Sub
        ' KeyPreview lets the form see Escape before the focused control does.
        KeyPreview = True
    End Sub

    'Move the details fields into a scrollable area and the save/close buttons
    'into a bar at the bottom of the popup.
    Private Sub CompactDetailsPanel()
        ' This block runs only the first time: after the move, btnSaveEntry's parent is the
        ' actions bar, not pnlDetails.
        If btnSaveEntry.Parent Is pnlDetails Then
            Dim flow As New Panel() With {
                .Dock = DockStyle.Fill,
                .AutoScroll = True
            }
            Dim actions As New Panel() With {
                .Dock = DockStyle.Bottom,
                .Height = btnSaveEntry.Height + 12
            }

            Dim detailControls As New List(Of Control)
            ' The controls are copied to a list first, because moving a control to another parent
            ' removes it from pnlDetails.Controls while that collection is being looped over.
            For Each movedControl As Control In pnlDetails.Controls
                detailControls.Add(movedControl)
            Next
            For Each movedControl As Control In detailControls
                If movedControl Is btnSaveEntry OrElse movedControl Is btnCloseEntry Then
                    actions.Controls.Add(movedControl)
                    ' Centres each button vertically in the bar, which is 12 pixels taller than
                    ' the save button.
                    movedControl.Top = (actions.Height - movedControl.Height) \ 2
                Else
                    flow.Controls.Add(movedControl)
                End If
            Next
            ' Scrolling moves to the inner fill panel, so the outer panel stops scrolling and the
            ' button bar stays visible.
            pnlDetails.AutoScroll = False
            pnlDetails.Controls.Add(actions)
            pnlDetails.Controls.Add(flow)
            ' Docking is laid out from the back of the z-order to the front. Bringing the Fill
            ' panel to the front makes it take only the space left above the Bottom bar.
            flow.BringToFront()
        End If

        'Align the notes row's two lines horizontally so the value no longer sits
        'one line lower than its label.
        Dim notesTop As Integer = lblNotes.Top - Math.Max(0, (txtNotes.Height - lblNotes.Height) \ 2)
        txtNotes.Top = notesTop
        ' The text box fills the space up to 6 pixels before the label but is never narrower than
        ' 120. For example, label Left 300 and text box Left 10 give a width of 284.
        txtNotes.Width = Math.Max(120, lblNotes.Left - txtNotes.Left - 6)
    End Sub

End Class
