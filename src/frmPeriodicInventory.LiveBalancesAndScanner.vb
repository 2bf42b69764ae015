' Reads and writes live stock balances in the StockMovement ledger inside a caller's transaction,
' and turns fast keystroke bursts from a barcode scanner into product lookups or barcode
' assignments on the audit grid. KeyPress collects scanner-friendly characters into _scannerBuffer
' and sets _scannerDetected once characters arrive within ScannerCharThresholdMs of each other.
' Enter, caught in ProcessCmdKey or KeyDown, then goes to HandlePendingScannerEnter, which strips
' leaked characters and either writes the code into the current barcode cell or resolves it as a
' search term. The remaining handlers validate the new-quantity cell, mark the audit dirty,
' autosave it as incomplete on a timer, and ask whether to save it as final or suspended when the
' user closes a dirty audit.
Imports System.Data.SqlClient

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Flat carrier for one product's lookup result; it keeps quantity both in base units and in
    ''' the row's display unit, along with the unit level, price and expiry key.
    ''' </summary>
    Private Class ProductAuditLookupData
        Public Property ProductId As Integer
        Public Property ProductCode As String = ""
        Public Property Barcode As String = ""
        Public Property ProductName As String = ""
        Public Property CategoryName As String = ""
        Public Property HasExpiryTracking As Boolean
        Public Property UnitLevel As Integer
        Public Property UnitName As String = ""
        Public Property CurrentQtyBase As Decimal
        Public Property CurrentQtyDisplay As Decimal
        Public Property SellingPrice As Decimal
        Public Property ExpiryDate As Date?
        Public Property CurrentExpiryKey As String = ""
    End Class

    Partial Private Class AuditRowState
        Public Property CurrentExpiryKey As String = ""
        Public Property HasExpiryTracking As Boolean
        Public Property InitialBarcode As String = ""
        Public Property InitialNewQty As Decimal
        Public Property InitialNewExpiry As String = ""
        Public Property InitialSellingPrice As Decimal
        Public Property InitialCategory As String = ""
    End Class

    ''' <summary>
    ''' Returns one entry per distinct expiry date, with its net signed quantity, for the calendar
    ''' month that starts at the parsed expiry key. When the key parses to a null value, only
    ''' movements with no expiry match. HAVING drops dates whose net is zero. UPDLOCK with HOLDLOCK
    ''' keeps the matched range locked until the caller's transaction ends, so other writers cannot
    ''' change this balance between this read and a following adjustment insert. For example,
    ''' movements dated the 1st and the 20th of the key's month each form a bucket, while the 1st of
    ''' the next month is excluded.
    ''' </summary>
    Private Function GetLiveMonthBuckets(connection As SqlConnection, transaction As SqlTransaction, productId As Integer, warehouseId As Integer, expiryKey As String) As List(Of KeyValuePair(Of Object, Decimal))
        Dim buckets As New List(Of KeyValuePair(Of Object, Decimal))
        Using cmd As New SqlCommand("SELECT ExpiryDate, SUM(SignedQty) FROM dbo.StockMovement WITH(UPDLOCK,HOLDLOCK) WHERE ProductID=@ProductID AND WarehouseID=@WarehouseID AND ((@MonthStart IS NULL AND ExpiryDate IS NULL) OR (ExpiryDate >= @MonthStart AND ExpiryDate < DATEADD(month, 1, @MonthStart))) GROUP BY ExpiryDate HAVING SUM(SignedQty) <> 0", connection, transaction)
            cmd.Parameters.AddWithValue("@ProductID", productId)
            cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            cmd.Parameters.Add("@MonthStart", SqlDbType.DateTime).Value = ParseExpiryKeyValue(expiryKey)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' A null expiry stays as DBNull.Value, so the key can go straight back into a
                    ' SqlParameter as a null date.
                    Dim bucketKey As Object = If(reader.IsDBNull(0), DBNull.Value, reader.GetValue(0))
                    buckets.Add(New KeyValuePair(Of Object, Decimal)(bucketKey, Convert.ToDecimal(reader.GetValue(1))))
                End While
            End Using
        End Using
        Return buckets
    End Function

    ''' <summary>
    ''' Adds up the month buckets. Buckets of 5 and -2 give 3, and no rows give 0. Dropping zero-net
    ''' buckets does not change the sum.
    ''' </summary>
    Private Function GetLiveCurrentQtyBaseByExpiry(connection As SqlConnection, transaction As SqlTransaction, productId As Integer, warehouseId As Integer, expiryKey As String) As Decimal
        Dim totalQty As Decimal = 0D
        For Each bucket In GetLiveMonthBuckets(connection, transaction, productId, warehouseId, expiryKey)
            totalQty += bucket.Value
        Next
        Return totalQty
    End Function

    ''' <summary>
    ''' Writes one adjustment row to the ledger, tagged with the audit id as ReferenceID. The
    ''' caller's connection and transaction decide when it commits, so it can follow the locking
    ''' read above.
    ''' </summary>
    Private Sub InsertAuditMovement(connection As SqlConnection,
                                    transaction As SqlTransaction,
                                    warehouseId As Integer,
                                    warehouseName As String,
                                    productId As Integer,
                                    signedQty As Decimal,
                                    expiryDate As Object,
                                    referenceNo As String,
                                    auditId As Integer,
                                    userId As String,
                                    employeeId As Object)
        ' Rounds to four decimals, away from zero, before the zero check. A difference of 0.00004
        ' becomes 0 and writes nothing, and 1.23455 is stored as 1.2346.
        signedQty = Decimal.Round(signedQty, 4, MidpointRounding.AwayFromZero)
        If signedQty = 0D Then
            Return
        End If

        Using cmd As New SqlCommand("INSERT INTO dbo.StockMovement
(WarehouseID, WarehouseName, ProductID, Barcode, Qty, SignedQty, ExpiryDate, BatchNo, MovementType, AdjustmentReason, MovementDate, ReferenceNo, ReferenceID, UserID, EmployeeID)
VALUES
(@WarehouseID, @WarehouseName, @ProductID, N'', @Qty, @SignedQty, @ExpiryDate, NULL, @MovementType, @AdjustmentReason, @MovementDate, @ReferenceNo, @ReferenceID, @UserID, @EmployeeID)", connection, transaction)
            cmd.Parameters.AddWithValue("@WarehouseID", warehouseId)
            cmd.Parameters.AddWithValue("@WarehouseName", If(Not String.IsNullOrWhiteSpace(warehouseName), warehouseName.Trim(), CType(DBNull.Value, Object)))
            cmd.Parameters.AddWithValue("@ProductID", productId)
            ' Qty always holds the magnitude and SignedQty carries the direction. An adjustment of
            ' -3 stores Qty 3 and SignedQty -3.
            cmd.Parameters.AddWithValue("@Qty", Math.Abs(signedQty))
            cmd.Parameters.AddWithValue("@SignedQty", signedQty)
            ' The parameter is typed as DateTime so that Nothing and DBNull both reach the
            ' database as NULL. A bucket key from GetLiveMonthBuckets can be passed through
            ' unchanged.
            cmd.Parameters.Add("@ExpiryDate", SqlDbType.DateTime).Value = If(expiryDate Is Nothing, DBNull.Value, expiryDate)
            cmd.Parameters.AddWithValue("@MovementType", 5)
            cmd.Parameters.AddWithValue("@AdjustmentReason", PeriodicInventoryAdjustmentReason)
            ' The movement time comes from the client clock, not the server.
            cmd.Parameters.AddWithValue("@MovementDate", DateTime.Now)
            ' Blank reference numbers and user ids are stored as NULL. Other values are trimmed
            ' first.
            cmd.Parameters.AddWithValue("@ReferenceNo", If(Not String.IsNullOrWhiteSpace(referenceNo), referenceNo.Trim(), CType(DBNull.Value, Object)))
            cmd.Parameters.AddWithValue("@ReferenceID", auditId)
            cmd.Parameters.AddWithValue("@UserID", If(Not String.IsNullOrWhiteSpace(userId), userId.Trim(), CType(DBNull.Value, Object)))
            cmd.Parameters.AddWithValue("@EmployeeID", If(employeeId Is Nothing, CType(DBNull.Value, Object), CObj(employeeId)))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs before a grid cell value is accepted. Setting e.Cancel keeps focus in the cell until
    ''' the user enters a value that passes. Only the new-quantity column is checked here.
    ''' </summary>
    Private Sub dgwAudit_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgwAudit.CellValidating
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        Dim columnName As String = dgwAudit.Columns(e.ColumnIndex).Name
        Dim rawValue As String = If(e.FormattedValue, "").ToString.Trim

        ' ─── validate «الرصيد الجديد» (القطع صحيحة فقط) ───
        If columnName = "colNewQty" Then
            If rawValue = "" Then
                ' يبقى فاضي لحد الحفظ: نصفّره في الخلفية بس من غير إظهار رسالة.
                dgwAudit.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "0"
                Return
            End If

            Dim parsedValue As Decimal
            ' Text that does not parse, or a negative number, is rejected. Zero is allowed.
            If Not Decimal.TryParse(rawValue, parsedValue) OrElse parsedValue < 0 Then
                e.Cancel = True
                MessageBox.Show("يرجى إدخال رصيد جديد صحيح.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' قطع صحيحة فقط: الكسر بدل ما يتحوّل لوحدتين بنوع الوحدات الصغيرة.
            ' لو الرصيد كسر، يغير المستخدم وحدة السطر (الوحدات الصغيرة/المتوسطة)
            ' ويكتب العدد بيها.
            If parsedValue <> Decimal.Truncate(parsedValue) Then
                ' A value such as 2.5 stops here, before any unit lookup happens.
                e.Cancel = True
                MessageBox.Show("الرصيد الجديد لازم يكون رقم صحيح." & vbCrLf &
                                "لو عايز جزء من العلبة، غيّر الوحدة في السطر للوحدة المتوسطة أو الصغرى واكتب العدد.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            Dim row As DataGridViewRow = dgwAudit.Rows(e.RowIndex)
            ' Val turns a missing or non-numeric product id into 0, which skips the unit check
            ' below.
            Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
            ' A quantity of zero needs no unit check, because any factor gives zero small units.
            If parsedValue <> 0D AndAlso productId > 0 Then
                Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
                Dim rowUnitLevel As Integer = GetAuditRowUnitLevel(row, unitInfo)
                Dim factorToSmall As Decimal = ProductUnitHelper.GetFactorToSmall(unitInfo, rowUnitLevel)
                ' The row's unit must convert to a whole number of the level-3 unit, the one the
                ' message tells the user to switch to. When the factor is fractional, every
                ' non-zero quantity in that unit is refused, even a whole one.
                If factorToSmall <> Decimal.Truncate(factorToSmall) Then
                    e.Cancel = True
                    MessageBox.Show("الوحدة «" & ProductUnitHelper.GetUnitNameByLevel(unitInfo, rowUnitLevel) & "» في الصنف ده مش بتساوي عدد صحيح من «" & ProductUnitHelper.GetUnitNameByLevel(unitInfo, 3) & "» (" & factorToSmall.ToString("0.####") & ")." & vbCrLf &
                                    "اختار الوحدة «" & ProductUnitHelper.GetUnitNameByLevel(unitInfo, 3) & "» في السطر واكتب العدد بيها.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub

    Private Sub txtNotes_TextChanged(sender As Object, e As EventArgs) Handles txtNotes.TextChanged
        ' Any edit to the notes counts as an unsaved change, which drives the autosave and the
        ' close prompt.
        MarkAuditDirty()
    End Sub

    Private Sub dtpAuditDate_ValueChanged(sender As Object, e As EventArgs) Handles dtpAuditDate.ValueChanged
        ' Highlights are refreshed first, so they already reflect the new date when the audit is
        ' flagged dirty.
        RefreshRecentAuditHighlights()
        MarkAuditDirty()
    End Sub

    Private Sub tmrAutoSave_Tick(sender As Object, e As EventArgs) Handles tmrAutoSave.Tick
        ' Autosave does nothing while loading, in read-only mode, with no unsaved changes, or with
        ' no row that resolved to a product.
        If _isLoadingForm OrElse _isReadOnlyMode OrElse Not _isDirty OrElse GetResolvedRowsCount() <= 0 Then Return
        ' An audit that has no id yet, and no real changes, is not saved, so an untouched new
        ' audit does not create a record.
        If CInt(Val(txtAuditId.Text)) <= 0 AndAlso GetRealChangedAuditRows(GetResolvedRowsForCheck()).Count = 0 Then Return
        ' Timer saves always use the Incomplete status.
        SaveAudit(PeriodicAuditStatus.Incomplete, False, False)
    End Sub

    ''' <summary>
    ''' Counts rows that carry a positive product id, skipping the new-row placeholder and rows that
    ''' IsAuditRowEmpty reports as empty.
    ''' </summary>
    Private Function GetResolvedRowsCount() As Integer
        Dim count As Integer = 0
        For Each row As DataGridViewRow In dgwAudit.Rows
            If row.IsNewRow OrElse IsAuditRowEmpty(row) Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) > 0 Then count += 1
        Next
        Return count
    End Function

    ''' <summary>
    ''' Clears every piece of burst state together, so the next character always starts a fresh
    ''' burst with no source control.
    ''' </summary>
    Private Sub ResetScannerCapture()
        _scannerBuffer = ""
        _scannerLastInputAt = DateTime.MinValue
        _scannerSourceControl = Nothing
        _scannerDetected = False
    End Sub

    ''' <summary>
    ''' Only these characters can extend a burst. Any other character, except Backspace, ends the
    ''' burst in KeyPress.
    ''' </summary>
    Private Function IsScannerFriendlyChar(ch As Char) As Boolean
        Return Char.IsLetterOrDigit(ch) OrElse ch = "-"c OrElse ch = "_"c OrElse ch = "/"c OrElse ch = "."c
    End Function

    ''' <summary>
    ''' Tries each candidate form of the term in order and stops at the first one that resolves. If
    ''' none resolves, it can show a message and then always prepares manual entry with the trimmed
    ''' original term. It returns False for a blank term without showing anything.
    ''' </summary>
    Private Function ProcessScannedPeriodicInventoryTerm(scanTerm As String, showNotFoundMessage As Boolean, Optional focusNewQtyInEdit As Boolean = False) As Boolean
        Dim normalizedScanTerm As String = If(scanTerm, "").Trim
        If normalizedScanTerm = "" Then Return False

        For Each candidate In GetScannerLookupCandidates(normalizedScanTerm)
            If ResolveProductFromSearchTerm(candidate, focusNewQtyInEdit, True) Then
                Return True
            End If
        Next

        If showNotFoundMessage Then
            MessageBox.Show("لم يتم العثور على الصنف المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        PrepareManualCodeEntryForBarcode(normalizedScanTerm)
        Return False
    End Function

    ''' <summary>
    ''' Removes scanner characters that reached the focused editable control before the burst was
    ''' recognised. txtScan is left alone because its text is the scan itself.
    ''' </summary>
    Private Sub RemoveScannerResidualText(scanCode As String)
        Dim sourceTextBox = TryCast(_scannerSourceControl, TextBoxBase)
        If sourceTextBox IsNot Nothing AndAlso Not sourceTextBox Is txtScan Then
            Dim currentText As String = sourceTextBox.Text
            If currentText.EndsWith(scanCode, StringComparison.OrdinalIgnoreCase) Then
                sourceTextBox.Text = currentText.Substring(0, currentText.Length - scanCode.Length)
            Else
                ' Only the first key of the burst reaches the box before the burst is detected.
                Dim visibleLength As Integer = Math.Min(currentText.Length, 1)
                ' If the box is empty, visibleLength is 0 and the empty suffix changes nothing. If
                ' the text is "ABC7" and the code is "7123", only the leaked "7" is removed,
                ' leaving "ABC".
                Dim visibleSuffix As String = scanCode.Substring(0, visibleLength)
                If currentText.EndsWith(visibleSuffix, StringComparison.OrdinalIgnoreCase) Then
                    sourceTextBox.Text = currentText.Substring(0, currentText.Length - visibleLength)
                End If
            End If
            Return
        End If

        Dim sourceComboBox = TryCast(_scannerSourceControl, ComboBox)
        ' A DropDownList combo has no free text to clean, so only editable combos are trimmed, by
        ' the same whole-code-or-first-character rule.
        If sourceComboBox IsNot Nothing AndAlso sourceComboBox.DropDownStyle <> ComboBoxStyle.DropDownList Then
            If sourceComboBox.Text.EndsWith(scanCode, StringComparison.OrdinalIgnoreCase) Then
                sourceComboBox.Text = sourceComboBox.Text.Substring(0, sourceComboBox.Text.Length - scanCode.Length)
            ElseIf sourceComboBox.Text.EndsWith(scanCode.Substring(0, 1), StringComparison.OrdinalIgnoreCase) Then
                sourceComboBox.Text = sourceComboBox.Text.Substring(0, sourceComboBox.Text.Length - 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the pending Enter ends a recognised scan. Otherwise the burst state
    ''' is reset and Enter keeps its normal meaning.
    ''' </summary>
    Private Function HandlePendingScannerEnter() As Boolean
        If Not _scannerDetected Then
            ResetScannerCapture()
            Return False
        End If

        Dim scanCode As String = _scannerBuffer.Trim()
        ' A burst shorter than ScannerMinCodeLength counts as fast typing, not as a scan.
        If scanCode.Length < ScannerMinCodeLength Then
            ResetScannerCapture()
            Return False
        End If

        RemoveScannerResidualText(scanCode)
        ' A pending grid edit is committed first, so the lookup or barcode assignment below works
        ' on the stored cell values.
        If dgwAudit IsNot Nothing AndAlso dgwAudit.IsCurrentCellInEditMode Then
            dgwAudit.CommitEdit(DataGridViewDataErrorContexts.Commit)
            dgwAudit.EndEdit()
        End If

        ' If the barcode cell is not active, or its barcode may not be changed, the code is
        ' treated as a product search. The reset comes first so the search starts with no leftover
        ' burst.
        If Not IsBarcodeCellActive() OrElse Not CanChangeProductBarcode(Nothing, Nothing) Then
            ResetScannerCapture()
            ProcessScannedPeriodicInventoryTerm(scanCode, showNotFoundMessage:=True)
            Return True
        End If

        ' بنحاول نثبت الكود على الصف مباشرة قبل ما نكمل.
        Dim currentCell As DataGridViewCell = dgwAudit.CurrentCell
        Dim currentRow As DataGridViewRow = dgwAudit.Rows(currentCell.RowIndex)
        ' The scanned code is written into the current row and applied straight away. The state is
        ' then reset and focus moves to the next editable cell, ready for the quantity.
        SetRowBarcodeValue(currentRow, scanCode)
        TryApplyRowBarcodeAssignment(currentRow, True)
        ResetScannerCapture()
        MoveToNextEditableCell(currentRow, currentCell.ColumnIndex)
        Return True
    End Function


    ''' <summary>
    ''' Returns False in read-only mode, while a grid cell is being edited, and while the scan box,
    ''' the notes box or any writable text box has focus.
    ''' </summary>
    Private Function CanCaptureGlobalScannerInput() As Boolean
        If _isReadOnlyMode Then Return False
        If dgwAudit IsNot Nothing AndAlso dgwAudit.IsCurrentCellInEditMode Then Return False

        Dim activeTextBox = TryCast(ActiveControl, TextBoxBase)
        If activeTextBox Is txtScan Then Return False
        If activeTextBox Is txtNotes Then Return False
        If activeTextBox IsNot Nothing AndAlso Not activeTextBox.ReadOnly Then Return False
        Return True
    End Function

    Private Sub frmPeriodicInventory_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        If _isReadOnlyMode Then
            ResetScannerCapture()
            Return
        End If

        ' Backspace neither extends nor resets the buffer. Every other non-scanner character ends
        ' the burst.
        If Not IsScannerFriendlyChar(e.KeyChar) Then
            If e.KeyChar <> ControlChars.Back Then
                ResetScannerCapture()
            End If
            Return
        End If

        ' While the quantity-selection flag is on and the new-quantity cell is current but not
        ' editing, the character is swallowed so it cannot start an edit of that cell.
        If dgwAudit IsNot Nothing AndAlso
           dgwAudit.ContainsFocus AndAlso
           _scannerQtySelectionActive AndAlso
           dgwAudit.CurrentCell IsNot Nothing AndAlso
           dgwAudit.CurrentCell.OwningColumn.Name = "colNewQty" AndAlso
           Not dgwAudit.IsCurrentCellInEditMode Then
            e.Handled = True
        End If

        Dim isGridEditing As Boolean = dgwAudit IsNot Nothing AndAlso
                                       dgwAudit.ContainsFocus AndAlso
                                       dgwAudit.IsCurrentCellInEditMode AndAlso
                                       dgwAudit.CurrentCell IsNot Nothing AndAlso
                                       Not TypeOf dgwAudit.CurrentCell Is DataGridViewComboBoxCell AndAlso
                                       Not dgwAudit.CurrentCell.ReadOnly

        Dim inputTime As DateTime = Date.Now
        ' The first character of a burst gets an elapsed time of 0.
        Dim elapsedMs As Double = If(_scannerLastInputAt = DateTime.MinValue, 0.0, (inputTime - _scannerLastInputAt).TotalMilliseconds)

        Dim focusedControl As Control = ActiveControl
        If isGridEditing Then
            Dim editingControl As Control = dgwAudit.EditingControl
            If editingControl IsNot Nothing Then focusedControl = editingControl
        End If

        ' A new burst starts when the buffer is empty, when the gap exceeds the threshold, or when
        ' focus has moved to another control. Because that first character never sets
        ' _scannerDetected, it reaches the control, which is why RemoveScannerResidualText strips
        ' one character.
        If _scannerBuffer = "" OrElse elapsedMs > ScannerCharThresholdMs OrElse (_scannerSourceControl IsNot Nothing AndAlso Not focusedControl Is _scannerSourceControl) Then
            _scannerBuffer = e.KeyChar.ToString()
            _scannerSourceControl = focusedControl
            _scannerDetected = False
        Else
            _scannerBuffer &= e.KeyChar
            ' For example, three characters that each arrive within the threshold set the flag on
            ' the second character. A slow typist's next key instead lands in the branch above and
            ' restarts the burst.
            If elapsedMs <= ScannerCharThresholdMs Then _scannerDetected = True
        End If
        _scannerLastInputAt = inputTime

        If dgwAudit IsNot Nothing AndAlso dgwAudit.ContainsFocus Then
            ' Inside the grid, keys pass through only to a text cell being edited and only while
            ' no burst is detected. All other grid keys are swallowed.
            If isGridEditing AndAlso Not _scannerDetected Then Return

            e.Handled = True
            Return
        End If

        Dim activeTextBox = TryCast(focusedControl, TextBoxBase)
        Dim activeComboBox = TryCast(focusedControl, ComboBox)
        Dim isControlEditable As Boolean = (activeTextBox IsNot Nothing AndAlso Not activeTextBox.ReadOnly) OrElse
                                           (activeComboBox IsNot Nothing AndAlso activeComboBox.DropDownStyle <> ComboBoxStyle.DropDownList)

        ' Keys aimed at read-only or non-text controls are swallowed, so a scan never types into
        ' them.
        If Not isControlEditable Then
            e.Handled = True
            Return
        End If

        ' In an editable control, characters after the first one of a detected burst are kept out
        ' of the control.
        If _scannerDetected Then e.Handled = True
    End Sub

    Private Sub frmPeriodicInventory_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' All three True paths of HandlePendingScannerEnter reset the capture state, so this
        ' branch ends by suppressing the Enter key.
        If e.KeyCode = Keys.Enter AndAlso HandlePendingScannerEnter() Then
            e.SuppressKeyPress = True
            e.Handled = True
            If _scannerBuffer = "" Then Return
            Dim scannedTerm As String = _scannerBuffer.Trim()
            _scannerBuffer = ""

            If Not ResolveProductFromSearchTerm(scannedTerm, True, True) Then
                MessageBox.Show("لم يتم العثور على الصنف المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                PrepareManualCodeEntryForBarcode(scannedTerm)
            End If
            Return
        End If

        If e.KeyCode = Keys.F1 Then
            e.SuppressKeyPress = True
            ' F1 is always swallowed, but the lookup opens only when editing is allowed.
            If Not _isReadOnlyMode Then
                OpenProductLookup()
            End If
            Return
        End If

        If e.Control AndAlso e.KeyCode = Keys.S Then
            e.SuppressKeyPress = True
            e.Handled = True
            HandleSaveShortcut(True)
            Return
        End If

        If e.KeyCode = Keys.Escape Then
            ' Escape drops any partial burst.
            ResetScannerCapture()
        End If
    End Sub

    ' ProcessCmdKey بيتستدعوا حتى لو الـ focus في حقل نصي عادي (مش جوه الـ grid)،
    ' فده الـ hook الأساسي لحدث الـ Enter بتاع الماسح في الـ form كله.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Enter is consumed only when it completes a scan. Otherwise it falls through to the base
        ' class for normal handling.
        If keyData = Keys.Enter AndAlso HandlePendingScannerEnter() Then Return True
        If keyData = (Keys.Control Or Keys.S) Then
            ' Ctrl+S returns whatever HandleSaveShortcut reports as its handled result.
            Return HandleSaveShortcut(True)
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub dgwAudit_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgwAudit.CellMouseDown
        ' Any mouse press clears the quantity-selection flag, which lets KeyPress edit the
        ' quantity cell normally again.
        _scannerQtySelectionActive = False
        ' Only a right-click inside a data cell goes on to select that cell.
        If e.Button <> MouseButtons.Right OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        ' Moving the current cell can fail when another cell's validation refuses to let go, so
        ' errors are ignored and the selection stays as it was.
        Try
            dgwAudit.ClearSelection()
            dgwAudit.CurrentCell = dgwAudit.Rows(e.RowIndex).Cells(e.ColumnIndex)
            dgwAudit.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
        Catch
        End Try
    End Sub

    Private Sub frmPeriodicInventory_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The prompt appears only for a user-initiated close of an editable, dirty audit that has
        ' resolved rows and either an id or real changes. Closes by the system or the application
        ' pass straight through.
        If _isReadOnlyMode OrElse Not _isDirty Then Return
        If e.CloseReason <> CloseReason.UserClosing Then Return
        If GetResolvedRowsCount() <= 0 Then Return
        If CInt(Val(txtAuditId.Text)) <= 0 AndAlso GetRealChangedAuditRows(GetResolvedRowsForCheck()).Count = 0 Then Return

        Dim action As DialogResult = MessageBox.Show("إذن الجرد يحتوي على أصناف ولم يتم حسمه بعد." & vbCrLf &
                                                     "Yes = حفظ نهائي" & vbCrLf &
                                                     "No = إغلاق بدون حفظ" & vbCrLf &
                                                     "Cancel = تعليق",
                                                     "تأكيد الإغلاق",
                                                     MessageBoxButtons.YesNoCancel,
                                                     MessageBoxIcon.Exclamation,
                                                     MessageBoxDefaultButton.Button3,
                                                     MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)

        ' Yes saves as final. If _isDirty is still set afterwards, the save did not complete and
        ' the form stays open.
        If action = DialogResult.Yes Then
            SaveAudit(PeriodicAuditStatus.FinalSaved, True, False)
            If _isDirty Then e.Cancel = True
        ElseIf action = DialogResult.No Then
            ' No closes the form and discards unsaved changes.
            Return
        Else
            ' Cancel is the default button and is also what closing the message box returns. Here
            ' it suspends the audit rather than aborting the close, and the form stays open only
            ' if that save leaves the audit dirty.
            SaveAudit(PeriodicAuditStatus.Suspended, False, False)
            If _isDirty Then e.Cancel = True
        End If
    End Sub

End Class
