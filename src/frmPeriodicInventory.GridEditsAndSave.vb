' Handles edits in the periodic inventory audit grid and saves the audit to SQL Server. The cell
' and key handlers keep each row's quantity, base quantity, difference, expiry, price and barcode
' consistent and mark the form dirty. Bulk helpers zero or remove resolved rows. SaveAudit checks
' the rows, keeps only real changes for a final save, then in one transaction writes the header,
' replaces the details and the stock movements under the reference "PIAUD-" plus the audit id, and
' applies the rows to stock when asked. After commit it recaptures the row and header baselines,
' so later edits are measured against the saved state.
Imports System.Data.SqlClient

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Routes a committed cell change by column name. While _isChangingAuditUnit is set, every
    ''' change is ignored, so cells written during a unit change do not re-enter this handler.
    ''' </summary>
    Private Sub dgwAudit_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgwAudit.CellValueChanged
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        Dim row = dgwAudit.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow Then Return
        If _isChangingAuditUnit Then Return

        Dim columnName = dgwAudit.Columns(e.ColumnIndex).Name
        If columnName = "colUnitName" Then
            Dim unitLevel = 0
            If row.Cells("colUnitName").Value IsNot Nothing Then
                ' The unit cell's value is read as an integer level. A value that is empty or not
                ' numeric leaves the level at 0, and ApplyAuditUnitChange still receives it.
                Integer.TryParse(row.Cells("colUnitName").Value.ToString(), unitLevel)
            End If
            ApplyAuditUnitChange(row, unitLevel)
        ElseIf columnName = "colNewQty" Then
            ' The base quantity is synced before the difference is recalculated. The difference
            ' itself compares only colNewQty with colCurrentQty.
            SyncAuditRowNewQtyBase(row)
            UpdateDifferenceForRow(row)
            MarkAuditDirty()
        ElseIf columnName = "colNewExpiry" Then
            ' Only a changed text is written back: Mono raises CellValueChanged for an equal value too.
            Dim expiry = NormalizeExpiryText(row.Cells("colNewExpiry").Value)
            If Not Equals(row.Cells("colNewExpiry").Value, expiry) Then row.Cells("colNewExpiry").Value = expiry
            MarkAuditDirty()
        ElseIf columnName = "colSellingPrice" Then
            UpdateAuditRowBaseSellingPrice(row)
            ' Repaints the whole row, not only the price cell that was edited.
            dgwAudit.InvalidateRow(e.RowIndex)
            MarkAuditDirty()
        ElseIf columnName = "colBarcode" Then
            ' While the code is writing the barcode cell itself, the change is ignored so the
            ' assignment does not run again.
            If _isUpdatingBarcodeCell Then Return
            ' A failed assignment leaves the form's dirty flag untouched and sends focus back to
            ' the barcode cell.
            If TryApplyRowBarcodeAssignment(row, True) Then
                MarkAuditDirty()
            Else
                FocusBarcodeCell(row)
            End If
        ElseIf columnName = "colCategory" Then
            MarkAuditDirty()
        End If
    End Sub

    ''' <summary>
    ''' Only the expiry column is checked when editing ends. The save path calls the same validator
    ''' with True as its third argument instead of False.
    ''' </summary>
    Private Sub dgwAudit_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgwAudit.CellEndEdit
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If dgwAudit.Columns(e.ColumnIndex).Name <> "colNewExpiry" Then Return

        Dim row = dgwAudit.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow Then Return

        ValidateAuditRowExpiry(row, True, False)
    End Sub

    Private Sub dgwAudit_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgwAudit.CurrentCellDirtyStateChanged
        ' Combo box cells commit as soon as a value is picked, so CellValueChanged fires at once.
        ' Without this, a unit change would apply only after the user left the cell.
        If dgwAudit.IsCurrentCellDirty AndAlso TypeOf dgwAudit.CurrentCell Is DataGridViewComboBoxCell Then
            dgwAudit.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub dgwAudit_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgwAudit.DataError
        ' Grid parse and format errors are dropped silently, with no exception dialog.
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Difference = new minus current, rounded to 4 places and shown without trailing zeros.
    ''' Example: current 12.5 and new 10 give "-2.5".
    ''' </summary>
    Private Sub UpdateDifferenceForRow(row As DataGridViewRow)
        Dim currentQty = GetCellDecimal(row, "colCurrentQty")
        Dim newQty = GetCellDecimal(row, "colNewQty")
        row.Cells("colDifference").Value = Math.Round(newQty - currentQty, 4).ToString("0.####")
    End Sub

    ''' <summary>
    ''' Every row with a product id above zero gets a new quantity of 0. Val returns 0 for empty or
    ''' non-numeric ids, so unresolved rows are skipped.
    ''' </summary>
    Private Sub SetAllResolvedRowsNewQtyToZero()
        If _isReadOnlyMode OrElse dgwAudit Is Nothing Then Return

        ' Commits any open edit first, so a pending value cannot overwrite the zeros afterwards.
        dgwAudit.EndEdit()

        Dim changed = False
        For Each row As DataGridViewRow In dgwAudit.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) <= 0 Then Continue For

            row.Cells("colNewQty").Value = "0"
            row.Cells("colNewQtyBase").Value = "0"
            UpdateDifferenceForRow(row)
            changed = True
        Next

        If changed Then MarkAuditDirty()
    End Sub

    Private Sub DeleteResolvedRowsWithZeroNewQty()
        If _isReadOnlyMode OrElse dgwAudit Is Nothing Then Return

        dgwAudit.EndEdit()

        Dim changed = False
        ' Walks backwards so that RemoveAt does not shift the indexes still to be visited.
        For i = dgwAudit.Rows.Count - 1 To 0 Step -1
            Dim row = dgwAudit.Rows(i)
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) <= 0 Then Continue For
            ' Compares after rounding to 4 places, so 0.00004 counts as zero and the row is
            ' removed.
            If Math.Round(GetCellDecimal(row, "colNewQty"), 4) <> 0 Then Continue For

            dgwAudit.Rows.RemoveAt(i)
            changed = True
        Next

        ' Keeps at least one row in the grid for data entry.
        If dgwAudit.Rows.Count = 0 Then AddEmptyAuditRow()
        If changed Then
            UpdateItemsCount()
            MarkAuditDirty()
        End If
    End Sub

    Private Sub dgwAudit_KeyDown(sender As Object, e As KeyEventArgs) Handles dgwAudit.KeyDown
        If dgwAudit.CurrentCell Is Nothing Then Return

        ' Ctrl+Delete removes the current row after committing the open edit.
        If e.Control AndAlso e.KeyCode = Keys.Delete Then
            e.SuppressKeyPress = True
            e.Handled = True
            dgwAudit.EndEdit()
            DeleteCurrentAuditRow()
            Return
        End If

        If e.KeyCode = Keys.Enter Then
            ' While a scanner is detected, Enter is swallowed completely and no cell logic runs.
            If _scannerDetected Then
                e.SuppressKeyPress = True
                e.Handled = True
                Return
            End If
            Dim colName = dgwAudit.CurrentCell.OwningColumn.Name
            Dim row = dgwAudit.Rows(dgwAudit.CurrentCell.RowIndex)
            dgwAudit.EndEdit()

            ' After a scan, the first Enter on the quantity cell opens it for editing instead of
            ' moving on. Clearing the flag makes the next Enter behave normally.
            If _scannerQtySelectionActive AndAlso colName = "colNewQty" AndAlso Not dgwAudit.IsCurrentCellInEditMode Then
                _scannerQtySelectionActive = False
                e.SuppressKeyPress = True
                e.Handled = True
                dgwAudit.BeginEdit(True)
                Return
            End If

            If colName = "colBarcode" Then
                e.SuppressKeyPress = True
                e.Handled = True
                TryApplyRowBarcodeAssignment(row, True)
                ' Moves on to the next editable cell whether or not the barcode assignment
                ' succeeded.
                MoveToNextEditableCell(row, dgwAudit.CurrentCell.ColumnIndex)
            ElseIf colName = "colProductCode" Then
                e.SuppressKeyPress = True
                e.Handled = True
                ResolveRowProductEntry(row)
            ElseIf colName = "colNewQty" Then
                ' Enter on the quantity cell is suppressed, so the grid's default move to the next
                ' row does not happen.
                e.SuppressKeyPress = True
                e.Handled = True
            End If
            Return
        End If
    End Sub

    ''' <summary>
    ''' Always reports the shortcut as handled. In read-only mode nothing is saved; otherwise the
    ''' audit is saved as suspended without touching stock.
    ''' </summary>
    Private Function HandleSaveShortcut(showMessage As Boolean) As Boolean
        If _isReadOnlyMode Then Return True

        SaveAudit(PeriodicAuditStatus.Suspended, False, showMessage)
        Return True
    End Function

    Private Sub ResolveRowProductEntry(row As DataGridViewRow)
        If row Is Nothing Then Return

        Dim productCode = GetCellText(row, "colProductCode")
        Dim barcode = GetCellText(row, "colBarcode")
        ' Product code takes precedence over barcode. The chosen text is passed as both search
        ' arguments.
        Dim searchText = If(productCode <> "", productCode, barcode)
        If searchText = "" Then Return

        Dim results = LoadProductLookupDataList(0, searchText, searchText)
        If results Is Nothing OrElse results.Count = 0 Then
            MessageBox.Show("لم يتم العثور على الصنف المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            FocusCodeCell(row)
            Return
        End If

        Dim resolvedBarcode As String = ""
        Dim assignmentErrorMessage As String = ""
        If barcode <> "" Then
            ' A typed barcode is tied to the first result's product. If that fails, the row stays
            ' as it is and focus returns to the code cell.
            If Not EnsureProductBarcodeAssignment(results(0).ProductId, barcode, resolvedBarcode, assignmentErrorMessage, Nothing, Nothing) Then
                MessageBox.Show(assignmentErrorMessage, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                FocusCodeCell(row)
                Return
            End If
            ' A non-empty resolved barcode replaces the barcode on every result before the results
            ' are added.
            If resolvedBarcode <> "" Then
                For Each item In results
                    item.Barcode = resolvedBarcode
                Next
            End If
        End If

        ' The row is cleared first, then the lookup results fill the grid starting from this row.
        ClearAuditRow(row)
        AddLookupRowsToGrid(results, row, True, True)
    End Sub

    ''' <summary>
    ''' Blanks every cell, then puts "0" back in the quantity and difference cells. The baseline is
    ''' recaptured with an empty expiry key, so the cleared row counts as unchanged.
    ''' </summary>
    Private Sub ClearAuditRow(row As DataGridViewRow)
        If row Is Nothing Then Return

        For Each cell As DataGridViewCell In row.Cells
            cell.Value = Nothing
        Next

        row.Cells("colCurrentQty").Value = "0"
        row.Cells("colNewQty").Value = "0"
        row.Cells("colDifference").Value = "0"
        row.Cells("colCurrentQtyBase").Value = "0"
        row.Cells("colNewQtyBase").Value = "0"
        CaptureRowState(row, "", Nothing)
    End Sub

    ''' <summary>
    ''' Like GetResolvedAuditRows, but unresolved rows are skipped silently and nothing is
    ''' validated.
    ''' </summary>
    Private Function GetResolvedRowsForCheck() As List(Of DataGridViewRow)
        Dim rows As New List(Of DataGridViewRow)()
        For Each row As DataGridViewRow In dgwAudit.Rows
            If row.IsNewRow OrElse IsAuditRowEmpty(row) Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) <= 0 Then Continue For
            rows.Add(row)
        Next
        Return rows
    End Function

    ''' <summary>
    ''' Returns Nothing at the first bad row, after a warning: no product, a quantity that does not
    ''' parse, a negative quantity, or an expiry that fails validation. Otherwise it returns every
    ''' non-empty row.
    ''' </summary>
    Private Function GetResolvedAuditRows() As List(Of DataGridViewRow)
        Dim rows As New List(Of DataGridViewRow)()

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row.IsNewRow OrElse IsAuditRowEmpty(row) Then Continue For
            Dim productId = CInt(Val(row.Cells("colProductID").Value))
            If productId <= 0 Then
                MessageBox.Show("يوجد سطر لم يتم تحديد صنفه بعد. راجع السطور قبل الحفظ.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If

            Dim newQty As Decimal
            ' Parsing uses the current culture's number format.
            If Not Decimal.TryParse(GetCellText(row, "colNewQty"), newQty) Then
                MessageBox.Show("يوجد رصيد جديد غير صحيح في أحد السطور.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If
            If newQty < 0 Then
                MessageBox.Show("لا يمكن إدخال رصيد سالب في الجرد الدوري.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return Nothing
            End If
            If Not ValidateAuditRowExpiry(row, True, True) Then Return Nothing
            ' Refreshes the difference so each returned row carries a current value.
            UpdateDifferenceForRow(row)
            rows.Add(row)
        Next

        Return rows
    End Function

    Private Sub btnSaveFinal_Click(sender As Object, e As EventArgs) Handles btnSaveFinal.Click
        ' A final save records the FinalSaved status and applies quantities to stock.
        SaveAudit(PeriodicAuditStatus.FinalSaved, True, True)
    End Sub

    Private Sub btnSaveSuspended_Click(sender As Object, e As EventArgs) Handles btnSaveSuspended.Click
        ' A suspended save stores the draft without touching stock.
        SaveAudit(PeriodicAuditStatus.Suspended, False, True)
    End Sub

    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click
        Using recordForm As New frmPeriodicInventoryRecord()
            recordForm.SetUserContext(_currentUserName, _currentUserType)
            ' Loads an audit only when the picker closes with OK and a positive id.
            If recordForm.ShowDialog(Me) = DialogResult.OK AndAlso recordForm.SelectedAuditId > 0 Then
                LoadAudit(recordForm.SelectedAuditId)
            End If
        End Using
    End Sub

    Private Sub SaveAudit(status As PeriodicAuditStatus, applyToStock As Boolean, showMessage As Boolean)
        ' في وضع القراءة نسمح بالحفظ النهائي فقط ونمنع الحفظ المعلّق
        If _isReadOnlyMode AndAlso Not applyToStock Then Return
        Dim warehouseId = GetSelectedWarehouseIdValue()
        If Not warehouseId.HasValue Then
            If showMessage Then MessageBox.Show("يرجى تحديد المخزن قبل الحفظ.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' A final save stops here, with no further message from this method, when the warehouse
        ' helper refuses.
        If applyToStock AndAlso Not WarehouseLockHelper.EnsureWarehouseUnlocked(Me, warehouseId, Nothing) Then Return

        ' The flag is set only while rows are validated, so validators called in between can tell
        ' a final save apart. Finally clears it even if validation throws.
        _validatingFinalSave = applyToStock
        Dim allResolvedRows As List(Of DataGridViewRow)
        Try
            allResolvedRows = GetResolvedAuditRows()
        Finally
            _validatingFinalSave = False
        End Try

        If allResolvedRows Is Nothing OrElse allResolvedRows.Count = 0 Then
            If showMessage Then MessageBox.Show("لا توجد أصناف جاهزة للحفظ.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' الجرد بعدد صحيح من الوحدة الصغرى فقط، نتحقق قبل الحفظ النهائي.
        If applyToStock Then
            Dim fractionalLines As New List(Of String)()
            For Each row As DataGridViewRow In allResolvedRows
                Dim pid = CInt(Val(row.Cells("colProductID").Value))
                If pid <= 0 Then Continue For
                Dim baseInfo = ProductUnitHelper.LoadProductUnitInfo(pid)
                ' The base quantity is rounded to 4 places away from zero and must then be a
                ' whole, non-negative number. Example: 7.5 truncates to 7, which differs, so the
                ' line is listed.
                Dim lineBase = Math.Round(GetAuditRowNewQtyBase(row, baseInfo, 0), 4, MidpointRounding.AwayFromZero)
                If lineBase < 0 OrElse lineBase <> Math.Truncate(lineBase) Then
                    fractionalLines.Add("سطر " & (row.Index + 1).ToString() &
                        ": " & GetCellText(row, "colProductName") & " = " &
                        lineBase.ToString("0.####") & " " & ProductUnitHelper.GetUnitNameByLevel(baseInfo, 3))
                End If
            Next

            If fractionalLines.Count > 0 Then
                ' At most 15 offending lines are shown; more are indicated by "...".
                If showMessage Then MessageBox.Show("الكميات دي مش عدد صحيح من الوحدة الصغرى، عدّلها قبل الحفظ النهائي:" & vbCrLf & vbCrLf & String.Join(vbCrLf, fractionalLines.Take(15)) & If(fractionalLines.Count > 15, vbCrLf & "...", ""), PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        ' لو مفيش أي تغيير حقيقي (لا كميّة ولا صلاحيّة ولا بيانات أصناف) نقول إنّه مفيش تغيير.
        Dim allResolvedRowsForSave = GetRealChangedAuditRows(allResolvedRows)
        ' An empty or non-numeric id gives 0, which means the audit has never been saved.
        Dim selectedAuditId As Integer = CInt(Val(txtAuditId.Text))
        If applyToStock Then
            ' A final save with no real changes writes nothing. If the loaded audit exists and was
            ' not loaded as suspended, its pending draft is deleted; then an information message
            ' is shown and the form is reset.
            If allResolvedRowsForSave.Count = 0 Then
                Try
                    If selectedAuditId > 0 AndAlso _loadedStatus <> PeriodicAuditStatus.Suspended Then
                        DeletePendingAuditDraft(selectedAuditId)
                    End If
                Catch ex As Exception
                    If showMessage Then MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End Try
                If showMessage Then MessageBox.Show("مفيش أي تغيير في الجرد: الكميات والصلاحيات زي الرصيد الحالي ومفيش تعديل في بيانات الأصناف." & vbCrLf & "مش هيتسجل أي حاجة.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Reset()
                Return
            End If
            ' A final save writes only the rows that really changed; a suspended save keeps every
            ' resolved row.
            allResolvedRows = allResolvedRowsForSave
        ElseIf Not showMessage AndAlso selectedAuditId <= 0 AndAlso allResolvedRowsForSave.Count = 0 Then
            Return
        End If

        ' Changes are captured before saving, because the baselines are recaptured after commit
        ' and the summary needs the earlier state.
        Dim hasHeaderChangesBefore = HasHeaderChanges()
        Dim changedRowsBefore As List(Of DataGridViewRow) = GetChangedAuditRows(allResolvedRows)

        Dim savedAuditId As Integer
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    savedAuditId = SaveAuditHeader(connection, transaction, warehouseId.Value, status, applyToStock)
                    Dim referenceNo = "PIAUD-" & savedAuditId.ToString()

                    ' The audit's details are deleted and rewritten in full, so the stored lines
                    ' match the grid exactly.
                    Using deleteDetailsCmd As New SqlCommand("DELETE FROM dbo.PeriodicInventoryDetails WHERE AuditID=@AuditID", connection, transaction)
                        deleteDetailsCmd.Parameters.AddWithValue("@AuditID", savedAuditId)
                        deleteDetailsCmd.ExecuteNonQuery()
                    End Using

                    ' Earlier adjustment movements for this reference are removed, so a re-save
                    ' does not add them a second time.
                    StockMovementHelper.DeleteStockMovementsByReference(connection, transaction, referenceNo, StockMovementHelper.StockMovementType.Adjustment, savedAuditId)

                    For Each row In allResolvedRows
                        SaveAuditDetailRow(connection, transaction, savedAuditId, row)
                        UpdateProductCategory(connection, transaction, row)
                        UpdateProductSellingPrice(connection, transaction, row, referenceNo)
                    Next

                    If applyToStock Then
                        ApplyAuditRowsToStock(connection, transaction, warehouseId.Value, referenceNo, savedAuditId, allResolvedRows)
                    End If

                    ' The form state is updated only after commit. Any exception before this
                    ' leaves the transaction uncommitted; disposing it rolls back, and the form
                    ' keeps its unsaved state.
                    transaction.Commit()
                    txtAuditId.Text = savedAuditId.ToString()
                    _loadedStatus = status
                    txtAuditStatus.Text = GetStatusText(status)
                    ' بعد الحفظ: القيمة الحالية تصبح هي المُعتمدة (حتى نكشف التعديلات اللاحقة)
                    For Each row In allResolvedRows
                        ' The saved values become the new baseline for detecting later edits.
                        CaptureRowState(row, GetCurrentExpiryKey(row), Nothing)
                    Next
                    CaptureHeaderState()
                    _isDirty = False

                    If showMessage Then
                        MessageBox.Show(BuildSaveSummary(changedRowsBefore, hasHeaderChangesBefore, applyToStock), PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If

                    ' A final save clears the form once it is done.
                    If applyToStock Then Reset()
                End Using
            End Using
        Catch ex As Exception
            ' With showMessage False, errors are dropped without notice.
            If showMessage Then MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the header when the form already holds an id; otherwise inserts a new header. Either
    ''' way it returns the audit id.
    ''' </summary>
    Private Function SaveAuditHeader(connection As SqlConnection,
                                     transaction As SqlTransaction,
                                     warehouseId As Integer,
                                     status As PeriodicAuditStatus,
                                     applyToStock As Boolean) As Integer
        Dim auditId = CInt(Val(txtAuditId.Text))
        ' التاريخ اليدوي تاريخ فقط، والوقت نلتقطه وقت الحفظ.
        Dim chosenDate = dtpAuditDate.Value.Date
        Dim nowTime = DateTime.Now
        ' Combines the date chosen in the picker with the current clock time, down to the second.
        Dim auditDateTime = New DateTime(chosenDate.Year, chosenDate.Month, chosenDate.Day, nowTime.Hour, nowTime.Minute, nowTime.Second)
        Dim warehouseName = GetSelectedWarehouseNameValue()
        ' AppliedAt is set only on a final save. A suspended update writes DBNull to this column.
        Dim appliedAt = If(applyToStock, CType(auditDateTime, Object), DBNull.Value)
        Dim referenceNo = If(auditId > 0, "PIAUD-" & auditId.ToString(), "")

        If auditId > 0 Then
            Dim updateSql As String = "UPDATE dbo.PeriodicInventoryHeader " &
                                      "SET WarehouseID=@WarehouseID, WarehouseName=@WarehouseName, AuditDate=@AuditDate, StatusID=@StatusID, " &
                                      "    UserID=@UserID, DeviceName=@DeviceName, Notes=@Notes, ReferenceNo=@ReferenceNo, " &
                                      "AppliedAt=@AppliedAt, UpdatedAt=GETDATE() " &
                                      "WHERE AuditID=@AuditID"
            Using cmd As New SqlCommand(updateSql, connection, transaction)
                cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                cmd.Parameters.AddWithValue("@WarehouseName", warehouseName)
                cmd.Parameters.AddWithValue("@AuditDate", auditDateTime)
                cmd.Parameters.AddWithValue("@StatusID", CInt(status))
                cmd.Parameters.AddWithValue("@UserID", If(_currentUserName = "", CType(DBNull.Value, Object), _currentUserName))
                cmd.Parameters.AddWithValue("@DeviceName", Environment.MachineName)
                cmd.Parameters.AddWithValue("@Notes", If(txtNotes.Text.Trim() = "", CType(DBNull.Value, Object), txtNotes.Text.Trim()))
                cmd.Parameters.AddWithValue("@ReferenceNo", If(referenceNo = "", CType(DBNull.Value, Object), referenceNo))
                cmd.Parameters.AddWithValue("@AppliedAt", appliedAt)
                cmd.Parameters.AddWithValue("@AuditID", auditId)
                cmd.ExecuteNonQuery()
            End Using
            Return auditId
        Else
            Dim insertSql As String =
                "INSERT INTO dbo.PeriodicInventoryHeader " &
                "(WarehouseID, WarehouseName, AuditDate, StatusID, UserID, DeviceName, Notes, ReferenceNo, AppliedAt, UpdatedAt) " &
                "VALUES (@WarehouseID, @WarehouseName, @AuditDate, @StatusID, @UserID, @DeviceName, @Notes, @ReferenceNo, @AppliedAt, GETDATE()); " &
                "SELECT CAST(SCOPE_IDENTITY() AS INT);"
            Using cmd As New SqlCommand(insertSql, connection, transaction)
                cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
                cmd.Parameters.AddWithValue("@WarehouseName", warehouseName)
                cmd.Parameters.AddWithValue("@AuditDate", auditDateTime)
                cmd.Parameters.AddWithValue("@StatusID", CInt(status))
                cmd.Parameters.AddWithValue("@UserID", If(_currentUserName = "", CType(DBNull.Value, Object), _currentUserName))
                cmd.Parameters.AddWithValue("@DeviceName", Environment.MachineName)
                cmd.Parameters.AddWithValue("@Notes", If(txtNotes.Text.Trim() = "", CType(DBNull.Value, Object), txtNotes.Text.Trim()))
                cmd.Parameters.AddWithValue("@ReferenceNo", DBNull.Value)
                cmd.Parameters.AddWithValue("@AppliedAt", appliedAt)
                ' The insert returns the new identity through SCOPE_IDENTITY within the same
                ' transaction.
                auditId = CInt(cmd.ExecuteScalar())
            End Using

            ' The reference depends on the new id, so it is written in a second update after the
            ' insert stored it as null.
            referenceNo = "PIAUD-" & auditId.ToString()
            Using cmd As New SqlCommand("UPDATE dbo.PeriodicInventoryHeader SET ReferenceNo=@ReferenceNo WHERE AuditID=@AuditID", connection, transaction)
                cmd.Parameters.AddWithValue("@ReferenceNo", referenceNo)
                cmd.Parameters.AddWithValue("@AuditID", auditId)
                cmd.ExecuteNonQuery()
            End Using

            Return auditId
        End If
    End Function
End Class
