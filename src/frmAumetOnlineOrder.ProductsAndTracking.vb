' Manages the product and order-tracking side of the online order form: it fills the products
' grid, reads the edited quantities back into the product list, and handles settings, distributor
' selection and tracking links. Quantities pass through NormalizeRequiredQty both when the grid is
' loaded and when it is read back, so the grid and _products stay whole-number and at least one.
' Long API calls go through SetBusyState, and the _isBusy flag set there lets handlers ignore
' clicks while a call is in progress. Each user-visible step is also written with a timestamp to
' the status log through AppendStatus.
Imports System.Globalization

Partial Public Class frmAumetOnlineOrder
    Inherits Form

#Region "Initialization"

#End Region

#Region "Helpers"

    Private Sub LoadProductsGrid()
        dgvProducts.Rows.Clear()

        For Each product In _products
            ' The product's own RequiredQty is overwritten before display, so the list and the
            ' grid hold the same rounded value.
            product.RequiredQty = NormalizeRequiredQty(product.RequiredQty)
            dgvProducts.Rows.Add(
                product.ProductCode,
                product.ProductNameAr,
                product.ProductNameEn,
                product.Barcode,
                product.RequiredQty.ToString("0", CultureInfo.InvariantCulture),
                product.Price.ToString("0.00", CultureInfo.InvariantCulture)
            )
        Next

        ' The count comes from _products, not from the grid rows, so it excludes the grid's
        ' new-row placeholder.
        lblProductsCount.Text = "عدد الأصناف: " & _products.Count.ToString("N0")
    End Sub

    ''' <summary>
    ''' Any non-positive input becomes 1. Otherwise the value is rounded up or down by
    ''' _roundRequiredQtyUp: 2.3 gives 3 up or 2 down, while 0.4 rounded down gives 0 and is then
    ''' lifted to 1.
    ''' </summary>
    Private Function NormalizeRequiredQty(requiredQty As Decimal) As Decimal
        If requiredQty <= 0 Then Return 1D

        Dim roundedQty As Decimal
        If _roundRequiredQtyUp Then
            roundedQty = Math.Ceiling(requiredQty)
        Else
            roundedQty = Math.Floor(requiredQty)
        End If

        If roundedQty <= 0 Then
            roundedQty = 1D
        End If

        Return roundedQty
    End Function

    Private Function UpdateProductQuantitiesFromGrid() As Boolean
        ' Matching is by trimmed product code, ignoring case. When two products share a code, only
        ' the first is kept, so later duplicates are never updated through this map.
        Dim productsByCode As New Dictionary(Of String, AumetBulkOrderProductInfo)(StringComparer.OrdinalIgnoreCase)
        For Each product In _products
            Dim productCode = If(product.ProductCode, "").Trim()
            If productCode = "" Then Continue For
            If Not productsByCode.ContainsKey(productCode) Then
                productsByCode.Add(productCode, product)
            End If
        Next

        For rowIndex = 0 To dgvProducts.Rows.Count - 1
            Dim row = dgvProducts.Rows(rowIndex)
            If row.IsNewRow Then Continue For

            ' A null cell is treated as an empty string, so it reaches the zero check below
            ' instead of throwing.
            Dim rawQty = If(row.Cells("colOrderRequiredQty").Value, "").ToString().Trim()
            Dim requiredQty As Decimal

            ' The invariant culture is tried first. If it fails, the current culture gets a second
            ' try, so a comma decimal can still parse on such systems. An empty cell is forced to
            ' 0 so that it fails the greater-than-zero check.
            If rawQty = "" OrElse Not Decimal.TryParse(rawQty, NumberStyles.Float, CultureInfo.InvariantCulture, requiredQty) Then
                If rawQty = "" Then
                    Decimal.TryParse("0", requiredQty)
                ElseIf Not Decimal.TryParse(rawQty, requiredQty) Then
                    MessageBox.Show("أدخل كمية مطلوبة صحيحة لكل صنف قبل الإرسال.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    dgvProducts.CurrentCell = row.Cells("colOrderRequiredQty")
                    ' On failure, focus and edit mode move to the bad cell and False stops the
                    ' caller. Rows before this one have already written their quantities back.
                    dgvProducts.BeginEdit(True)
                    Return False
                End If
            End If

            If requiredQty <= 0 Then
                MessageBox.Show("الكمية المطلوبة يجب أن تكون أكبر من صفر.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                dgvProducts.CurrentCell = row.Cells("colOrderRequiredQty")
                dgvProducts.BeginEdit(True)
                Return False
            End If

            requiredQty = NormalizeRequiredQty(requiredQty)
            Dim productCode = If(row.Cells("colOrderProductCode").Value, "").ToString().Trim()

            ' A row whose code is blank or unknown falls back to its position. This relies on the
            ' grid rows still being in the order LoadProductsGrid added them from _products.
            If productCode <> "" AndAlso productsByCode.ContainsKey(productCode) Then
                productsByCode(productCode).RequiredQty = requiredQty
            ElseIf rowIndex < _products.Count Then
                _products(rowIndex).RequiredQty = requiredQty
            End If

            ' The cell is rewritten with the rounded value, so the user sees, for example, 2.7
            ' become 3 when rounding up.
            row.Cells("colOrderRequiredQty").Value = requiredQty.ToString("0", CultureInfo.InvariantCulture)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Spaces and dashes are always stripped. Only country id 32 gets its prefix rewritten to a
    ''' leading zero. For example, "+20 100-123" becomes "+20100123", then "100123", then "0100123".
    ''' A number that already starts with "20" also loses those two digits.
    ''' </summary>
    Private Function NormalizeMobileForCountry(mobile As String, countryId As Integer) As String
        Dim normalizedMobile = If(mobile, "").Trim()
        If normalizedMobile = "" Then Return ""

        normalizedMobile = normalizedMobile.Replace(" ", "").Replace("-", "")

        If countryId <> 32 Then
            Return normalizedMobile
        End If

        If normalizedMobile.StartsWith("0020", StringComparison.Ordinal) Then
            normalizedMobile = normalizedMobile.Substring(4)
        ElseIf normalizedMobile.StartsWith("+20", StringComparison.Ordinal) Then
            normalizedMobile = normalizedMobile.Substring(3)
        ElseIf normalizedMobile.StartsWith("20", StringComparison.Ordinal) Then
            normalizedMobile = normalizedMobile.Substring(2)
        End If

        If normalizedMobile <> "" AndAlso Not normalizedMobile.StartsWith("0", StringComparison.Ordinal) Then
            normalizedMobile = "0" & normalizedMobile
        End If

        Return normalizedMobile
    End Function

    Private Function GetSelectedDistributorIds() As List(Of Integer)
        Dim selectedIds As New List(Of Integer)()

        ' A row counts only when its checkbox value parses as True. Null or unparsable values
        ' leave isSelected False.
        For Each row As DataGridViewRow In dgvDistributors.Rows
            If row.IsNewRow Then Continue For

            Dim isSelected As Boolean = False
            If row.Cells("colSelectDistributor").Value IsNot Nothing Then
                Boolean.TryParse(row.Cells("colSelectDistributor").Value.ToString(), isSelected)
            End If

            If isSelected Then
                ' Val reads the leading numeric part of the text, so a non-numeric id yields 0 and
                ' the check below skips it.
                Dim distributorId As Integer = CInt(Val(row.Cells("colDistributorId").Value.ToString()))
                If distributorId > 0 Then
                    selectedIds.Add(distributorId)
                End If
            End If
        Next

        Return selectedIds
    End Function

    Private Sub SetBusyState(isBusy As Boolean)
        _isBusy = isBusy
        btnSaveSettings.Enabled = Not isBusy
        btnConnectApi.Enabled = Not isBusy
        btnLoadDistributors.Enabled = Not isBusy
        btnSelectAllDistributors.Enabled = Not isBusy
        btnClearDistributors.Enabled = Not isBusy
        btnSendOrder.Enabled = Not isBusy
        btnRefreshTracking.Enabled = Not isBusy
        btnOpenTrackingUrl.Enabled = Not isBusy
        btnCopyTrackingUrl.Enabled = Not isBusy
        btnClose.Enabled = Not isBusy
        ' This call takes the enabled flag, which is the inverse of isBusy, unlike the field
        ' assignment above.
        SetAdvancedTabsBusyState(Not isBusy)
        Me.UseWaitCursor = isBusy
    End Sub

    Private Sub AppendStatus(message As String)
        ' Each entry is prefixed with the local time. A newline goes only between entries, so the
        ' log has no leading blank line.
        Dim formattedMessage = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss") & " - " & message
        If txtStatusLog.Text <> "" Then txtStatusLog.AppendText(Environment.NewLine)
        txtStatusLog.AppendText(formattedMessage)
        ' Moving the caret to the end and scrolling keeps the newest entry in view.
        txtStatusLog.SelectionStart = txtStatusLog.TextLength
        txtStatusLog.ScrollToCaret()
    End Sub

