' Handles the item lines of the selected suspended sales invoice: it loads them into the items
' grid with their unit choices and stored expiry, and it saves a user's expiry or unit change. An
' expiry edit is written directly, in one transaction that checks the revision captured at load,
' updates the line, resynchronizes sales, increments EditRevision and writes an audit entry. A
' unit edit is deferred through BeginInvoke and passed to a temporary frmPOS. _isLoadingItemRows
' and _itemEditInProgress stop programmatic cell writes and in-flight unit edits from re-entering
' CellValueChanged, while _selectedInvoiceRevision carries the concurrency token from loading to
' saving. Checked invoices are also gathered here for single or bulk finalization.
Imports System.Data.SqlClient
Imports ClosedXML.Excel
Imports System.Net.Http
Imports System.Globalization
Imports WeifenLuo.WinFormsUI.Docking
Imports Newtonsoft.Json
Imports System.Net.WebSockets
Partial Public Class frmSuspendedSalesInvoices
    Inherits DockContent

    ''' <summary>
    ''' Saves a new expiry for one grid line and returns True only after commit; the caller reverts
    ''' the cell on False. The checks run in order: selected invoice, edit permission, unlocked
    ''' warehouse, then a usable line id and an ExpiryDate column. Only the last of these shows a
    ''' message from this method.
    ''' </summary>
    Private Function PersistSuspendedItemExpiry(row As DataGridViewRow, newExpiryText As String) As Boolean
        Dim invId = GetSelectedInvoiceId()
        ' Val gives 0 for an empty or non-numeric cell, and a 0 line id fails the line check
        ' below.
        Dim lineId = CInt(Val(row.Cells(ItemLineIdColumnName).Value))
        If invId <= 0 Then Return False
        If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then Return False
        If Not WarehouseLockHelper.EnsureSalesInvoiceWarehouseUnlocked(Me, invId, Nothing) Then Return False
        ' The UPDATE targets a single row by the line id column, so both a positive id and a known
        ' column name are required.
        If Not (lineId > 0 AndAlso GetInvoiceProductLineIdColumn() <> "") OrElse Not TableHasColumn("Invoice_Product", "ExpiryDate") Then
            MessageBox.Show("لا يمكن حفظ تعديل الصلاحية لهذا السطر لأن رقم السطر غير متاح.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Try
            Using db As New SqlConnection(cs)
                db.Open()
                Using tr = db.BeginTransaction()
                    ' Runs first inside the transaction, against the revision held since the items
                    ' were loaded, before anything is written.
                    InvoiceLifecycle.RequireInvoiceRevision(db, tr, invId, _selectedInvoiceRevision)
                    ' The snapshot is taken before the update so the audit entry written later
                    ' records the state before the change.
                    Dim beforeJson = InvoiceTracking.ReadInvoiceSnapshot(db, tr, invId)

                    ' The column name is concatenated from GetInvoiceProductLineIdColumn while the
                    ' values are parameters. InvoiceID in the WHERE clause keeps the update within
                    ' this invoice.
                    Using cmd As New SqlCommand("UPDATE dbo.Invoice_Product SET ExpiryDate=@ExpiryDate WHERE " & GetInvoiceProductLineIdColumn() & "=@LineID AND InvoiceID=@InvID", db, tr)
                        cmd.Parameters.AddWithValue("@LineID", lineId)
                        cmd.Parameters.AddWithValue("@InvID", invId)
                        cmd.Parameters.AddWithValue("@ExpiryDate", ExpiryTextToDbValue(newExpiryText))
                        ' Zero affected rows means the line is no longer under this invoice.
                        ' Throwing leaves the transaction uncommitted when the Using disposes it
                        ' and moves control to the catch.
                        If cmd.ExecuteNonQuery() <= 0 Then
                            Throw New InvalidOperationException("تعذر حفظ تعديل الصلاحية لهذا السطر.")
                        End If
                    End Using

                    ' Sales figures are resynchronized in the same transaction, so they commit or
                    ' roll back together with the edited line.
                    InvoiceLifecycle.SynchronizeInvoiceSales(db, tr, invId, False, GetInvoiceAuditUser())
                    ' Incrementing EditRevision makes a holder of the old revision fail its own
                    ' revision check.
                    Using revisionCmd As New SqlCommand("UPDATE dbo.InvoiceInfo SET EditRevision=EditRevision+1 WHERE Inv_ID=@ID", db, tr)
                        revisionCmd.Parameters.AddWithValue("@ID", invId)
                        revisionCmd.ExecuteNonQuery()
                    End Using
                    InvoiceTracking.WriteInvoiceLifecycleAudit(db, tr, invId, "تعديل صلاحية صنف", GetInvoiceAuditUser(), beforeJson)
                    ' The revision is read back inside the transaction and stored only after
                    ' Commit succeeds, so a failed commit keeps the old token.
                    Dim savedRevision = InvoiceLifecycle.ReadInvoiceRevision(db, tr, invId)
                    tr.Commit()
                    _selectedInvoiceRevision = savedRevision
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' The failure is recorded through the connection string rather than the disposed
            ' transaction, with the revision this screen still holds.
            InvoiceTracking.RecordInvoiceFailure(cs, invId, GetInvoiceAuditUser(), "رفض تعديل صلاحية", _selectedInvoiceRevision, ex.Message)
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the invoice number and the customer code and type for an invoice. The outputs are
    ''' cleared first, so early returns leave them empty. Returns True only when a row exists with a
    ''' non-blank invoice number. A missing customer yields an empty code and type because of the
    ''' LEFT JOIN.
    ''' </summary>
    Private Function TryGetSelectedInvoiceReceiptInfo(invoiceId As Integer, ByRef invoiceNo As String, ByRef customerCode As String, ByRef customerType As String) As Boolean
        invoiceNo = ""
        customerCode = ""
        customerType = ""

        If invoiceId <= 0 Then Return False

        Try
            Using db As New SqlConnection(cs)
                db.Open()

                Using cmd As New SqlCommand("SELECT RTRIM(ISNULL(InvoiceInfo.InvoiceNo,'')) AS InvoiceNo, " &
                                            "RTRIM(ISNULL(Customer.CustomerID,'')) AS CustomerCode, " &
                                            "RTRIM(ISNULL(Customer.CustomerType,'')) AS CustomerType " &
                                            "FROM dbo.InvoiceInfo " &
                                            "LEFT OUTER JOIN dbo.Customer ON Customer.ID = InvoiceInfo.CustomerID " &
                                            "WHERE InvoiceInfo.Inv_ID=@InvID", db)
                    cmd.Parameters.AddWithValue("@InvID", invoiceId)
                    Using reader = cmd.ExecuteReader()
                        If Not reader.Read() Then Return False
                        invoiceNo = reader("InvoiceNo").ToString().Trim()
                        customerCode = reader("CustomerCode").ToString().Trim()
                        customerType = reader("CustomerType").ToString().Trim()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' A row with an empty InvoiceNo is treated the same as no row.
        Return invoiceNo <> ""
    End Function

    Private Sub dgwInvoices_SelectionChanged(sender As Object, e As EventArgs) Handles dgwInvoices.SelectionChanged
        ' Every selection change reloads the items, which also resets the stored revision for the
        ' newly selected invoice. Mono raises it while the closed screen is disposed, after the
        ' items grid is gone.
        If Disposing Then Return
        LoadSelectedInvoiceItems()
        LoadSelectedInvoiceDeliveryLog(False)
    End Sub

    ''' <summary>
    ''' Rebuilds the items grid from the database for the selected invoice. The stock flag and
    ''' revision are reset before the id check, so with no selection the grid is empty and no value
    ''' is kept from the previous invoice.
    ''' </summary>
    Private Sub LoadSelectedInvoiceItems()
        ConfigureItemsGrid()
        dgwItems.Rows.Clear()
        _selectedInvoiceStockApplied = False
        _selectedInvoiceRevision = Nothing

        Dim invId = GetSelectedInvoiceId()
        If invId <= 0 Then Return

        Try
            ' The order clause and line id column are resolved on each load. The ExpiryDate column
            ' is optional; without it the query selects NULL, so the reader code works unchanged.
            Dim orderClause = GetInvoiceProductOrderByExpression()
            Dim productLineIdColumn = GetInvoiceProductLineIdColumn()
            Dim hasExpiryColumn = TableHasColumn("Invoice_Product", "ExpiryDate")
            ' Qty is stored in base units, and DisplayQty divides it by UnitQty: Qty 24 with
            ' UnitQty 12 shows 2. A zero or null UnitQty falls back to the raw Qty, which avoids
            ' division by zero. LineID becomes 0 when no line id column exists, and that later
            ' blocks expiry saves.
            Dim query As String =
                    "SELECT " & If(productLineIdColumn <> "", "ISNULL(Invoice_Product." & productLineIdColumn & ",0)", "0") & " AS LineID, " &
                    "RTRIM(ISNULL(Product.ProductCode,'')) AS ProductCode, " &
                    "RTRIM(ISNULL(Product.ProductName,'')) AS ProductName, " &
                    "ISNULL(Invoice_Product.ProductID,0) AS ProductID, " &
                    "RTRIM(ISNULL(Invoice_Product.Barcode,'')) AS Barcode, " &
                    "RTRIM(ISNULL(Invoice_Product.UnitName,'')) AS UnitName, " &
                    "ISNULL(Invoice_Product.UnitQty,1) AS UnitQty, " &
                    "ISNULL(Invoice_Product.Qty,0) AS BaseQty, " &
                    "CASE WHEN ISNULL(Invoice_Product.UnitQty,0) > 0 THEN Invoice_Product.Qty / Invoice_Product.UnitQty ELSE Invoice_Product.Qty END AS DisplayQty, " &
                    "ISNULL(Invoice_Product.SellingPrice,0) AS SellingPrice, " &
                    "ISNULL(Invoice_Product.Discount,0) AS Discount, " &
                    "ISNULL(Invoice_Product.TotalAmount,0) AS TotalAmount " &
                    If(hasExpiryColumn, ", Invoice_Product.ExpiryDate ", ", NULL AS ExpiryDate ") &
                    "FROM dbo.Invoice_Product " &
                    "LEFT OUTER JOIN dbo.Product ON Product.PID = Invoice_Product.ProductID " &
                    "WHERE Invoice_Product.InvoiceID=@InvID " &
                    "ORDER BY " & orderClause

            Using db As New SqlConnection(cs)
                db.Open()
                ' The revision read here is the token that later expiry saves compare against.
                _selectedInvoiceRevision = InvoiceLifecycle.ReadInvoiceRevision(db, Nothing, invId)
                _selectedInvoiceStockApplied = IsInvoiceStockAlreadyApplied(invId, db)
                Using cmd As New SqlCommand(query, db)
                    cmd.Parameters.AddWithValue("@InvID", invId)
                    Using reader = cmd.ExecuteReader()
                        ' Set while rows are filled so CellValueChanged ignores these programmatic
                        ' writes. It is cleared after the loop and also in the catch.
                        _isLoadingItemRows = True
                        While reader.Read()
                            Dim storedExpiry As String = ""
                            If reader("ExpiryDate") IsNot DBNull.Value Then
                                ' A stored date is reduced to two-digit month and four-digit year
                                ' text in invariant culture, dropping the day, and is then
                                ' normalized.
                                storedExpiry = Convert.ToDateTime(reader("ExpiryDate")).ToString("MM/yyyy", CultureInfo.InvariantCulture)
                            End If

                            Dim rowIndex = dgwItems.Rows.Add()
                            Dim dgRow = dgwItems.Rows(rowIndex)
                            Dim unitFactor As Decimal = CDec(Val(reader("UnitQty")))
                            Dim normalizedStoredExpiry = NormalizeExpiryText(storedExpiry)
                            ' A non-positive factor is forced to 1, so the line is treated as
                            ' being in base units.
                            If unitFactor <= 0D Then unitFactor = 1D
                            dgRow.Cells("colItemCode").Value = reader("ProductCode")
                            dgRow.Cells("colItemName").Value = reader("ProductName")
                            ' The stored unit name and factor are passed so the saved unit stays
                            ' selectable and selected.
                            BindUnitOptionsForRow(dgRow, CInt(Val(reader("ProductID"))), reader("UnitName").ToString().Trim(), unitFactor)
                            dgRow.Cells("colQty").Value = Format(CDec(Val(reader("DisplayQty"))), "0.##")
                            dgRow.Cells("colPrice").Value = Format(CDec(Val(reader("SellingPrice"))), "0.00")
                            dgRow.Cells("colDiscount").Value = Format(CDec(Val(reader("Discount"))), "0.00")
                            dgRow.Cells("colItemTotal").Value = Format(CDec(Val(reader("TotalAmount"))), "0.00")
                            dgRow.Cells(ItemLineIdColumnName).Value = CInt(Val(reader("LineID")))
                            dgRow.Cells(ItemProductIdColumnName).Value = CInt(Val(reader("ProductID")))
                            dgRow.Cells(ItemBarcodeColumnName).Value = reader("Barcode").ToString().Trim()
                            dgRow.Cells(ItemUnitFactorColumnName).Value = unitFactor
                            dgRow.Cells(ItemBaseQtyColumnName).Value = CDec(Val(reader("BaseQty")))
                            dgRow.Cells(ItemStoredExpiryColumnName).Value = normalizedStoredExpiry
                            ' The option list is bound after the hidden stored-expiry cell is
                            ' filled. The visible cell is then assigned the same normalized text.
                            BindExpiryOptionsForRow(dgRow)
                            dgRow.Cells("colExpiry").Value = normalizedStoredExpiry
                        End While
                        _isLoadingItemRows = False
                    End Using
                End Using
            End Using

            ' Balances are refreshed only after the reader is closed and every row exists,
            ' skipping the placeholder new row.
            For Each dgRow As DataGridViewRow In dgwItems.Rows
                If dgRow Is Nothing OrElse dgRow.IsNewRow Then Continue For
                RefreshItemRowBalances(dgRow)
            Next
        Catch ex As Exception
            _isLoadingItemRows = False
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Combo edits in the expiry and unit columns are committed as soon as they become dirty, so
    ''' CellValueChanged fires on selection rather than when the cell loses focus.
    ''' </summary>
    Private Sub dgwItems_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgwItems.CurrentCellDirtyStateChanged
        If dgwItems Is Nothing OrElse dgwItems.CurrentCell Is Nothing Then Return
        If dgwItems.IsCurrentCellDirty AndAlso (String.Equals(dgwItems.CurrentCell.OwningColumn.Name, "colExpiry", StringComparison.OrdinalIgnoreCase) OrElse
                                                String.Equals(dgwItems.CurrentCell.OwningColumn.Name, "colUnitName", StringComparison.OrdinalIgnoreCase)) Then
            dgwItems.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Any exception during the permission check counts as no permission.
    ''' </summary>
    Private Function CanEditSuspendedItemUnits() As Boolean
        Try
            Return SalesSuspendPolicy.CurrentUserCanEditSuspendedSale(cs)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills one row's unit combo with up to three product unit levels; each value is the factor to
    ''' the smallest unit. Factors within 0.0001 count as equal, so the first level keeps the entry
    ''' and later duplicates are dropped. An error while loading units is ignored, which leaves only
    ''' the saved unit.
    ''' </summary>
    Private Sub BindUnitOptionsForRow(row As DataGridViewRow, productId As Integer, savedUnitName As String, savedFactor As Decimal)
        Const factorEpsilon As Decimal = 0.0001D

        Dim unitCell = TryCast(row.Cells("colUnitName"), DataGridViewComboBoxCell)
        If unitCell Is Nothing Then Return

        Dim table As New DataTable()
        table.Columns.Add("Factor", GetType(Decimal))
        table.Columns.Add("UnitName", GetType(String))

        Dim seenFactors As New List(Of (Factor As Decimal, Name As String))()

        If productId > 0 Then
            Try
                Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
                For level As Integer = 1 To 3
                    Dim unitName As String = If(ProductUnitHelper.GetUnitNameByLevel(unitInfo, level), "").Trim()
                    If unitName = "" Then Continue For
                    Dim factor As Decimal = ProductUnitHelper.GetFactorToSmall(unitInfo, level)
                    If factor <= 0D Then Continue For

                    ' A level close to the saved factor takes the saved factor and name exactly.
                    ' For example, a level factor of 12.00001 against a saved 12 becomes 12, so
                    ' setting unitCell.Value to savedFactor finds a matching item.
                    If savedFactor > 0D AndAlso Math.Abs(factor - savedFactor) < factorEpsilon Then
                        factor = savedFactor
                        If savedUnitName <> "" Then unitName = savedUnitName
                    End If

                    If Not seenFactors.Exists(Function(x) Math.Abs(x.Factor - factor) < factorEpsilon) Then
                        seenFactors.Add((factor, unitName))
                    End If
                Next
            Catch
            End Try
        End If

        ' Guarantee the SAVED unit stays selectable even if product units changed since.
        If savedFactor > 0D AndAlso Not seenFactors.Exists(Function(x) Math.Abs(x.Factor - savedFactor) < factorEpsilon) Then
            ' The saved unit is inserted at the top. With no saved name, the factor itself is the
            ' label, so 0.5 shows as "0.5".
            seenFactors.Insert(0, (savedFactor, If(savedUnitName <> "", savedUnitName, savedFactor.ToString("0.####"))))
        End If

        For Each entry As (Factor As Decimal, Name As String) In seenFactors
            Dim nameText As String = entry.Name
            Dim entryName As String = entry.Name
            ' Entries sharing a display name get their factor appended: two "Box" units with
            ' factors 6 and 12 show as "Box (6)" and "Box (12)".
            Dim sameNameCount As Integer = seenFactors.FindAll(Function(x) x.Name = entryName).Count
            If sameNameCount > 1 Then nameText &= " (" & entry.Factor.ToString("0.####") & ")"
            table.Rows.Add(entry.Factor, nameText)
        Next

        ' DataSource is cleared first so DisplayMember and ValueMember are set while no old table
        ' is bound, and the new table is assigned last.
        unitCell.DataSource = Nothing
        unitCell.DisplayMember = "UnitName"
        unitCell.ValueMember = "Factor"
        unitCell.DataSource = table

        ' Without a saved factor, the cell value is left as it is.
        If savedFactor > 0D Then
            unitCell.Value = savedFactor
        End If
    End Sub

    ''' <summary>
    ''' Reacts to a unit picked in the grid, where the combo value is the factor. An unreadable or
    ''' non-positive value, or the current factor, is ignored. With no selected invoice or no
    ''' permission, the selection is reverted, and a warning appears only in the permission case.
    ''' </summary>
    Private Sub HandleItemUnitChanged(row As DataGridViewRow)
        Dim currentFactor As Decimal = CDec(Val(row.Cells(ItemUnitFactorColumnName).Value))
        Dim newFactor As Decimal = 0D

        Try
            If row.Cells("colUnitName").Value IsNot Nothing AndAlso row.Cells("colUnitName").Value IsNot DBNull.Value Then
                newFactor = Convert.ToDecimal(row.Cells("colUnitName").Value)
            End If
        Catch
            newFactor = 0D
        End Try

        If newFactor <= 0D OrElse newFactor = currentFactor Then Return

        Dim revertSelection = Sub()
                                  ' The flag is set around the revert so the resulting
                                  ' CellValueChanged does not call back into this method.
                                  _isLoadingItemRows = True
                                  row.Cells("colUnitName").Value = If(currentFactor > 0D, CObj(currentFactor), Nothing)
                                  _isLoadingItemRows = False
                              End Sub

        Dim invId = GetSelectedInvoiceId()
        If invId <= 0 OrElse Not CanEditSuspendedItemUnits() Then
            revertSelection.Invoke()
            If invId > 0 Then
                MessageBox.Show("تعديل وحدة البيع مسموح بس لمن عنده صلاحية «تعديل فاتورة بيع معلقة».", "تعديل الوحدة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return
        End If
        ' Pin the invoice/line/factor at this moment because async work can move CurrentCell.
        Dim expectedRevision = _selectedInvoiceRevision
        Dim lineIndex = row.Index
        Dim productId = CInt(Val(row.Cells(ItemProductIdColumnName).Value))
        ' Set before the deferred call so CellValueChanged ignores further unit changes until
        ' ApplyItemUnitChange finishes.
        _itemEditInProgress = True
        ' BeginInvoke runs the change after the current grid event has returned, outside the cell
        ' edit in progress.
        BeginInvoke(New Action(Sub() ApplyItemUnitChange(invId, expectedRevision, lineIndex, productId, newFactor)))
    End Sub

    ''' <summary>
    ''' Ends any edit and clears the current cell. It then has a temporary frmPOS apply the new
    ''' factor to the given line index and product, using the revision captured when the change was
    ''' requested. Failures are logged and shown. _itemEditInProgress is cleared in Finally, and
    ''' AfterInvoiceItemsEdited runs after either success or a handled failure.
    ''' </summary>
    Private Sub ApplyItemUnitChange(invoiceId As Integer, expectedRevision As Long?, lineIndex As Integer, productId As Integer, newFactor As Decimal)
        Try
            Try
                ' Errors here are ignored so a grid that cannot end its edit does not stop the
                ' change.
                dgwItems.EndEdit()
                dgwItems.CurrentCell = Nothing
            Catch
            End Try
            Dim procUserID As String = ""
            Dim procUserName As String = ""
            Dim procRoleName As String = ""
            GetProcessorUser(procUserID, procUserName, procRoleName)
            Using pos As New frmPOS()
                pos.SetSuspendedInvoiceLineUnitDirectly(invoiceId, expectedRevision, Me, procUserID, procUserName, procRoleName, lineIndex, productId, newFactor)
            End Using
        Catch ex As Exception
            OpenPerfTrace.LogLine("SuspendedEdit", "change unit failed: " & ex.ToString())
            MessageBox.Show(ex.Message, "تعديل الوحدة", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _itemEditInProgress = False
        End Try
        AfterInvoiceItemsEdited(invoiceId)
    End Sub

    ''' <summary>
    ''' Routes committed changes from the unit column to HandleItemUnitChanged and from the expiry
    ''' column to a save; other columns are ignored. Header indices and writes made while
    ''' _isLoadingItemRows is set are skipped.
    ''' </summary>
    Private Sub dgwItems_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgwItems.CellValueChanged
        If _isLoadingItemRows OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return

        If String.Equals(dgwItems.Columns(e.ColumnIndex).Name, "colUnitName", StringComparison.OrdinalIgnoreCase) Then
            Dim unitRow = dgwItems.Rows(e.RowIndex)
            If unitRow IsNot Nothing AndAlso Not unitRow.IsNewRow AndAlso Not _itemEditInProgress Then
                HandleItemUnitChanged(unitRow)
            End If
            Return
        End If

        If Not String.Equals(dgwItems.Columns(e.ColumnIndex).Name, "colExpiry", StringComparison.OrdinalIgnoreCase) Then Return

        Dim row = dgwItems.Rows(e.RowIndex)
        If row Is Nothing OrElse row.IsNewRow Then Return

        ' Both values are normalized so a formatting difference alone does not cause a save. An
        ' unchanged value only refreshes balances.
        Dim originalExpiry = NormalizeExpiryText(row.Cells(ItemStoredExpiryColumnName).Value)
        Dim newExpiry = NormalizeExpiryText(row.Cells("colExpiry").Value)

        If originalExpiry = newExpiry Then
            RefreshBalancesForProduct(CInt(Val(row.Cells(ItemProductIdColumnName).Value)))
            Return
        End If

        ' On failure, the visible cell is restored to the stored expiry with the loading flag set,
        ' so this handler is not entered again.
        If Not PersistSuspendedItemExpiry(row, newExpiry) Then
            _isLoadingItemRows = True
            row.Cells("colExpiry").Value = originalExpiry
            _isLoadingItemRows = False
            RefreshBalancesForProduct(CInt(Val(row.Cells(ItemProductIdColumnName).Value)))
            Return
        End If

        ' On success, the hidden stored expiry becomes the baseline for the next comparison. The
        ' options are rebound before the visible value is assigned again.
        row.Cells(ItemStoredExpiryColumnName).Value = newExpiry
        BindExpiryOptionsForRow(row)
        row.Cells("colExpiry").Value = newExpiry
        RefreshBalancesForProduct(CInt(Val(row.Cells(ItemProductIdColumnName).Value)))
    End Sub

    Private Sub dgwItems_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgwItems.DataError
        ' Silently swallow parse/cast failures so the grid never shows its default data error dialog.
        e.ThrowException = False
    End Sub

    ''' <summary>
    ''' Returns the first open frmMainMenu, or Nothing when none is open.
    ''' </summary>
    Private Function GetOpenMainMenu() As frmMainMenu
        For Each frm As Form In Application.OpenForms
            Dim mainMenu = TryCast(frm, frmMainMenu)
            If mainMenu IsNot Nothing Then Return mainMenu
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Pending edits in the invoice grid are committed first so a tick made just before the click
    ''' is counted. With one checked invoice, its row is selected and finalized alone. With several,
    ''' their grand totals are summed, a bulk dialog asks for confirmation, and then all of them are
    ''' finalized.
    ''' </summary>
    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        If dgwInvoices IsNot Nothing Then
            If dgwInvoices.IsCurrentCellDirty Then dgwInvoices.CommitEdit(DataGridViewDataErrorContexts.Commit)
            dgwInvoices.EndEdit()
        End If

        Dim selectedInvoiceIds = GetCheckedInvoiceIds()
        If selectedInvoiceIds.Count = 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة واحدة على الأقل.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If selectedInvoiceIds.Count = 1 Then
            For Each dgwRow As DataGridViewRow In dgwInvoices.Rows
                If dgwRow.IsNewRow Then Continue For
                If GetInvoiceIdFromGridRow(dgwRow) = selectedInvoiceIds(0) Then
                    SelectInvoiceGridRow(dgwRow)
                    Exit For
                End If
            Next
            FinalizeSelectedSuspendedInvoice()
            Return
        End If

        Dim totalAmount As Decimal = 0D
        For Each dgwRow As DataGridViewRow In dgwInvoices.Rows
            If dgwRow.IsNewRow Then Continue For
            Dim rowInvoiceId = GetInvoiceIdFromGridRow(dgwRow)
            ' Only checked invoices add to the total shown in the confirmation dialog.
            If selectedInvoiceIds.Contains(rowInvoiceId) Then totalAmount += GetInvoiceGridDecimalValue(dgwRow, 9, New String() {"colGrandTotal", "GrandTotal"})
        Next

        Using bulkDialog As New frmSuspendedBulkSaveDialog(selectedInvoiceIds.Count, totalAmount)
            ' Any result other than OK cancels without finalizing.
            If bulkDialog.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using

        FinalizeSelectedSuspendedInvoices(selectedInvoiceIds)
    End Sub

    ''' <summary>
    ''' Returns ticked invoice ids in grid order, skipping ids of 0 or below and duplicates. A null
    ''' cell counts as unticked, and the list is empty when the selection column does not exist.
    ''' </summary>
    Private Function GetCheckedInvoiceIds() As List(Of Integer)
        Dim result As New List(Of Integer)()
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If row.IsNewRow OrElse Not dgwInvoices.Columns.Contains(InvoiceSelectedColumnName) Then Continue For
            If Convert.ToBoolean(If(row.Cells(InvoiceSelectedColumnName).Value, False)) Then
                Dim invoiceId = GetInvoiceIdFromGridRow(row)
                If invoiceId > 0 AndAlso Not result.Contains(invoiceId) Then result.Add(invoiceId)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Moves the current cell to the matching row's invoice number cell and selects that row.
    ''' Nothing changes when no row matches.
    ''' </summary>
    Private Sub SelectInvoiceRow(invoiceId As Integer)
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If GetInvoiceIdFromGridRow(row) = invoiceId Then
                dgwInvoices.CurrentCell = row.Cells("colInvoiceNo")
                row.Selected = True
                Exit For
            End If
        Next
    End Sub

End Class
