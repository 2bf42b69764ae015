' Lets the user change the discount and VAT on each line of a selected purchase invoice,
' recalculates the invoice totals, and saves everything in one database transaction. Edits to the
' four discount and VAT columns pass through CellValidating and then CellEndEdit, which calls
' RecalculateItemRow and UpdateSummaryPanel. CalculateNewTotals sums the grid lines and adds the
' header charges taken from _currentInvoiceInfo. Saving checks the selection, the invoice's
' eligibility and whether anything changed, then asks for confirmation before SaveAdjustments
' writes the line rows, the header, the ledger and an audit record. The shared state is
' _currentInvoiceInfo, _currentPurchaseId, the _isLoading flag and the PurchaseAdjustmentRowState
' stored in each grid row's Tag.
Imports System.Data.SqlClient
Imports System.Linq

Partial Public Class frmPurchaseInvoiceAdjustment
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shows who last adjusted the invoice and when, from its newest log row, meaning the one with
    ''' the highest AdjustmentID. Both labels are set to "-" first, so an invoice with no log rows,
    ''' or any exception (which the empty Catch swallows), leaves the dashes showing.
    ''' AccountingJournalHelper.DisplayEmployeeSql supplies the SQL expression for the employee
    ''' name, which is trimmed and shown as "-" when blank.
    ''' </summary>
    Private Sub LoadLastAdjustmentInfo(purchaseId As Integer)
        lblLastModifiedByValue.Text = "-"
        lblLastModifiedAtValue.Text = "-"

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("
SELECT TOP 1
       LTRIM(RTRIM(ISNULL(" & AccountingJournalHelper.DisplayEmployeeSql(cn, Nothing, "PurchaseInvoiceAdjustmentLog", "", "ByEmployeeID", "ChangedByEmployeeName") & ",N''))) AS EmployeeName,
       CreatedAt
FROM dbo.PurchaseInvoiceAdjustmentLog
WHERE PurchaseID=@PurchaseID
ORDER BY AdjustmentID DESC", cn)
                    cmd.Parameters.AddWithValue("@PurchaseID", purchaseId)
                    Using reader As SqlDataReader = cmd.ExecuteReader
                        If reader.Read Then
                            lblLastModifiedByValue.Text = If(reader("EmployeeName").ToString.Trim = "", "-", reader("EmployeeName").ToString.Trim)
                            If Not reader("CreatedAt") Is DBNull.Value Then
                                lblLastModifiedAtValue.Text = Convert.ToDateTime(reader("CreatedAt")).ToString("yyyy/MM/dd HH:mm")
                            End If
                        End If
                    End Using
                End Using
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Nothing clears every label to 0.00. Otherwise the labels show the saved values from info
    ''' beside the values recalculated from the grid.
    ''' </summary>
    Private Sub UpdateSummaryPanel(info As PurchaseAdjustmentInvoiceInfo)
        If info Is Nothing Then
            lblOldDiscountValue.Text = "0.00"
            lblNewDiscountValue.Text = "0.00"
            lblOldVATValue.Text = "0.00"
            lblNewVATValue.Text = "0.00"
            lblOldGrandTotalValue.Text = "0.00"
            lblNewGrandTotalValue.Text = "0.00"
            lblOldPaymentDueValue.Text = "0.00"
            lblNewPaymentDueValue.Text = "0.00"
            lblDifferenceValue.Text = "0.00"
            Exit Sub
        End If

        Dim totals = CalculateNewTotals()

        lblOldDiscountValue.Text = info.DiscountAmount.ToString("0.00")
        lblNewDiscountValue.Text = totals.DiscountAmount.ToString("0.00")
        lblOldVATValue.Text = info.VATAmount.ToString("0.00")
        lblNewVATValue.Text = totals.VATAmount.ToString("0.00")
        lblOldGrandTotalValue.Text = info.GrandTotal.ToString("0.00")
        lblNewGrandTotalValue.Text = totals.GrandTotal.ToString("0.00")
        lblOldPaymentDueValue.Text = info.PaymentDue.ToString("0.00")
        lblNewPaymentDueValue.Text = totals.PaymentDue.ToString("0.00")

        ' The difference compares grand totals only. Its label turns Khaki when the difference is
        ' nonzero and Moccasin when it is exactly zero.
        Dim difference As Decimal = totals.GrandTotal - info.GrandTotal
        lblDifferenceValue.Text = difference.ToString("0.00")
        lblDifferenceValue.BackColor = If(difference <> 0D, Color.Khaki, Color.Moccasin)
    End Sub

    ''' <summary>
    ''' Adds up the base, discount and VAT cells of every real row, then builds the header figures
    ''' from those sums plus the freight, other charges, round-off, previous due and payments of the
    ''' loaded invoice. Example: base 1000, discount 100 and VAT 135 give DiscountPer 10 and
    ''' afterDiscount 900, so VATPer is 15. With freight 20, Total is 1055; with no round-off or
    ''' previous due, GrandTotal is 1055; with 500 paid, PaymentDue is 555.
    ''' </summary>
    Private Function CalculateNewTotals() As PurchaseAdjustmentTotals
        Dim result As New PurchaseAdjustmentTotals
        ' With no invoice loaded, the result comes back without any totals filled in.
        If _currentInvoiceInfo Is Nothing Then Return result

        For Each row As DataGridViewRow In dgvItems.Rows
            If row.IsNewRow Then Continue For
            result.SubTotal += GetDecimalCellValue(row, "colItemBaseAmount")
            result.DiscountAmount += GetDecimalCellValue(row, "colItemDiscountAmount")
            result.VATAmount += GetDecimalCellValue(row, "colItemVATAmount")
        Next

        result.SubTotal = Math.Round(result.SubTotal, 2)
        result.DiscountAmount = Math.Round(result.DiscountAmount, 2)
        result.VATAmount = Math.Round(result.VATAmount, 2)

        ' The discount is capped at the subtotal so afterDiscount cannot go negative. The
        ' percentages stay unset when their base is zero, which avoids dividing by zero.
        If result.DiscountAmount > result.SubTotal Then result.DiscountAmount = result.SubTotal
        If result.SubTotal > 0D Then result.DiscountPer = Math.Round((result.DiscountAmount / result.SubTotal) * 100D, 4)

        Dim afterDiscount As Decimal = Math.Max(result.SubTotal - result.DiscountAmount, 0D)
        If afterDiscount > 0D Then result.VATPer = Math.Round((result.VATAmount / afterDiscount) * 100D, 4)

        result.Total = Math.Round(afterDiscount + _currentInvoiceInfo.FreightCharges + _currentInvoiceInfo.OtherCharges + result.VATAmount, 2)
        result.GrandTotal = Math.Round(result.Total + _currentInvoiceInfo.RoundOff + _currentInvoiceInfo.PreviousDue, 2)
        result.PaymentDue = Math.Round(result.GrandTotal - _currentInvoiceInfo.TotalPayment, 2)
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 for a missing column or an empty cell. Val reads only the leading number in the
    ''' text, so "12.5x" gives 12.5 and text that does not start with a number gives 0. Cells are
    ''' stored as strings, so every total in this file goes through this method.
    ''' </summary>
    Private Function GetDecimalCellValue(row As DataGridViewRow, columnName As String) As Decimal
        If row Is Nothing OrElse Not dgvItems.Columns.Contains(columnName) Then Return 0D
        Return CDec(Val((If(row.Cells(columnName).Value, 0)).ToString))
    End Function

    ''' <summary>
    ''' Brings the other figures of one line into line with the column the user just edited. The
    ''' base amount comes from the row state, not from a cell, so it cannot be edited here. Example:
    ''' base 200 with the discount percent set to 10 gives an amount of 20 and afterDiscount 180; a
    ''' VAT percent of 15 then gives VAT 27 and a line total of 207.
    ''' </summary>
    Private Sub RecalculateItemRow(row As DataGridViewRow, changedColumnName As String)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub

        Dim state = TryCast(row.Tag, PurchaseAdjustmentRowState)
        ' Rows without a state object, such as rows not filled by the loader, are left untouched.
        If state Is Nothing Then Exit Sub

        Dim baseAmount As Decimal = state.BaseAmount
        ' Negative cell values are treated as zero before any calculation.
        Dim discountPer As Decimal = Math.Max(GetDecimalCellValue(row, "colItemDiscountPer"), 0D)
        Dim discountAmount As Decimal = Math.Max(GetDecimalCellValue(row, "colItemDiscountAmount"), 0D)
        Dim vatPer As Decimal = Math.Max(GetDecimalCellValue(row, "colItemVATPer"), 0D)
        Dim vatAmount As Decimal = Math.Max(GetDecimalCellValue(row, "colItemVATAmount"), 0D)

        ' When a percent is edited, its amount is derived from it; when an amount is edited, its
        ' percent is derived to 4 decimals. A zero base forces the percent to 0.
        If changedColumnName = "colItemDiscountPer" Then
            discountAmount = Math.Round((baseAmount * discountPer) / 100D, 2)
        ElseIf changedColumnName = "colItemDiscountAmount" Then
            If baseAmount > 0D Then
                discountPer = Math.Round((discountAmount / baseAmount) * 100D, 4)
            Else
                discountPer = 0D
            End If
        End If

        If discountAmount < 0D Then discountAmount = 0D
        ' Any discount above the base is capped at the base and set to 100 percent. For example,
        ' 150 percent on a base of 200 first gives 300, which is then capped to 200 at 100
        ' percent.
        If discountAmount > baseAmount Then
            discountAmount = baseAmount
            discountPer = If(baseAmount > 0D, 100D, 0D)
        End If
        If discountPer > 100D Then discountPer = 100D

        Dim afterDiscount As Decimal = Math.Max(baseAmount - discountAmount, 0D)

        ' VAT is always figured on the amount after discount.
        If changedColumnName = "colItemVATPer" Then
            vatAmount = Math.Round((afterDiscount * vatPer) / 100D, 2)
        ElseIf changedColumnName = "colItemVATAmount" Then
            If afterDiscount > 0D Then
                vatPer = Math.Round((vatAmount / afterDiscount) * 100D, 4)
            Else
                vatPer = 0D
            End If
        Else
            ' When a discount column was edited, the VAT amount is rebuilt from the unchanged VAT
            ' percent, so the rate stays fixed while its base moves.
            vatAmount = Math.Round((afterDiscount * vatPer) / 100D, 2)
        End If

        If vatAmount < 0D Then vatAmount = 0D

        Dim lineTotal As Decimal = Math.Round(afterDiscount + vatAmount, 2)

        ' Values are written back as text with trailing zeros dropped, and GetDecimalCellValue
        ' parses them again later.
        row.Cells("colItemDiscountPer").Value = discountPer.ToString("0.####")
        row.Cells("colItemDiscountAmount").Value = discountAmount.ToString("0.##")
        row.Cells("colItemVATPer").Value = vatPer.ToString("0.####")
        row.Cells("colItemVATAmount").Value = vatAmount.ToString("0.##")
        row.Cells("colItemLineTotal").Value = lineTotal.ToString("0.##")
    End Sub

    ''' <summary>
    ''' _isLoading skips recalculation while the grid is being filled. It is also set here so that
    ''' changes to cell values made by RecalculateItemRow do not start this handler again.
    ''' </summary>
    Private Sub dgvItems_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvItems.CellEndEdit
        If _isLoading Then Exit Sub
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        Dim changedColumn As String = dgvItems.Columns(e.ColumnIndex).Name
        ' Only the four editable discount and VAT columns cause a recalculation.
        If changedColumn <> "colItemDiscountPer" AndAlso _
           changedColumn <> "colItemDiscountAmount" AndAlso _
           changedColumn <> "colItemVATPer" AndAlso _
           changedColumn <> "colItemVATAmount" Then Exit Sub

        _isLoading = True
        Try
            RecalculateItemRow(dgvItems.Rows(e.RowIndex), changedColumn)
            UpdateSummaryPanel(_currentInvoiceInfo)
        Finally
            _isLoading = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs whenever one of the four editable cells loses focus. A blank cell counts as zero. Text
    ''' that is not a number, or a negative number, shows a warning and sets e.Cancel, which keeps
    ''' the user in the cell until it is corrected.
    ''' </summary>
    Private Sub dgvItems_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvItems.CellValidating
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

        Dim changedColumn As String = dgvItems.Columns(e.ColumnIndex).Name
        If changedColumn <> "colItemDiscountPer" AndAlso _
           changedColumn <> "colItemDiscountAmount" AndAlso _
           changedColumn <> "colItemVATPer" AndAlso _
           changedColumn <> "colItemVATAmount" Then Exit Sub

        Dim value As String = (If(e.FormattedValue, "")).ToString.Trim
        If value = "" Then value = "0"

        Dim number As Decimal
        If Not Decimal.TryParse(value, number) OrElse number < 0D Then
            MessageBox.Show("القيمة يجب أن تكون رقمًا موجبًا أو صفرًا.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any line differs from the values stored in its row state, comparing
    ''' percentages to 4 decimals and amounts to 2. It also returns True when the recalculated grand
    ''' total, discount or VAT differs from the loaded header. Rows without state are ignored.
    ''' </summary>
    Private Function HasPendingChanges() As Boolean
        If _currentInvoiceInfo Is Nothing Then Return False

        For Each row As DataGridViewRow In dgvItems.Rows
            If row.IsNewRow Then Continue For

            Dim state = TryCast(row.Tag, PurchaseAdjustmentRowState)
            If state Is Nothing Then Continue For

            If Math.Round(GetDecimalCellValue(row, "colItemDiscountPer"), 4) <> Math.Round(state.OriginalDiscountPer, 4) Then Return True
            If Math.Round(GetDecimalCellValue(row, "colItemDiscountAmount"), 2) <> Math.Round(state.OriginalDiscountAmount, 2) Then Return True
            If Math.Round(GetDecimalCellValue(row, "colItemVATPer"), 4) <> Math.Round(state.OriginalVATPer, 4) Then Return True
            If Math.Round(GetDecimalCellValue(row, "colItemVATAmount"), 2) <> Math.Round(state.OriginalVATAmount, 2) Then Return True
            If Math.Round(GetDecimalCellValue(row, "colItemLineTotal"), 2) <> Math.Round(state.OriginalLineTotal, 2) Then Return True
        Next

        Dim totals = CalculateNewTotals()
        If Math.Round(totals.GrandTotal, 2) <> Math.Round(_currentInvoiceInfo.GrandTotal, 2) Then Return True
        If Math.Round(totals.DiscountAmount, 2) <> Math.Round(_currentInvoiceInfo.DiscountAmount, 2) Then Return True
        If Math.Round(totals.VATAmount, 2) <> Math.Round(_currentInvoiceInfo.VATAmount, 2) Then Return True

        Return False
    End Function

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' The search runs inside a performance timer, which is disposed when the Using block ends.
        Using OpenPerfTrace.StepTimer("PurchaseAdjustment", "search")
            LoadInvoices()
        End Using
    End Sub

    Private Sub btnResetFilters_Click(sender As Object, e As EventArgs) Handles btnResetFilters.Click
        ResetForm(False)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks run in order: an invoice must be selected, it must be eligible, and it must have
    ''' changes. A confirmation listing the old total, the new total and the difference follows. Any
    ''' exception, including one raised again by SaveAdjustments after its rollback, ends in an
    ''' error message box.
    ''' </summary>
    Private Sub btnSaveAdjustments_Click(sender As Object, e As EventArgs) Handles btnSaveAdjustments.Click
        Try
            If _currentInvoiceInfo Is Nothing OrElse _currentPurchaseId <= 0 Then
                MessageBox.Show("الرجاء اختيار فاتورة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If Not _currentInvoiceInfo.IsEligible Then
                MessageBox.Show("الفاتورة المحددة غير مؤهلة للتعديل الآمن.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If Not HasPendingChanges() Then
                MessageBox.Show("لا توجد تعديلات جديدة لحفظها.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim newTotals = CalculateNewTotals()
            Dim difference As Decimal = Math.Round(newTotals.GrandTotal - _currentInvoiceInfo.GrandTotal, 2)

            Dim confirmMessage As String =
                "سيتم تعديل فاتورة الشراء رقم: " & _currentInvoiceInfo.InvoiceNo & vbCrLf &
                "المورد: " & _currentInvoiceInfo.SupplierName & vbCrLf &
                "الإجمالي القديم: " & _currentInvoiceInfo.GrandTotal.ToString("0.00") & vbCrLf &
                "الإجمالي الجديد: " & newTotals.GrandTotal.ToString("0.00") & vbCrLf &
                "الفرق: " & difference.ToString("0.00") & vbCrLf & vbCrLf &
                "هل تريد المتابعة؟"

            If MessageBox.Show(confirmMessage, "تأكيد الحفظ", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

            SaveAdjustments(newTotals)
            MessageBox.Show("تم حفظ التعديلات بنجاح.", "حفظ", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' The invoice list is reloaded so it shows the saved totals, and the same invoice is
            ' selected again.
            LoadInvoices()
            SelectInvoiceRow(_currentPurchaseId)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the invoice row whose id cell equals purchaseId, reading the id through Val, selects
    ''' only that row and moves the current cell to it. Ids of zero or less are ignored.
    ''' </summary>
    Private Sub SelectInvoiceRow(purchaseId As Integer)
        If purchaseId <= 0 Then Exit Sub

        For Each row As DataGridViewRow In dgvInvoices.Rows
            If CInt(Val((If(row.Cells("colInvoiceId").Value, 0)).ToString)) = purchaseId Then
                dgvInvoices.ClearSelection()
                row.Selected = True
                dgvInvoices.CurrentCell = row.Cells("colInvoiceNo")
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every write uses a single transaction, so either all the line, header, ledger and audit
    ''' changes are kept or none are.
    ''' </summary>
    Private Sub SaveAdjustments(newTotals As PurchaseAdjustmentTotals)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tran As SqlTransaction = cn.BeginTransaction
                Try
                    EnsurePurchaseInvoiceAdjustmentSchema(cn, tran)

                    ' The invoice is read again inside the transaction, and its eligibility is
                    ' checked again, so a payment or return recorded after the screen loaded stops
                    ' the save.
                    Dim currentInfo = GetInvoiceInfoForTransaction(cn, tran, _currentPurchaseId)
                    If currentInfo Is Nothing Then Throw New InvalidOperationException("تعذر إعادة تحميل الفاتورة قبل الحفظ.")

                    ' The invoice counts as editable only when BuildEligibilityMessage returns
                    ' exactly the editable status text. Any other message throws, which leads to a
                    ' rollback.
                    If BuildEligibilityMessage(currentInfo.PurchaseType, currentInfo.TotalPayment, currentInfo.PaymentDue, currentInfo.ReturnStatus, False, False) <> "قابلة للتعديل" Then
                        Throw New InvalidOperationException("تعذر الحفظ لأن حالة الفاتورة تغيرت ولم تعد قابلة للتعديل الآمن.")
                    End If

                    For Each row As DataGridViewRow In dgvItems.Rows
                        If row.IsNewRow Then Continue For

                        Dim state = TryCast(row.Tag, PurchaseAdjustmentRowState)
                        If state Is Nothing Then Continue For

                        ' Each line row is matched by both its SP_ID and the invoice id, so a line
                        ' that belongs to a different invoice is never updated. The values come
                        ' from the grid cells that RecalculateItemRow last wrote.
                        Using cmd As New SqlCommand("
UPDATE dbo.Stock_Product
SET DiscountPer=@DiscountPer,
    DiscountAmount=@DiscountAmount,
    VATPer=@VATPer,
    VATAmount=@VATAmount,
    TotalAmount=@TotalAmount
WHERE SP_ID=@SP_ID AND StockID=@StockID", cn, tran)
                            cmd.Parameters.AddWithValue("@DiscountPer", GetDecimalCellValue(row, "colItemDiscountPer"))
                            cmd.Parameters.AddWithValue("@DiscountAmount", GetDecimalCellValue(row, "colItemDiscountAmount"))
                            cmd.Parameters.AddWithValue("@VATPer", GetDecimalCellValue(row, "colItemVATPer"))
                            cmd.Parameters.AddWithValue("@VATAmount", GetDecimalCellValue(row, "colItemVATAmount"))
                            cmd.Parameters.AddWithValue("@TotalAmount", GetDecimalCellValue(row, "colItemLineTotal"))
                            cmd.Parameters.AddWithValue("@SP_ID", state.StockProductId)
                            cmd.Parameters.AddWithValue("@StockID", _currentPurchaseId)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next

                    ' The header is written with the totals that were calculated before the
                    ' confirmation dialog.
                    Using cmd As New SqlCommand("
UPDATE dbo.Stock
SET SubTotal=@SubTotal,
    DiscountPer=@DiscountPer,
    Discount=@Discount,
    VATPer=@VATPer,
    VATAmt=@VATAmt,
    Total=@Total,
    GrandTotal=@GrandTotal,
    PaymentDue=@PaymentDue
WHERE ST_ID=@PurchaseID", cn, tran)
                        cmd.Parameters.AddWithValue("@SubTotal", newTotals.SubTotal)
                        cmd.Parameters.AddWithValue("@DiscountPer", newTotals.DiscountPer)
                        cmd.Parameters.AddWithValue("@Discount", newTotals.DiscountAmount)
                        cmd.Parameters.AddWithValue("@VATPer", newTotals.VATPer)
                        cmd.Parameters.AddWithValue("@VATAmt", newTotals.VATAmount)
                        cmd.Parameters.AddWithValue("@Total", newTotals.Total)
                        cmd.Parameters.AddWithValue("@GrandTotal", newTotals.GrandTotal)
                        cmd.Parameters.AddWithValue("@PaymentDue", newTotals.PaymentDue)
                        cmd.Parameters.AddWithValue("@PurchaseID", _currentPurchaseId)
                        cmd.ExecuteNonQuery()
                    End Using

                    ' The ledger update and the audit record both receive the invoice as re-read
                    ' before the save, along with the new totals. This gives them both the old and
                    ' the new figures.
                    UpdatePurchaseLedgerEntries(cn, tran, currentInfo, newTotals)

                    Dim adjustmentId As Integer = SaveAdjustmentAudit(cn, tran, currentInfo, newTotals)
                    ' The log entry is written after the audit record so it can include the new
                    ' adjustment id. It is also inside the transaction.
                    ModFunc.LogFunc(If(CurrentUserId, "").Trim,
                                    "adjusted purchase invoice '" & currentInfo.InvoiceNo &
                                    "' using purchase adjustment screen. Adjustment ID: " & adjustmentId.ToString)

                    tran.Commit()

                    ' After the commit, the in-memory invoice becomes the re-read copy with the
                    ' saved totals applied, so HasPendingChanges and the summary compare against
                    ' what was just stored.
                    _currentInvoiceInfo = currentInfo
                    _currentInvoiceInfo.SubTotal = newTotals.SubTotal
                    _currentInvoiceInfo.DiscountAmount = newTotals.DiscountAmount
                    _currentInvoiceInfo.DiscountPer = newTotals.DiscountPer
                    _currentInvoiceInfo.VATAmount = newTotals.VATAmount
                    _currentInvoiceInfo.VATPer = newTotals.VATPer
                    _currentInvoiceInfo.Total = newTotals.Total
                    _currentInvoiceInfo.GrandTotal = newTotals.GrandTotal
                    _currentInvoiceInfo.PaymentDue = newTotals.PaymentDue

                    RefreshOriginalStatesFromGrid()
                    LoadLastAdjustmentInfo(_currentPurchaseId)
                    UpdateSummaryPanel(_currentInvoiceInfo)
                Catch
                    Try
                        tran.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Makes the current cell values the new baseline for each row's change detection. BaseAmount
    ''' is not changed.
    ''' </summary>
    Private Sub RefreshOriginalStatesFromGrid()
        For Each row As DataGridViewRow In dgvItems.Rows
            If row.IsNewRow Then Continue For
            Dim state = TryCast(row.Tag, PurchaseAdjustmentRowState)
            If state Is Nothing Then Continue For

            state.OriginalDiscountPer = GetDecimalCellValue(row, "colItemDiscountPer")
            state.OriginalDiscountAmount = GetDecimalCellValue(row, "colItemDiscountAmount")
            state.OriginalVATPer = GetDecimalCellValue(row, "colItemVATPer")
            state.OriginalVATAmount = GetDecimalCellValue(row, "colItemVATAmount")
            state.OriginalLineTotal = GetDecimalCellValue(row, "colItemLineTotal")
        Next
    End Sub

End Class
