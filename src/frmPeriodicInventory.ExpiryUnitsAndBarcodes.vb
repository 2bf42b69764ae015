' Supports the periodic inventory audit grid. It works out each row's unit level, keeps small-unit
' base copies of quantities and a base selling price in hidden cells, parses expiry text into
' dates and finds duplicate product/expiry rows. It also resolves products from an id, code,
' barcode or short code, and saves a barcode typed into a row back to the product. The cached base
' cells (colNewQtyBase, colCurrentQtyBase, colSellingPriceBase) let a unit change recompute the
' displayed figures, so they must be read before the unit cells are overwritten. Programmatic cell
' writes are wrapped in the _isChangingAuditUnit and _isUpdatingBarcodeCell flags, and the
' database helpers open and dispose their own connection only when the caller passes none.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmPeriodicInventory
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Returns True when at least one row tied to a real product counts zero. A null grid returns
    ''' False, and the placeholder row and rows with no positive product id are skipped.
    ''' </summary>
    Private Function HasAnyResolvedAuditRowsWithZeroNewQty() As Boolean
        If dgwAudit Is Nothing Then Return False

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row Is Nothing OrElse row.IsNewRow Then
                Continue For
            End If

            Dim productId = CInt(Val(row.Cells("colProductID").Value))
            If productId <= 0 Then
                Continue For
            End If

            ' The value is rounded to 4 decimals before the check, so 0.00004 counts as zero while
            ' 0.0002 does not.
            If Math.Round(GetCellDecimal(row, "colNewQty"), 4) = 0D Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function IsDigitsOnly(value As String) As Boolean
        ' Null and empty text are not digit strings. Char.IsDigit accepts any Unicode decimal
        ' digit, including Arabic-Indic digits, and not only 0-9.
        If String.IsNullOrEmpty(value) Then Return False

        For Each currentChar As Char In value
            If Not Char.IsDigit(currentChar) Then Return False
        Next

        Return True
    End Function

    ''' <summary>
    ''' Turns expiry text into a Date, or DBNull when it is blank or cannot be parsed, so the result
    ''' can be written straight to a database parameter.
    ''' </summary>
    Private Function ParseExpiryValue(value As Object) As Object
        Dim normalizedValue As String = NormalizeExpiryText(value)
        Dim expiryDate As Date

        If normalizedValue = "" Then Return DBNull.Value

        ' Month/year text is tried first by prefixing day 01. For example, "03/2027" becomes
        ' "01/03/2027" and parses as 1 March 2027.
        If Date.TryParseExact("01/" & normalizedValue,
                              "dd/MM/yyyy",
                              CultureInfo.InvariantCulture,
                              DateTimeStyles.None,
                              expiryDate) Then
            Return expiryDate
        End If

        ' Falls back to a parse in the current culture for full dates or other layouts the exact
        ' format rejects.
        If Date.TryParse(normalizedValue, expiryDate) Then
            Return expiryDate
        End If

        Return DBNull.Value
    End Function

    Private Function IsValidExpiryText(value As Object) As Boolean
        Dim normalizedValue As String = NormalizeExpiryText(value)

        ' A blank expiry is valid and means the row has no expiry. Any other text is valid only if
        ' ParseExpiryValue yields a date.
        If normalizedValue = "" Then Return True

        Return ParseExpiryValue(normalizedValue) IsNot DBNull.Value
    End Function

    ''' <summary>
    ''' The key from the row's state object wins when one exists. Otherwise the trimmed Tag text is
    ''' used, and a row without either gives an empty key.
    ''' </summary>
    Private Function GetCurrentExpiryKey(row As DataGridViewRow) As String
        If row Is Nothing Then Return ""

        Dim rowState = GetAuditRowState(row, False)
        If rowState IsNot Nothing Then Return rowState.CurrentExpiryKey
        If row.Tag Is Nothing Then Return ""

        Return row.Tag.ToString().Trim()
    End Function

    ''' <summary>
    ''' Resolves the row's unit level (1 to 3) in this order: the colUnitLevel cell, then a numeric
    ''' value in the unit combo, then a match on the unit name text, then the product's default
    ''' display level for periodic inventory, and finally 1. The new-row placeholder and rows
    ''' without a product give 0.
    ''' </summary>
    Private Function GetAuditRowUnitLevel(row As DataGridViewRow,
                                          Optional info As ProductUnitHelper.ProductUnitInfo = Nothing) As Integer
        If row Is Nothing OrElse row.IsNewRow Then Return 0

        Dim unitLevel As Integer = CInt(Val(row.Cells("colUnitLevel").Value))
        If unitLevel >= 1 AndAlso unitLevel <= 3 Then Return unitLevel

        ' The unit combo is bound with ValueMember UnitLevel, so its value is usually the level
        ' itself. For example, a value of "2" returns 2 here.
        If row.Cells("colUnitName").Value IsNot Nothing AndAlso
           Integer.TryParse(row.Cells("colUnitName").Value.ToString(), unitLevel) AndAlso
           unitLevel >= 1 AndAlso unitLevel <= 3 Then
            Return unitLevel
        End If

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return 0

        ' Callers that already loaded the unit info pass it in, which avoids a second load for the
        ' same product.
        If info Is Nothing Then
            info = ProductUnitHelper.LoadProductUnitInfo(productId)
        End If

        unitLevel = ProductUnitHelper.GetLevelByUnitName(info, GetCellText(row, "colUnitName"))
        If unitLevel <= 0 Then
            unitLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(info, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
        End If

        If unitLevel <= 0 Then unitLevel = 1
        Return unitLevel
    End Function

    ''' <summary>
    ''' Gives the display name of the level chosen by GetAuditRowUnitLevel. It is empty for the
    ''' placeholder row and rows without a product.
    ''' </summary>
    Private Function GetAuditRowUnitName(row As DataGridViewRow,
                                         Optional info As ProductUnitHelper.ProductUnitInfo = Nothing) As String
        If row Is Nothing OrElse row.IsNewRow Then Return ""

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return ""

        If info Is Nothing Then
            info = ProductUnitHelper.LoadProductUnitInfo(productId)
        End If

        Return ProductUnitHelper.GetUnitNameByLevel(info, GetAuditRowUnitLevel(row, info))
    End Function

    ''' <summary>
    ''' The stored base price wins when present. Otherwise the current selling price, rounded to 4
    ''' decimals, is stored as the base and returned. For example, 12.50000 is stored as "12.5".
    ''' </summary>
    Private Function ResolveAuditRowBaseSellingPrice(row As DataGridViewRow,
                                                     info As ProductUnitHelper.ProductUnitInfo,
                                                     selectedLevel As Integer) As Decimal
        Dim storedBase As String = GetCellText(row, "colSellingPriceBase")

        If storedBase <> "" Then
            Return CDec(Val(storedBase))
        End If

        Dim currentPrice = Math.Round(GetCellDecimal(row, "colSellingPrice"), 4)
        row.Cells("colSellingPriceBase").Value = currentPrice.ToString("0.####")
        Return currentPrice
    End Function

    ''' <summary>
    ''' Rebinds the unit combo to the product's unit list and keeps the selected level valid. If the
    ''' row's level is missing from that list, the first listed unit is used. A product with no
    ''' units leaves the cell untouched.
    ''' </summary>
    Private Sub RefreshAuditRowUnitCell(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Exit Sub

        Dim unitComboCell = TryCast(row.Cells("colUnitName"), DataGridViewComboBoxCell)
        If unitComboCell Is Nothing Then Exit Sub

        Dim info = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitsDataTable As DataTable = ProductUnitHelper.GetUnitsDataTable(info)
        If unitsDataTable.Rows.Count = 0 Then Exit Sub

        Dim selectedLevel As Integer = GetAuditRowUnitLevel(row, info)
        Dim existsInDataTable As Boolean = False

        For Each dr As DataRow In unitsDataTable.Rows
            If CInt(dr("UnitLevel")) = selectedLevel Then
                existsInDataTable = True
                Exit For
            End If
        Next

        If Not existsInDataTable Then
            selectedLevel = CInt(unitsDataTable.Rows(0)("UnitLevel"))
        End If

        Try
            _isChangingAuditUnit = True
            ' The DataSource is cleared before DisplayMember and ValueMember are changed, and only
            ' then set to the new table.
            unitComboCell.DataSource = Nothing
            unitComboCell.DisplayMember = "DisplayName"
            unitComboCell.ValueMember = "UnitLevel"
            unitComboCell.DataSource = unitsDataTable
            ' Both cells get the level number because the combo's value is the UnitLevel column,
            ' not the unit name.
            row.Cells("colUnitLevel").Value = selectedLevel
            row.Cells("colUnitName").Value = selectedLevel
            ResolveAuditRowBaseSellingPrice(row, info, selectedLevel)
        Finally
            _isChangingAuditUnit = False
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ResolveAuditRowBaseSellingPrice, this always overwrites the base with the price now
    ''' in the row. It is meant for when the user edits the price.
    ''' </summary>
    Private Sub UpdateAuditRowBaseSellingPrice(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Exit Sub

        Dim entryPrice As Decimal = Math.Round(GetCellDecimal(row, "colSellingPrice"), 4)
        row.Cells("colSellingPriceBase").Value = entryPrice.ToString("0.####")
    End Sub

    ''' <summary>
    ''' Returns the new quantity in small units. The cached colNewQtyBase value wins; otherwise
    ''' colNewQty is converted from the given level, or from the row's own level when the given one
    ''' is outside 1 to 3, and the result is cached.
    ''' </summary>
    Private Function GetAuditRowNewQtyBase(row As DataGridViewRow,
                                           info As ProductUnitHelper.ProductUnitInfo,
                                           Optional unitLevel As Integer = 0) As Decimal
        Dim storedBaseValue As String = GetCellText(row, "colNewQtyBase")

        If storedBaseValue <> "" Then
            Return NormalizeAuditQtyValue(CDec(Val(storedBaseValue)))
        End If

        If unitLevel < 1 OrElse unitLevel > 3 Then
            unitLevel = GetAuditRowUnitLevel(row, info)
        End If

        Dim qtyBase As Decimal = NormalizeAuditQtyValue(
                ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, GetCellDecimal(row, "colNewQty"), unitLevel))
        row.Cells("colNewQtyBase").Value = FormatAuditQtyValue(qtyBase)
        Return qtyBase
    End Function

    ''' <summary>
    ''' Always recomputes colNewQtyBase from the displayed quantity and current level, discarding
    ''' any cached value. Rows without a product copy the displayed quantity unchanged.
    ''' </summary>
    Private Sub SyncAuditRowNewQtyBase(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then
            row.Cells("colNewQtyBase").Value = GetCellDecimal(row, "colNewQty").ToString("0.####")
            Exit Sub
        End If

        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        Dim unitLevel As Integer = GetAuditRowUnitLevel(row, info)
        If unitLevel <= 0 Then unitLevel = 1

        Dim qtyBase As Decimal = NormalizeAuditQtyValue(
                ProductUnitHelper.ConvertUnitQtyToSmallByLevel(info, GetCellDecimal(row, "colNewQty"), unitLevel))
        row.Cells("colNewQtyBase").Value = FormatAuditQtyValue(qtyBase)
    End Sub

    ''' <summary>
    ''' Switches a row to another unit level. Current and new quantities are re-expressed from their
    ''' small-unit base values, and the selling price is reset to the stored base price rather than
    ''' converted.
    ''' </summary>
    Private Sub ApplyAuditUnitChange(row As DataGridViewRow, newLevel As Integer)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Exit Sub

        Dim info As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(productId)
        ' The previous level is read before any cell changes, because the new-quantity base below
        ' must be converted from the unit the figure was entered in.
        Dim previousLevel As Integer = CInt(Val(row.Cells("colUnitLevel").Value))
        If previousLevel <= 0 Then previousLevel = GetAuditRowUnitLevel(row, info)
        If previousLevel <= 0 Then previousLevel = 1
        ' A level of 0 or less falls back to the product's default periodic-inventory level, then
        ' to 1.
        If newLevel <= 0 Then newLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(info, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
        If newLevel <= 0 Then newLevel = 1
        Dim previousUnitName As String = ProductUnitHelper.GetUnitNameByLevel(info, previousLevel)
        If previousUnitName = "" Then previousUnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1)
        Dim newUnitName As String = ProductUnitHelper.GetUnitNameByLevel(info, newLevel)
        If newUnitName = "" Then newUnitName = ProductUnitHelper.GetUnitNameByLevel(info, 1)

        ' The base quantities and price are captured before the guarded block. Once colUnitLevel
        ' holds the new level, a fresh conversion would use the wrong unit.
        Dim currentQtyBase As Decimal = NormalizeAuditQtyValue(GetCellDecimal(row, "colCurrentQtyBase"))
        Dim newQtyBase As Decimal = GetAuditRowNewQtyBase(row, info, previousLevel)
        Dim selectedBasePrice As Decimal = ResolveAuditRowBaseSellingPrice(row, info, previousLevel)

        Try
            _isChangingAuditUnit = True
            row.Cells("colUnitLevel").Value = newLevel
            row.Cells("colUnitName").Value = newLevel
            row.Cells("colCurrentQty").Value = FormatAuditQtyValue(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(
                info, currentQtyBase, newLevel))
            row.Cells("colNewQty").Value = FormatAuditQtyValue(ProductUnitHelper.ConvertSmallQtyToUnitByLevel(
                info, newQtyBase, newLevel))
            ' The displayed price becomes the base price, so a unit change undoes any per-unit
            ' price shown before.
            row.Cells("colSellingPrice").Value = selectedBasePrice.ToString("0.####")
            row.Cells("colSellingPriceBase").Value = selectedBasePrice.ToString("0.####")
            row.Cells("colCurrentQtyBase").Value = FormatAuditQtyValue(currentQtyBase)
            row.Cells("colNewQtyBase").Value = FormatAuditQtyValue(newQtyBase)
        Finally
            _isChangingAuditUnit = False
        End Try

        ' The difference, repaint and dirty mark run after the guard flag is cleared, using the
        ' rewritten cells.
        UpdateDifferenceForRow(row)
        If row.Index >= 0 Then dgwAudit.InvalidateRow(row.Index)
        MarkAuditDirty()
    End Sub

    ''' <summary>
    ''' Null or blank keys give DBNull. Any other key is parsed like expiry text, and unparseable
    ''' text also gives DBNull.
    ''' </summary>
    Private Function ParseExpiryKeyValue(expiryKey As String) As Object
        expiryKey = (If(expiryKey, "")).Trim()
        If expiryKey = "" Then Return DBNull.Value
        Return ParseExpiryValue(expiryKey)
    End Function

    ''' <summary>
    ''' Finds the first other row with the same product id and expiry key. The keys are trimmed and
    ''' compared ignoring case, and the row being edited and the placeholder row are skipped. A
    ''' non-positive id always returns Nothing.
    ''' </summary>
    Private Function FindExistingRow(productId As Integer, expiryKey As String, currentRow As DataGridViewRow) As DataGridViewRow
        If productId <= 0 Then Return Nothing

        For Each row As DataGridViewRow In dgwAudit.Rows
            If row Is currentRow OrElse row.IsNewRow Then Continue For

            Dim rowProductId As Integer = CInt(Val(row.Cells("colProductID").Value))
            If rowProductId = productId AndAlso
               String.Equals(GetCurrentExpiryKey(row), (If(expiryKey, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return row
            End If
        Next

        Return Nothing
    End Function

    Private Function ResolveDuplicateAuditRowAction(existingRow As DataGridViewRow,
                                                    data As ProductAuditLookupData) As DuplicateAuditRowAction
        ' The prompt names the product by its name, then by its code, then by a generic phrase
        ' when both are blank or no data was given.
        Dim displayName As String = If(data Is Nothing, "", (If(data.ProductName, "")).Trim())
        If displayName = "" AndAlso data IsNot Nothing Then
            displayName = (If(data.ProductCode, "")).Trim()
        End If
        If displayName = "" Then
            displayName = "هذا الصنف"
        End If

        Dim answer As DialogResult = MessageBox.Show(
            displayName & " مضاف بالفعل في الجرد." & vbCrLf &
            "Yes = الوقوف على السطر القديم" & vbCrLf &
            "No = إضافة سطر جديد" & vbCrLf &
            "Cancel = تجاهل",
            PeriodicInventoryAdjustmentReason,
            MessageBoxButtons.YesNoCancel,
            MessageBoxIcon.Question,
            MessageBoxDefaultButton.Button1,
            MessageBoxOptions.RightAlign Or MessageBoxOptions.RtlReading)

        ' Yes focuses the existing row and No adds a new one. Cancel, or closing the dialog,
        ' ignores the new entry.
        If answer = DialogResult.Yes Then
            Return DuplicateAuditRowAction.FocusExisting
        ElseIf answer = DialogResult.No Then
            Return DuplicateAuditRowAction.AddNew
        End If

        Return DuplicateAuditRowAction.IgnoreNew
    End Function

    ''' <summary>
    ''' Chooses where the next scanned or typed product goes. The current row is used if it is empty
    ''' or incomplete; otherwise the lowest such row is used, searching upward; otherwise a new
    ''' empty row is appended and returned.
    ''' </summary>
    Private Function GetEntryTargetRow() As DataGridViewRow
        If dgwAudit.CurrentRow IsNot Nothing AndAlso
           (IsAuditRowEmpty(dgwAudit.CurrentRow) OrElse Not IsAuditRowCompleted(dgwAudit.CurrentRow)) Then
            Return dgwAudit.CurrentRow
        End If

        For rowIndex As Integer = dgwAudit.Rows.Count - 1 To 0 Step -1
            Dim candidate As DataGridViewRow = dgwAudit.Rows(rowIndex)
            If candidate Is Nothing OrElse candidate.IsNewRow Then Continue For

            If IsAuditRowEmpty(candidate) OrElse Not IsAuditRowCompleted(candidate) Then
                Return candidate
            End If
        Next

        AddEmptyAuditRow()
        Return dgwAudit.Rows(dgwAudit.Rows.Count - 1)
    End Function

    ''' <summary>
    ''' Reads the product's trimmed barcode, using the caller's connection and transaction when
    ''' given. Any failure, a missing product or a null value gives an empty string.
    ''' </summary>
    Private Function LoadStoredProductBarcode(productId As Integer,
                                              Optional connection As SqlConnection = Nothing,
                                              Optional transaction As SqlTransaction = Nothing) As String
        If productId <= 0 Then Return ""

        Dim conn As SqlConnection = connection
        Dim shouldDisposeConn As Boolean = False

        Try
            If conn Is Nothing Then
                conn = New SqlConnection(cs)
                conn.Open()
                shouldDisposeConn = True
            End If

            ' The command joins the caller's transaction so it can read rows that transaction has
            ' changed but not yet committed.
            Using cmd As New SqlCommand("SELECT RTRIM(ISNULL(Barcode,'')) FROM dbo.Product WHERE PID=@PID", conn)
                If transaction IsNot Nothing Then cmd.Transaction = transaction
                cmd.Parameters.AddWithValue("@PID", productId)

                Dim resultValue = cmd.ExecuteScalar()
                If resultValue Is Nothing OrElse resultValue Is DBNull.Value Then Return ""
                Return resultValue.ToString().Trim()
            End Using
        Catch
            Return ""
        Finally
            If shouldDisposeConn Then
                conn.Close()
                conn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Makes the barcode the product's own and returns True when it was saved or already matched.
    ''' On False, errorMessage explains why, and resolvedBarcode is the stored barcode when
    ''' permission is missing.
    ''' </summary>
    Private Function EnsureProductBarcodeAssignment(productId As Integer,
                                                    barcode As String,
                                                    ByRef resolvedBarcode As String,
                                                    ByRef errorMessage As String,
                                                    Optional connection As SqlConnection = Nothing,
                                                    Optional transaction As SqlTransaction = Nothing) As Boolean
        resolvedBarcode = (If(barcode, "")).Trim()
        errorMessage = ""

        ' With no product or a blank barcode there is nothing to save, and this counts as success.
        If productId <= 0 OrElse resolvedBarcode = "" Then Return True

        Dim conn As SqlConnection = connection
        Dim shouldDisposeConn As Boolean = False

        Try
            If conn Is Nothing Then
                conn = New SqlConnection(cs)
                conn.Open()
                shouldDisposeConn = True
            End If

            Dim existingBarcode As String = LoadStoredProductBarcode(productId, conn, transaction)

            ' A barcode equal to the stored one, ignoring case, needs no write and no permission.
            ' The stored spelling is returned.
            If existingBarcode <> "" Then
                If String.Equals(existingBarcode, barcode.Trim(), StringComparison.OrdinalIgnoreCase) Then
                    resolvedBarcode = existingBarcode
                    Return True
                End If
            End If

            ' Every change, including a first assignment to a product with no barcode, requires
            ' the barcode-change permission.
            If Not CanChangeProductBarcode(conn, transaction) Then
                resolvedBarcode = existingBarcode
                errorMessage = "ليس لديك صلاحية تعديل الباركود الدولي للصنف من الجرد الدوري."
                Return False
            End If

            ' Rejects the barcode if another product already holds it. Both sides are compared
            ' after trimming, and the lowest PID is named in the message.
            Using conflictCmd As New SqlCommand("SELECT TOP 1 RTRIM(ProductCode) AS ProductCode, COALESCE(NULLIF(LTRIM(RTRIM(product_name_ar)),N''), NULLIF(LTRIM(RTRIM(ProductName)),N''), N'غير معروف') AS ProductName FROM dbo.Product WHERE LTRIM(RTRIM(ISNULL(Barcode,'')))=@Barcode AND PID<>@PID ORDER BY PID", conn)
                If transaction IsNot Nothing Then conflictCmd.Transaction = transaction
                conflictCmd.Parameters.AddWithValue("@Barcode", resolvedBarcode)
                conflictCmd.Parameters.AddWithValue("@PID", productId)

                Using reader As SqlDataReader = conflictCmd.ExecuteReader()
                    If reader.Read() Then
                        errorMessage = "الباركود الدولي مكرر مع الصنف: " & reader("ProductName").ToString() &
                                       vbCrLf & "كود الصنف: " & reader("ProductCode").ToString() &
                                       vbCrLf & "لا يمكن حفظ هذا الباركود."
                        Return False
                    End If
                End Using
            End Using

            ' Also rejects it if stock movements of another product carry it, even when that
            ' product no longer exists. In that case the message shows the movement's product id.
            Using historyConflictCmd As New SqlCommand("SELECT TOP 1 COALESCE(NULLIF(RTRIM(p.ProductCode),N''), CONVERT(nvarchar(30),sm.ProductID)) AS ProductCode, COALESCE(NULLIF(LTRIM(RTRIM(p.product_name_ar)),N''), NULLIF(LTRIM(RTRIM(p.ProductName)),N''), N'صنف غير موجود حاليًا بجدول الأصناف') AS ProductName FROM dbo.StockMovement sm LEFT JOIN dbo.Product p ON p.PID=sm.ProductID WHERE LTRIM(RTRIM(ISNULL(sm.Barcode,'')))=@Barcode AND sm.ProductID<>@PID ORDER BY sm.ProductID", conn)
                If transaction IsNot Nothing Then historyConflictCmd.Transaction = transaction
                historyConflictCmd.Parameters.AddWithValue("@Barcode", resolvedBarcode)
                historyConflictCmd.Parameters.AddWithValue("@PID", productId)

                Using historyReader As SqlDataReader = historyConflictCmd.ExecuteReader()
                    If historyReader.Read() Then
                        errorMessage = "الباركود الدولي مكرر مع الصنف: " & historyReader("ProductName").ToString() &
                                       vbCrLf & "كود الصنف: " & historyReader("ProductCode").ToString() &
                                       vbCrLf & "لا يمكن حفظ هذا الباركود."
                        Return False
                    End If
                End Using
            End Using

            ' The product row is updated first, then its own movement rows that had no barcode or
            ' the old one. With a caller's transaction both updates commit or roll back together;
            ' without one, each commits separately.
            Using updateProductCmd As New SqlCommand("UPDATE dbo.Product SET Barcode=@Barcode WHERE PID=@PID", conn)
                If transaction IsNot Nothing Then updateProductCmd.Transaction = transaction
                updateProductCmd.Parameters.AddWithValue("@Barcode", resolvedBarcode)
                updateProductCmd.Parameters.AddWithValue("@PID", productId)
                updateProductCmd.ExecuteNonQuery()
            End Using

            Using updateHistoryCmd As New SqlCommand("UPDATE dbo.StockMovement SET Barcode=@Barcode WHERE ProductID=@PID AND (RTRIM(ISNULL(Barcode,''))='' OR RTRIM(ISNULL(Barcode,''))=@OldBarcode)", conn)
                If transaction IsNot Nothing Then updateHistoryCmd.Transaction = transaction
                updateHistoryCmd.Parameters.AddWithValue("@Barcode", resolvedBarcode)
                updateHistoryCmd.Parameters.AddWithValue("@PID", productId)
                updateHistoryCmd.Parameters.AddWithValue("@OldBarcode", existingBarcode)
                updateHistoryCmd.ExecuteNonQuery()
            End Using

            Return True
        Catch ex As Exception
            ' Any database error is returned as the message rather than thrown, so callers only
            ' need to check the result.
            errorMessage = ex.Message
            Return False
        Finally
            If shouldDisposeConn Then
                conn.Close()
                conn.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' The guard flag is set while the cell is written, and the Finally block clears it even if the
    ''' write throws.
    ''' </summary>
    Private Sub SetRowBarcodeValue(row As DataGridViewRow, barcode As String)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        _isUpdatingBarcodeCell = True
        Try
            row.Cells("colBarcode").Value = (If(barcode, "")).Trim()
        Finally
            _isUpdatingBarcodeCell = False
        End Try
    End Sub

    ''' <summary>
    ''' Saves the barcode in the row to its product, on a new connection with no transaction. Rows
    ''' with no product or no barcode count as success.
    ''' </summary>
    Private Function TryApplyRowBarcodeAssignment(row As DataGridViewRow, showMessage As Boolean) As Boolean
        If row Is Nothing OrElse row.IsNewRow Then Return True

        Dim productId As Integer = CInt(Val(row.Cells("colProductID").Value))
        If productId <= 0 Then Return True

        Dim rowBarcode As String = GetCellText(row, "colBarcode")
        If rowBarcode = "" Then Return True

        Dim assignedBarcode As String = ""
        Dim errorMessage As String = ""

        If Not EnsureProductBarcodeAssignment(productId, rowBarcode, assignedBarcode, errorMessage, Nothing, Nothing) Then
            If showMessage Then
                MessageBox.Show(errorMessage, PeriodicInventoryAdjustmentReason,
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            ' On failure the cell is reset to the barcode stored in the database, so the grid
            ' never shows an unsaved barcode.
            SetRowBarcodeValue(row, LoadStoredProductBarcode(productId, Nothing, Nothing))
            Return False
        End If

        ' On success the cell takes the saved spelling. For example, if the stored barcode differs
        ' only in letter case, the stored form replaces the typed one.
        If Not String.Equals(rowBarcode, assignedBarcode, StringComparison.OrdinalIgnoreCase) Then
            SetRowBarcodeValue(row, assignedBarcode)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Handles an unknown barcode. After a permission check, it puts the barcode into the entry row
    ''' and moves focus to the code cell so the user can pick the product to link it to.
    ''' </summary>
    Private Sub PrepareManualCodeEntryForBarcode(barcode As String)
        If Not CanChangeProductBarcode(Nothing, Nothing) Then
            MessageBox.Show("الباركود غير مسجل. ليس لديك صلاحية ربطه بصنف من الجرد الدوري.",
                            PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim normalizedBarcode As String = (If(barcode, "")).Trim()
        If normalizedBarcode = "" Then Exit Sub

        Dim targetRow As DataGridViewRow = GetEntryTargetRow()
        SetRowBarcodeValue(targetRow, normalizedBarcode)
        FocusCodeCell(targetRow)
    End Sub

    Public Sub AddSelectedPeriodicInventoryProduct(productId As Integer, productCode As String, barcode As String)
        ResolveAndAddProduct(productId, productCode, barcode)
    End Sub

    ''' <summary>
    ''' Adds many products at once. Non-positive and repeated ids are skipped, and each product is
    ''' added without the duplicate prompt or moving into the quantity edit.
    ''' </summary>
    Public Sub AddSelectedPeriodicInventoryProducts(productIds As IEnumerable(Of Integer))
        If productIds Is Nothing Then Exit Sub

        Dim processedIds As New HashSet(Of Integer)

        For Each selectedProductId As Integer In productIds
            If selectedProductId <= 0 OrElse processedIds.Contains(selectedProductId) Then
                Continue For
            End If

            processedIds.Add(selectedProductId)
            ResolveAndAddProduct(selectedProductId, "", "", False, False)
        Next
    End Sub

    ''' <summary>
    ''' A single add keeps both the duplicate prompt and the focus on the new quantity.
    ''' </summary>
    Private Sub ResolveAndAddProduct(productId As Integer, productCode As String, barcode As String)
        ResolveAndAddProduct(productId, productCode, barcode, True, True)
    End Sub

    Private Sub ResolveAndAddProduct(productId As Integer,
                                     productCode As String,
                                     barcode As String,
                                     promptForDuplicates As Boolean,
                                     focusNewQtyInEdit As Boolean)
        ' Every product found is handed to AddLookupRowsToGrid in one call. If nothing is found, a
        ' message is shown and no row is added.
        Dim lookupDataList As List(Of ProductAuditLookupData) = LoadProductLookupDataList(productId, productCode, barcode)
        If lookupDataList Is Nothing OrElse lookupDataList.Count = 0 Then
            MessageBox.Show("تعذر تحديد بيانات الصنف المطلوب.",
                            PeriodicInventoryAdjustmentReason, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        AddLookupRowsToGrid(lookupDataList, Nothing, promptForDuplicates, focusNewQtyInEdit)
    End Sub

    ''' <summary>
    ''' Gives a product id for the given id, code or barcode. A positive id is returned without any
    ''' query, and 0 means no match.
    ''' </summary>
    Private Function ResolveLookupProductId(connection As SqlConnection,
                                            productId As Integer,
                                            productCode As String,
                                            barcode As String) As Integer
        If productId > 0 Then Return productId

        Dim normalizedCode As String = (If(productCode, "")).Trim()
        Dim normalizedBarcode As String = (If(barcode, "")).Trim()
        ' The short-code search uses the product code, or the barcode when no code was given.
        Dim shortCode As String = If(normalizedCode <> "", normalizedCode, normalizedBarcode)

        If normalizedCode = "" AndAlso normalizedBarcode = "" AndAlso shortCode = "" Then Return 0

        ' Matches are ranked 1 for product code, 2 for the main or an extra barcode, and 3 for
        ' short code. The ORDER BY puts products that are not deleted and not stopped ahead of
        ' rank, so an active product matched by short code beats a stopped one matched by code.
        ' The LEFT JOIN with ISNULL lets an extra barcode whose product row is missing sort as
        ' active.
        Dim sql As String = "SELECT TOP 1 MatchResult.ProductID" & vbCrLf &
"FROM" & vbCrLf &
"(" & vbCrLf &
"    SELECT p.PID AS ProductID, 1 AS MatchRank" & vbCrLf &
"    FROM dbo.Product p" & vbCrLf &
"    WHERE @ProductCode <> N'' AND p.ProductCode = @ProductCode" & vbCrLf &
"" & vbCrLf &
"    UNION ALL" & vbCrLf &
"" & vbCrLf &
"    SELECT p.PID AS ProductID, 2 AS MatchRank" & vbCrLf &
"    FROM dbo.Product p" & vbCrLf &
"    WHERE @Barcode <> N'' AND p.Barcode = @Barcode" & vbCrLf &
"" & vbCrLf &
"    UNION ALL" & vbCrLf &
"" & vbCrLf &
"    SELECT pb.ProductID, 2 AS MatchRank" & vbCrLf &
"    FROM dbo.ProductBarcode pb" & vbCrLf &
"    WHERE @Barcode <> N'' AND pb.Barcode = LTRIM(RTRIM(@Barcode))" & vbCrLf &
"" & vbCrLf &
"    UNION ALL" & vbCrLf &
"" & vbCrLf &
"    SELECT p.PID AS ProductID, 3 AS MatchRank" & vbCrLf &
"    FROM dbo.Product p" & vbCrLf &
"    WHERE @ShortCode <> N'' AND p.ShortCode = @ShortCode" & vbCrLf &
"" & vbCrLf &
") AS MatchResult" & vbCrLf &
"LEFT JOIN dbo.Product mp ON mp.PID = MatchResult.ProductID" & vbCrLf &
"WHERE MatchResult.ProductID IS NOT NULL" & vbCrLf &
"ORDER BY ISNULL(mp.IsDeleted, 0), ISNULL(mp.IsStopped, 0), MatchResult.MatchRank, MatchResult.ProductID"

        Using command As New SqlCommand(sql, connection)
            ' Fixed NVarChar(100) parameters are used instead of AddWithValue, and the blank
            ' values disable their branches through the <> N'' tests.
            command.Parameters.Add("@ProductCode", SqlDbType.NVarChar, 100).Value = normalizedCode
            command.Parameters.Add("@Barcode", SqlDbType.NVarChar, 100).Value = normalizedBarcode
            command.Parameters.Add("@ShortCode", SqlDbType.NVarChar, 100).Value = shortCode

            Dim resultValue As Object = command.ExecuteScalar()
            If resultValue Is Nothing OrElse resultValue Is DBNull.Value Then Return 0
            Return CInt(Val(resultValue))
        End Using
    End Function
End Class