#End Region

#Region "Events"

    Private Sub btnSaveSettings_Click(sender As Object, e As EventArgs) Handles btnSaveSettings.Click
        Try
            ' The field is replaced before validation, so later API calls use the UI values even
            ' when validation stops the save.
            _settings = BuildSettingsFromUi()
            If Not ValidateLoginSettings(_settings, False) Then Exit Sub

            AumetOnlineOrderService.SaveSettings(_settings)
            AppendStatus("تم حفظ إعدادات الطلب الأون لاين.")
            MessageBox.Show("تم حفظ الإعدادات.", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            AppendStatus("خطأ أثناء الحفظ: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSelectAllDistributors_Click(sender As Object, e As EventArgs) Handles btnSelectAllDistributors.Click
        For Each row As DataGridViewRow In dgvDistributors.Rows
            If row.IsNewRow Then Continue For
            row.Cells("colSelectDistributor").Value = True
        Next
    End Sub

    Private Sub btnClearDistributors_Click(sender As Object, e As EventArgs) Handles btnClearDistributors.Click
        For Each row As DataGridViewRow In dgvDistributors.Rows
            If row.IsNewRow Then Continue For
            row.Cells("colSelectDistributor").Value = False
        Next
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub dgvOrderTracking_SelectionChanged(sender As Object, e As EventArgs) Handles dgvOrderTracking.SelectionChanged
        ' The details panel follows the grid selection, including selection changes caused by
        ' reloading the tracking grid.
        ShowSelectedOrderTrackingDetails()
    End Sub

    Private Sub btnRefreshTracking_Click(sender As Object, e As EventArgs) Handles btnRefreshTracking.Click
        LoadOrderTrackingHistory()
        AppendStatus("تم تحديث سجل متابعة الأوردر.")
    End Sub

    Private Sub btnCopyTrackingUrl_Click(sender As Object, e As EventArgs) Handles btnCopyTrackingUrl.Click
        Dim url = txtTrackingUrl.Text.Trim()
        If url = "" Then
            MessageBox.Show("لا يوجد رابط متابعة للنسخ.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Clipboard.SetText(url)
        AppendStatus("تم نسخ رابط متابعة الأوردر.")
    End Sub

    Private Sub btnOpenTrackingUrl_Click(sender As Object, e As EventArgs) Handles btnOpenTrackingUrl.Click
        Dim url = txtTrackingUrl.Text.Trim()
        If url = "" Then
            MessageBox.Show("لا يوجد رابط متابعة متاح.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' UseShellExecute makes the URL open with the system's default handler instead of being
        ' started as an executable.
        Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        AppendStatus("تم فتح رابط متابعة الأوردر.")
    End Sub

    ''' <summary>
    ''' Returns 0 without throwing when LoadProfileAsync reports failure. It relies on that call
    ''' having written the pharmacy id into lblPharmacyIdValue, which is read back with Val. A
    ''' loaded profile with no positive id throws instead.
    ''' </summary>
    Private Async Function EnsurePharmacyIdFromApiAsync() As Task(Of Integer)
        If Not Await LoadProfileAsync() Then Return 0

        Dim pharmacyId As Integer = CInt(Val(lblPharmacyIdValue.Text))
        If pharmacyId <= 0 Then
            Throw New Exception("تعذر تحديد Pharmacy Id من الـ API.")
        End If

        Return pharmacyId
    End Function

    Private Async Sub btnLoadSentBulkOrders_Click(sender As Object, e As EventArgs)
        ' Ignores the click while another operation holds the busy state. The Finally block always
        ' clears that state, even after an exception.
        If _isBusy Then Exit Sub

        Try
            SetBusyState(True)
            Dim pharmacyId = Await EnsurePharmacyIdFromApiAsync()
            ' The date pickers are truncated to whole dates, so any time of day selected is
            ' dropped.
            Dim sentOrders = Await AumetOnlineOrderService.GetBulkOrderListAsync(_settings, pharmacyId, dtpSentOrdersFrom.Value.Date, dtpSentOrdersTo.Value.Date, _bearerToken)
            PopulateSentBulkOrdersGrid(sentOrders)
            ' Clearing the details box stops it from showing raw JSON left over from a previously
            ' selected order.
            txtSentBulkOrderDetails.Text = ""
            AppendStatus("تم تحميل الأوردرات المرسلة: " & sentOrders.Count.ToString())
        Catch ex As Exception
            AppendStatus("خطأ تحميل الأوردرات المرسلة: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    Private Async Sub dgvSentBulkOrders_SelectionChanged(sender As Object, e As EventArgs)
        ' The flag blocks re-entry while items are still loading, since selection can change again
        ' during the awaits below.
        If _loadingSentBulkOrderItems OrElse dgvSentBulkOrders Is Nothing OrElse dgvSentBulkOrders.SelectedRows.Count = 0 Then Exit Sub

        ' The summary object is carried in the row's Tag. Rows without one, or with a non-positive
        ' id, are ignored.
        Dim summary = TryCast(dgvSentBulkOrders.SelectedRows(0).Tag, AumetBulkOrderSummaryInfo)
        If summary Is Nothing OrElse summary.BulkOrderId <= 0 Then Exit Sub

        Try
            _loadingSentBulkOrderItems = True
            Dim pharmacyId = Await EnsurePharmacyIdFromApiAsync()
            Dim items = Await AumetOnlineOrderService.GetBulkOrderItemsAsync(_settings, pharmacyId, summary.BulkOrderId, _bearerToken)

            ' The grid is cleared only after both API calls succeed, so a failure leaves the
            ' previous items visible.
            dgvSentBulkOrderItems.Rows.Clear()
            txtSentBulkOrderDetails.Text = summary.RawJson

            For Each item In items
                Dim rowIndex = dgvSentBulkOrderItems.Rows.Add(
                    item.ItemId.ToString(CultureInfo.InvariantCulture),
                    item.ProductName,
                    item.SellerName,
                    item.Quantity.ToString("0.##", CultureInfo.InvariantCulture),
                    item.StatusText
                )
                ' Each row keeps its item object in Tag so later handlers can reach the full data,
                ' not just the displayed text.
                dgvSentBulkOrderItems.Rows(rowIndex).Tag = item
            Next
        Catch ex As Exception
            ' Errors go to the details box instead of a message box, so moving through orders
            ' during a failure does not open a dialog for each row.
            txtSentBulkOrderDetails.Text = ex.Message
        Finally
            _loadingSentBulkOrderItems = False
        End Try
    End Sub

#End Region

End Class
