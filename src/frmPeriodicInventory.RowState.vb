' Keeps the periodic inventory grid's rows in step with their products and with what the user
' typed, and decides which rows count as changed when the audit is saved. Each grid row carries an
' AuditRowState in its Tag; CaptureRowState fills it with a baseline of the editable cells, and
' RowHasTrackedChanges, GetRowChangeLabels and RefreshAuditRowFromProductCard compare the live
' cells against that baseline. RowHasRealChange adds a database-backed comparison of the new base
' quantity and expiry against the current stock, and GetRealChangedAuditRows and BuildSaveSummary
' build on these checks. Expiry text passes through NormalizeExpiryText before it is validated or
' compared, so "0628", "06/28" and "06/2028" all count as the same value. Product facts such as
' expiry tracking and card data are read from dbo.Product with parameterized queries on the
' connection string cs.
Imports System.Data.SqlClient

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

#Region "Warehouse change handling"

    Private Sub cmbWarehouse_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbWarehouse.SelectedIndexChanged
        ' The handler is ignored while the form is loading, and also while _isLoadingForm is
        ' raised during the rollback below, so restoring the previous selection does not re-enter
        ' this logic.
        If _isLoadingForm Then Exit Sub
        If Not Me.IsHandleCreated Then Exit Sub

        Dim newWarehouseId As Integer? = GetSelectedWarehouseIdValue()

        ' The user is asked to confirm only when at least one row is bound to a product; a grid
        ' with only blank rows switches warehouse without a prompt.
        If HasResolvedRows() Then
            Dim r As System.Windows.Forms.DialogResult = MessageBox.Show(
                "تغيير المخزن سيعيد تحميل سطور الجرد الحالية. هل تريد المتابعة؟",
                PeriodicInventoryAdjustmentReason,
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Question)

            If r = System.Windows.Forms.DialogResult.No Then
                ' Choosing No puts the last accepted warehouse back into the combo, with the guard
                ' raised so that the change this causes exits at the top of the handler.
                _isLoadingForm = True
                Try
                    WarehouseHelper.SelectWarehouseInCombo(cmbWarehouse, _lastWarehouseId, _lastWarehouseName)
                Finally
                    _isLoadingForm = False
                End Try
                Exit Sub
            End If

            ' Choosing Yes drops every row and the highlight cache, then leaves one blank entry
            ' row so the grid can still be typed into.
            dgwAudit.Rows.Clear()
            ClearRecentAuditHighlightCache()
            AddEmptyAuditRow()
            UpdateItemsCount()
        End If

        ' The accepted selection is remembered here, and a later No answer restores it.
        _lastWarehouseId = newWarehouseId
        _lastWarehouseName = GetSelectedWarehouseNameValue()
        RefreshRecentAuditHighlights()
        MarkAuditDirty()
    End Sub

    ''' <summary>
    ''' Reports whether any committed row has a product id above zero. Val turns empty or
    ''' non-numeric cells into 0, so such rows do not count.
    ''' </summary>
    Private Function HasResolvedRows() As Boolean
        For Each row As DataGridViewRow In dgwAudit.Rows
            If row.IsNewRow Then Continue For
            Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
            If productId > 0 Then Return True
        Next
        Return False
    End Function
#End Region
#Region "Add/Remove helpers"
    ''' <summary>
    ''' Appends a blank row only when the grid is empty or its last row is fully resolved. For
    ''' example, if the last row has a product id but no selling price, it is not completed and no
    ''' row is added, so at most one unfinished row trails the grid.
    ''' </summary>
    Private Sub AddEmptyAuditRow()
        If dgwAudit.Rows.Count > 0 Then
            Dim lastRow As DataGridViewRow = dgwAudit.Rows(dgwAudit.Rows.Count - 1)
            If IsAuditRowEmpty(lastRow) OrElse Not IsAuditRowCompleted(lastRow) Then
                Exit Sub
            End If
        End If

        Dim newRowIndex As Integer = dgwAudit.Rows.Add()
        Dim row As DataGridViewRow = dgwAudit.Rows(newRowIndex)

        ' Quantity cells start as the string "0" so that GetCellDecimal reads them as 0 rather
        ' than relying on an empty value.
        row.Cells("colCurrentQty").Value = "0"
        row.Cells("colNewQty").Value = "0"
        row.Cells("colDifference").Value = "0"
        row.Cells("colSellingPriceBase").Value = Nothing
        row.Cells("colUnitLevel").Value = Nothing
        row.Cells("colCurrentQtyBase").Value = "0"
        row.Cells("colNewQtyBase").Value = "0"
        ' The baseline is captured with an empty expiry key. Until the user edits the row,
        ' RowHasTrackedChanges reports no change for it.
        CaptureRowState(row, "")
    End Sub

    ''' <summary>
    ''' A row is empty when it has no positive product id and the code, barcode, name and category
    ''' cells are all blank after trimming. A missing row or the grid's new-row placeholder also
    ''' counts as empty.
    ''' </summary>
    Private Function IsAuditRowEmpty(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return True

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId > 0 Then Return False

        Dim productCode As String = GetCellText(row, "colProductCode")
        Dim barcode As String = GetCellText(row, "colBarcode")
        Dim productName As String = GetCellText(row, "colProductName")
        Dim category As String = GetCellText(row, "colCategory")

        Return productCode = "" AndAlso barcode = "" AndAlso productName = "" AndAlso category = ""
    End Function

    ''' <summary>
    ''' A row is completed only when it has a positive product id and a non-blank code, name, unit
    ''' name and selling price. The selling price is checked only as text, so "0" counts as present.
    ''' </summary>
    Private Function IsAuditRowCompleted(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return False

        Dim productCode As String = GetCellText(row, "colProductCode")
        Dim productName As String = GetCellText(row, "colProductName")
        Dim unitName As String = GetCellText(row, "colUnitName")
        Dim sellingPrice As String = GetCellText(row, "colSellingPrice")

        Return productCode <> "" AndAlso
               productName <> "" AndAlso
               unitName <> "" AndAlso
               sellingPrice <> ""
    End Function

    ''' <summary>
    ''' Returns the trimmed cell text, or "" when the row is missing, the grid has no column of that
    ''' name, or the value is Nothing or DBNull. This lets callers compare against "" without null
    ''' checks.
    ''' </summary>
    Private Function GetCellText(row As DataGridViewRow, columnName As String) As String
        If row Is Nothing OrElse Not dgwAudit.Columns.Contains(columnName) Then Return ""
        Dim value As Object = row.Cells(columnName).Value
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    Private Function GetCellDecimal(row As DataGridViewRow, columnName As String) As Decimal
        ' Val reads only the leading number using '.' as the separator, so "12.5abc" gives 12.5
        ' and "" or any text gives 0.
        Return CDec(Val(GetCellText(row, columnName)))
    End Function

    ''' <summary>
    ''' Rounds to 4 decimals, then snaps to the nearest whole number when within 0.0001 of it. For
    ''' example, 4.0001 becomes 4 and 2.99996 rounds to 3.0000 and so returns 3, while 2.5 stays
    ''' 2.5.
    ''' </summary>
    Private Function NormalizeAuditQtyValue(value As Decimal) As Decimal
        Dim normalized As Decimal = Math.Round(value, 4)
        Dim nearestInteger As Decimal = Math.Round(normalized, 0)

        If Math.Abs(normalized - nearestInteger) <= 0.0001D Then
            Return nearestInteger
        End If

        Return normalized
    End Function

    Private Function FormatAuditQtyValue(value As Decimal) As String
        ' "0.####" leaves out trailing zeros, so 3 prints as "3" and 2.5000 as "2.5".
        Return NormalizeAuditQtyValue(value).ToString("0.####")
    End Function

    ''' <summary>
    ''' The row's Tag is expected to hold its AuditRowState. TryCast returns Nothing for any other
    ''' Tag content, and a new state is attached only when createIfMissing is set.
    ''' </summary>
    Private Function GetAuditRowState(row As DataGridViewRow, Optional createIfMissing As Boolean = False) As AuditRowState
        If row Is Nothing Then Return Nothing

        Dim state As AuditRowState = TryCast(row.Tag, AuditRowState)
        If state Is Nothing AndAlso createIfMissing Then
            state = New AuditRowState()
            row.Tag = state
        End If

        Return state
    End Function

    ''' <summary>
    ''' Records the row's current barcode, new quantity, new expiry, selling price, category and
    ''' unit level as the baseline for later change checks. When hasExpiryTracking is not supplied,
    ''' the flag already on the state is kept.
    ''' </summary>
    Private Sub CaptureRowState(row As DataGridViewRow, currentExpiryKey As String, Optional hasExpiryTracking As Boolean? = Nothing)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim state As AuditRowState = GetAuditRowState(row, True)
        ' If(currentExpiryKey, "") guards against Nothing before Trim is called.
        state.CurrentExpiryKey = If(currentExpiryKey, "").Trim()
        If hasExpiryTracking.HasValue Then state.HasExpiryTracking = hasExpiryTracking.Value
        state.InitialBarcode = GetCellText(row, "colBarcode")
        state.InitialNewQty = GetCellDecimal(row, "colNewQty")
        ' The expiry is stored in normalized form so that later comparisons, which also normalize,
        ' are not upset by a different spelling of the same month.
        state.InitialNewExpiry = NormalizeExpiryText(row.Cells("colNewExpiry").Value)
        state.InitialSellingPrice = GetCellDecimal(row, "colSellingPrice")
        state.InitialCategory = GetCellText(row, "colCategory")
        state.InitialUnitLevel = GetAuditRowUnitLevel(row, Nothing)
    End Sub

    ''' <summary>
    ''' The query uses product_has_expire when it is set. Otherwise it treats the product as tracked
    ''' when ExpiryDate, converted to text and trimmed, is not blank. No matching product, NULL or a
    ''' zero result all give False.
    ''' </summary>
    Private Function LoadProductHasExpiryTracking(productId As Integer) As Boolean
        If productId <= 0 Then Return False

        Dim query As String = "SELECT ISNULL(product_has_expire, CASE WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1 END) FROM dbo.Product WHERE PID=@PID"
        Using con As New SqlConnection(cs)
            con.Open()
            Using cmd As New SqlCommand(query, con)
                cmd.Parameters.AddWithValue("@PID", productId)
                Dim result As Object = cmd.ExecuteScalar()
                If result Is Nothing OrElse result Is DBNull.Value Then Return False
                Return Convert.ToInt32(Val(result.ToString())) > 0
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The flag cached in the row state is used when present, so the database is read only once per
    ''' row.
    ''' </summary>
    Private Function RowRequiresExpiryTracking(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False

        Dim state As AuditRowState = GetAuditRowState(row)
        If state IsNot Nothing Then Return state.HasExpiryTracking

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return False

        ' When a row has no state yet, the flag is loaded and CaptureRowState attaches it. That
        ' call also takes the row's cell values at this moment as its change baseline.
        Dim hasExpiryTracking As Boolean = LoadProductHasExpiryTracking(productId)
        CaptureRowState(row, GetCurrentExpiryKey(row), hasExpiryTracking)
        Return hasExpiryTracking
    End Function

    ''' <summary>
    ''' A new expiry is demanded only for expiry-tracked products whose new base quantity is not
    ''' zero; a count of zero needs no expiry. Unit info is loaded fresh on each call.
    ''' </summary>
    Private Function RowShouldRequireNewExpiry(row As DataGridViewRow) As Boolean
        If Not RowRequiresExpiryTracking(row) Then Return False
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(CInt(Val(row.Cells("colProductID").Value)))
        Return GetAuditRowNewQtyBase(row, unitInfo, 0D) <> 0D
    End Function

    Private Function ValidateAuditRowExpiry(row As DataGridViewRow, showMessage As Boolean, focusIfInvalid As Boolean) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return True

        ' The normalized text is written back into the cell, so entries such as "0628" show as
        ' "06/2028" after validation.
        Dim normalizedExpiry As String = NormalizeExpiryText(row.Cells("colNewExpiry").Value)
        row.Cells("colNewExpiry").Value = normalizedExpiry

        ' A missing new expiry is an error only when the row needs one and either this is the
        ' final save (_validatingFinalSave) or the stock already has a current expiry. During
        ' ordinary edits, a row with no current expiry may stay blank.
        If RowShouldRequireNewExpiry(row) AndAlso (_validatingFinalSave OrElse NormalizeExpiryText(row.Cells("colCurrentExpiry").Value) <> "") AndAlso normalizedExpiry = "" Then
            If showMessage Then
                MessageBox.Show(
                    "الصنف """ & GetCellText(row, "colProductName") & """ في السطر رقم " & (row.Index + 1).ToString() & " ليه صلاحية في كارت الصنف: اكتب تاريخ الصلاحية الجديدة (زي 0628 أو 06/2028)." &
                    vbCrLf & "لو الصنف فعلًا مالوش صلاحية، شيل علامة الصلاحية من كارت الصنف.",
                    PeriodicInventoryAdjustmentReason,
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
            End If

            If focusIfInvalid Then
                FocusRowNewExpiry(row, True)
            End If

            Return False
        End If

        ' Non-empty text that NormalizeExpiryText could not turn into MM/yyyy stays unchanged and
        ' is rejected here by IsValidExpiryText.
        If normalizedExpiry <> "" AndAlso Not IsValidExpiryText(normalizedExpiry) Then
            If showMessage Then
                MessageBox.Show("صيغة الصلاحية يجب أن تكون مثل 0828 أو 08/2028.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            If focusIfInvalid Then
                FocusRowNewExpiry(row, True)
            End If

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads one product's card fields for refreshing a grid row. It returns Nothing when the id is
    ''' not positive, when no product matches, or after a database error, which is shown to the user
    ''' instead of being thrown.
    ''' </summary>
    Private Function LoadAuditProductCardSnapshot(productId As Integer) As ProductAuditLookupData
        If productId <= 0 Then Return Nothing

        Try
            Using con As New SqlConnection(cs)
                con.Open()

                ' The category comes from the Category table reached through the subcategory, then
                ' from the product's own Category text, then from the subcategory's Category
                ' column. Blank values fall through to the next source, and the LEFT JOINs keep
                ' products that have no subcategory.
                Dim query As String =
                    "SELECT TOP 1" & vbCrLf &
                    "    p.PID," & vbCrLf &
                    "    RTRIM(p.ProductCode) AS ProductCode," & vbCrLf &
                    "    " & AppRuntimeSettings.ProductDisplayNameSql("p") & " AS ProductName," & vbCrLf &
                    "    RTRIM(ISNULL(p.Barcode, '')) AS Barcode," & vbCrLf &
                    "    LTRIM(RTRIM(CASE" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(c.CategoryName, ''))) <> '' THEN c.CategoryName" & vbCrLf &
                    "        WHEN LTRIM(RTRIM(ISNULL(p.Category, ''))) <> '' THEN p.Category" & vbCrLf &
                    "        ELSE ISNULL(sc.Category, '')" & vbCrLf &
                    "    END)) AS ProductCategory," & vbCrLf &
                    "    ISNULL(p.SellingPrice, 0) AS SellingPrice," & vbCrLf &
                    "    ISNULL(p.product_has_expire, CASE" & vbCrLf &
                    "        WHEN NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(NVARCHAR(50), p.ExpiryDate), ''))), '') IS NULL THEN 0 ELSE 1" & vbCrLf &
                    "    END) AS HasExpiryTracking" & vbCrLf &
                    "FROM dbo.Product p" & vbCrLf &
                    "LEFT OUTER JOIN dbo.SubCategory sc ON sc.ID = p.SubCategoryID" & vbCrLf &
                    "LEFT OUTER JOIN dbo.Category c ON c.CategoryID = sc.CategoryID" & vbCrLf &
                    "WHERE p.PID=@ProductID"

                Using cmd As New SqlCommand(query, con)
                    cmd.Parameters.AddWithValue("@ProductID", productId)

                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        If reader.Read() Then
                            Dim lookupData As New ProductAuditLookupData() With {
                                .ProductId = CInt(Val(reader("PID"))),
                                .ProductCode = reader("ProductCode").ToString().Trim(),
                                .ProductName = reader("ProductName").ToString().Trim(),
                                .Barcode = reader("Barcode").ToString().Trim(),
                                .CategoryName = reader("ProductCategory").ToString().Trim(),
                                .SellingPrice = CDec(Val(reader("SellingPrice"))),
                                .HasExpiryTracking = (Not reader.IsDBNull(reader.GetOrdinal("HasExpiryTracking")) AndAlso Convert.ToInt32(Val(reader("HasExpiryTracking").ToString())) > 0)
                            }

                            Return lookupData
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Pulls fresh card data into the row after the product has been edited. Code, barcode and name
    ''' are always overwritten; category and selling price are overwritten only when the user has
    ''' not changed them in the grid.
    ''' </summary>
    Private Sub RefreshAuditRowFromProductCard(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        Dim freshData As ProductAuditLookupData = LoadAuditProductCardSnapshot(productId)
        If freshData Is Nothing Then Exit Sub

        ' EnsureCategoryValueAvailable is called with the fresh category before it is written into
        ' the row.
        EnsureCategoryValueAvailable(freshData.CategoryName)

        row.Cells("colProductCode").Value = freshData.ProductCode
        row.Cells("colBarcode").Value = freshData.Barcode
        row.Cells("colProductName").Value = freshData.ProductName

        Dim state As AuditRowState = GetAuditRowState(row, True)
        ' The expiry flag is refreshed because the product card may have switched tracking on or
        ' off, and RowRequiresExpiryTracking reads this cached value.
        state.HasExpiryTracking = freshData.HasExpiryTracking

        Dim currentCategory As String = GetCellText(row, "colCategory")
        Dim originalCategory As String = GetCellText(row, "colOriginalCategory")
        ' The category is replaced only when the cell is blank or still equals the original value
        ' (ignoring case). Both cells are updated so that the next refresh compares against the
        ' new value.
        If currentCategory = "" OrElse String.Equals(currentCategory, originalCategory, StringComparison.OrdinalIgnoreCase) Then
            row.Cells("colCategory").Value = freshData.CategoryName
            row.Cells("colOriginalCategory").Value = freshData.CategoryName
        End If

        ' The selling price is overwritten only if it still matches the baseline to 4 decimals.
        ' For example, with a baseline of 10 and a cell of 10.0000 the card price is taken, but a
        ' user-entered 12 is kept.
        If Math.Round(GetCellDecimal(row, "colSellingPrice"), 4) = Math.Round(state.InitialSellingPrice, 4) Then
            row.Cells("colSellingPrice").Value = freshData.SellingPrice.ToString("0.####")
        End If

        ' The base selling price always follows the card, and RefreshAuditRowUnitCell then
        ' recomputes the unit cell from it.
        row.Cells("colSellingPriceBase").Value = freshData.SellingPrice.ToString("0.####")
        RefreshAuditRowUnitCell(row)
        ApplyRecentAuditHighlight(row)
        MarkAuditDirty()
    End Sub

    Private Sub OpenCurrentAuditProductCard()
        If dgwAudit Is Nothing OrElse dgwAudit.CurrentRow Is Nothing Then Exit Sub

        ' The row reference is taken before the modal dialog opens, so the refresh applies to this
        ' row even if the grid's current row changes in the meantime.
        Dim row As DataGridViewRow = dgwAudit.CurrentRow
        If row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then
            MessageBox.Show("تعذر تحديد الصنف المطلوب.", PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Try
            Using frm As New frmProduct()
                frm.lblUser.Text = _currentUserName
                frm.lblUserType.Text = _currentUserType
                frm.LoadProductForEdit(productId)
                ' ShowDialog blocks until the product form closes. The row is refreshed afterwards
                ' whatever the dialog result, and any exception is shown instead of being thrown.
                frm.ShowDialog(Me)
            End Using

            RefreshAuditRowFromProductCard(row)
        Catch ex As Exception
            MessageBox.Show(ex.Message, PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A row with no state is treated as changed, because it has no baseline to compare with.
    ''' Decimals are compared after rounding to 4 places and strings ignore case. Unit level is
    ''' compared as well, unlike in GetRowChangeLabels.
    ''' </summary>
    Private Function RowHasTrackedChanges(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False

        Dim state As AuditRowState = GetAuditRowState(row)
        If state Is Nothing Then Return True

        If Not String.Equals(GetCellText(row, "colBarcode"), state.InitialBarcode, StringComparison.OrdinalIgnoreCase) Then Return True
        If Math.Round(GetCellDecimal(row, "colNewQty"), 4) <> Math.Round(state.InitialNewQty, 4) Then Return True
        If Not String.Equals(NormalizeExpiryText(row.Cells("colNewExpiry").Value), state.InitialNewExpiry, StringComparison.OrdinalIgnoreCase) Then Return True
        If Math.Round(GetCellDecimal(row, "colSellingPrice"), 4) <> Math.Round(state.InitialSellingPrice, 4) Then Return True
        If GetAuditRowUnitLevel(row, Nothing) <> state.InitialUnitLevel Then Return True
        If Not String.Equals(GetCellText(row, "colCategory"), state.InitialCategory, StringComparison.OrdinalIgnoreCase) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Returns True for any tracked edit, and otherwise checks whether the counted stock differs
    ''' from the current stock. This lets an unedited row still count when its loaded new quantity
    ''' differs from the stock on hand.
    ''' </summary>
    Private Function RowHasRealChange(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return False
        If RowHasTrackedChanges(row) Then Return True

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return False

        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        ' Both base quantities are rounded away from zero to 4 places before the comparison, so
        ' tiny conversion remainders do not register as differences.
        Dim newBase As Decimal = Math.Round(GetAuditRowNewQtyBase(row, unitInfo, 0D), 4, MidpointRounding.AwayFromZero)
        Dim currentBase As Decimal = Math.Round(GetCellDecimal(row, "colCurrentQtyBase"), 4, MidpointRounding.AwayFromZero)

        If newBase <> currentBase Then Return True

        Dim currentExpiry As String = NormalizeExpiryText(row.Cells("colCurrentExpiry").Value)
        ' For products without expiry tracking the new expiry is taken as "", so any leftover text
        ' in the cell is ignored.
        Dim newExpiry As String = If(RowRequiresExpiryTracking(row), NormalizeExpiryText(row.Cells("colNewExpiry").Value), "")
        ' An expiry mismatch matters only when some stock is counted; with a new base quantity of
        ' zero, differing expiries are not a change.
        If newBase <> 0D AndAlso Not String.Equals(currentExpiry, newExpiry, StringComparison.OrdinalIgnoreCase) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Keeps input order and returns an empty list for Nothing, so callers can iterate the result
    ''' without a null check.
    ''' </summary>
    Private Function GetRealChangedAuditRows(rows As List(Of DataGridViewRow)) As List(Of DataGridViewRow)
        Dim changedRows As New List(Of DataGridViewRow)()
        If rows Is Nothing Then Return changedRows

        For Each row As DataGridViewRow In rows
            If RowHasRealChange(row) Then
                changedRows.Add(row)
            End If
        Next

        Return changedRows
    End Function

    ''' <summary>
    ''' Both deletes run in one transaction and only when the header's StatusID, with NULL treated
    ''' as 2, is 1 or 2. Headers with any other status, and their details, are left untouched.
    ''' </summary>
    Private Sub DeletePendingAuditDraft(auditId As Integer)
        If auditId <= 0 Then Exit Sub

        Using con As New SqlConnection(cs)
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction()
                Using cmd As New SqlCommand("IF EXISTS (SELECT 1 FROM dbo.PeriodicInventoryHeader WHERE AuditID=@AuditID AND ISNULL(StatusID,2) IN (1,2)) BEGIN DELETE FROM dbo.PeriodicInventoryDetails WHERE AuditID=@AuditID; DELETE FROM dbo.PeriodicInventoryHeader WHERE AuditID=@AuditID AND ISNULL(StatusID,2) IN (1,2); END", con, tx)
                    cmd.Parameters.AddWithValue("@AuditID", auditId)
                    cmd.ExecuteNonQuery()
                End Using
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Lists a label for each field that differs from the baseline, using the same rounding and
    ''' case rules as RowHasTrackedChanges. A row without state gets one generic label. A change in
    ''' unit level alone yields no label.
    ''' </summary>
    Private Function GetRowChangeLabels(row As DataGridViewRow) As List(Of String)
        Dim labels As New List(Of String)()

        Dim state As AuditRowState = GetAuditRowState(row)
        If state Is Nothing Then
            labels.Add("بيانات الصنف")
            Return labels
        End If

        If Math.Round(GetCellDecimal(row, "colNewQty"), 4) <> Math.Round(state.InitialNewQty, 4) Then
            labels.Add("الرصيد")
        End If

        If Not String.Equals(NormalizeExpiryText(row.Cells("colNewExpiry").Value), state.InitialNewExpiry, StringComparison.OrdinalIgnoreCase) Then
            labels.Add("الصلاحية")
        End If

        If Not String.Equals(GetCellText(row, "colBarcode"), state.InitialBarcode, StringComparison.OrdinalIgnoreCase) Then
            labels.Add("الباركود الدولي")
        End If

        If Math.Round(GetCellDecimal(row, "colSellingPrice"), 4) <> Math.Round(state.InitialSellingPrice, 4) Then
            labels.Add("سعر البيع")
        End If

        If Not String.Equals(GetCellText(row, "colCategory"), state.InitialCategory, StringComparison.OrdinalIgnoreCase) Then
            labels.Add("التصنيف")
        End If

        Return labels
    End Function

    ''' <summary>
    ''' Filters on tracked edits only, without the stock comparison that GetRealChangedAuditRows
    ''' adds.
    ''' </summary>
    Private Function GetChangedAuditRows(rows As List(Of DataGridViewRow)) As List(Of DataGridViewRow)
        Dim changedRows As New List(Of DataGridViewRow)()
        If rows Is Nothing Then Return changedRows

        For Each row As DataGridViewRow In rows
            If RowHasTrackedChanges(row) Then
                changedRows.Add(row)
            End If
        Next

        Return changedRows
    End Function

    ''' <summary>
    ''' Builds a headline whose wording depends on whether the save applied to stock and whether
    ''' anything changed, then adds one line per changed row and one line for header changes.
    ''' </summary>
    Private Function BuildSaveSummary(changedRows As List(Of DataGridViewRow), hasHeaderChanges As Boolean, applyToStock As Boolean) As String
        Dim lines As New List(Of String)()

        If applyToStock Then
            If changedRows.Count = 0 AndAlso Not hasHeaderChanges Then
                lines.Add("تم حفظ الجرد الدوري بدون فروقات على الرصيد.")
            Else
                lines.Add("تم حفظ الجرد الدوري وتحديث الرصيد.")
            End If
        Else
            If changedRows.Count = 0 AndAlso Not hasHeaderChanges Then
                lines.Add("تم حفظ الجرد الدوري بدون تعديلات على الأصناف.")
            Else
                lines.Add("تم حفظ التعديلات.")
            End If
        End If

        For Each row As DataGridViewRow In changedRows
            Dim itemName As String = GetCellText(row, "colProductName")
            ' The name falls back to the product code and then to a generic word, so every line
            ' has a label.
            If itemName = "" Then
                itemName = GetCellText(row, "colProductCode")
            End If
            If itemName = "" Then
                itemName = "صنف"
            End If

            Dim labels As List(Of String) = GetRowChangeLabels(row)
            ' Rows whose only difference is not labelled (for example a unit-level change) get no
            ' line of their own.
            If labels.Count > 0 Then
                lines.Add("- " & itemName & ": " & String.Join("، ", labels))
            End If
        Next

        If hasHeaderChanges Then
            lines.Add("- بيانات الإذن: " & String.Join("، ", GetHeaderChangeLabels()))
        End If

        Return String.Join(vbCrLf, lines)
    End Function

    ''' <summary>
    ''' Turns expiry input into MM/yyyy. Compact digit forms are tried first, then fixed invariant
    ''' formats, then a culture-dependent parse. Text that cannot be parsed is returned trimmed but
    ''' otherwise unchanged, and Nothing, DBNull or blank give "".
    ''' </summary>
    Private Function NormalizeExpiryText(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        Dim text As String = value.ToString().Trim()
        If text = "" Then Return ""

        Dim normalized As String = ""
        If TryNormalizeCompactExpiryText(text, normalized) Then
            Return normalized
        End If

        Dim parsedDate As Date
        Dim formats() As String = {"MM/yyyy", "M/yyyy", "dd/MM/yyyy", "d/M/yyyy", "yyyy-MM-dd"}

        ' For example, "15/03/2028" has 8 digits, so the compact path rejects it, and the
        ' dd/MM/yyyy format yields "03/2028". Day values are discarded.
        If Date.TryParseExact(text, formats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) OrElse
           Date.TryParse(text, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy")
        End If

        Return text
    End Function

    ''' <summary>
    ''' Accepts MMYY or MMYYYY digits, with slashes removed first. "0628" and "06/28" both give
    ''' "06/2028", and "062028" gives the same; a month outside 1 to 12 fails. NumberStyles.None
    ''' rejects signs and spaces.
    ''' </summary>
    Private Function TryNormalizeCompactExpiryText(text As String, ByRef normalized As String) As Boolean
        normalized = ""
        If String.IsNullOrWhiteSpace(text) Then Return False

        Dim digitsOnly As String = text.Replace("/", "").Trim()
        If Not IsDigitsOnly(digitsOnly) Then Return False

        Dim monthValue As Integer
        Dim yearValue As Integer

        If digitsOnly.Length = 4 Then
            If Not Integer.TryParse(digitsOnly.Substring(0, 2), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, monthValue) Then
                Return False
            End If

            If Not Integer.TryParse(digitsOnly.Substring(2, 2), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, yearValue) Then
                Return False
            End If

            If monthValue < 1 OrElse monthValue > 12 Then
                Return False
            End If

            ' A two-digit year is always placed in the 2000s, so "28" becomes 2028.
            normalized = monthValue.ToString("00", Globalization.CultureInfo.InvariantCulture) & "/" &
                         (2000 + yearValue).ToString(Globalization.CultureInfo.InvariantCulture)
            Return True
        End If

        If digitsOnly.Length = 6 Then
            If Not Integer.TryParse(digitsOnly.Substring(0, 2), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, monthValue) Then
                Return False
            End If

            If Not Integer.TryParse(digitsOnly.Substring(2, 4), Globalization.NumberStyles.None, Globalization.CultureInfo.InvariantCulture, yearValue) Then
                Return False
            End If

            If monthValue < 1 OrElse monthValue > 12 OrElse yearValue < 1 Then
                Return False
            End If

            normalized = monthValue.ToString("00", Globalization.CultureInfo.InvariantCulture) & "/" &
                         yearValue.ToString("0000", Globalization.CultureInfo.InvariantCulture)
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same test as HasResolvedRows, but it also tolerates a missing grid or a Nothing row.
    ''' </summary>
    Private Function HasAnyResolvedAuditRows() As Boolean
        If dgwAudit Is Nothing Then Return False

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            If CInt(Val(row.Cells("colProductID").Value)) > 0 Then
                Return True
            End If
        Next

        Return False
    End Function

#End Region

End Class
