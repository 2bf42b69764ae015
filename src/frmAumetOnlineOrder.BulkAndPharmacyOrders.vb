' Form logic for the Aumet online-order screens: it confirms a bulk-order line, searches
' marketplace products, lists pharmacy orders and shows the items of the selected order. The click
' handlers follow one pattern. Each skips while busy, sets the busy state and gets a bearer token
' through EnsureAuthenticatedAsync. It then calls AumetOnlineOrderService with the current
' _settings and token, fills a grid whose rows keep the returned objects in Tag, and reports
' through AppendStatus or a message box. The busy state is cleared in each Finally, so early
' returns and failures also release it.
Partial Public Class frmAumetOnlineOrder
    Inherits System.Windows.Forms.Form

    Private Async Sub btnConfirmSelectedBulkOrder_Click(sender As Object, e As EventArgs)
        ' Returns at once while the form is marked busy, so repeated clicks do not start a second
        ' request.
        If _isBusy Then
            Return
        End If

        Dim selectedItem As AumetBulkOrderItemInfo = Nothing
        If dgvSentBulkOrderItems IsNot Nothing AndAlso dgvSentBulkOrderItems.SelectedRows.Count > 0 Then
            selectedItem = TryCast(dgvSentBulkOrderItems.SelectedRows(0).Tag, AumetBulkOrderItemInfo)
        End If

        ' A row whose Tag is not a bulk-order item, or an item with a non-positive ItemId, counts
        ' as no selection. The user is asked to pick a line and nothing is sent.
        If selectedItem Is Nothing OrElse selectedItem.ItemId <= 0 Then
            MessageBox.Show("اختر سطرًا من تفاصيل الأوردر لتأكيده أولًا.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Any answer other than Yes cancels before the busy state is set.
        If MessageBox.Show("هل تريد تأكيد الأوردر المحدد الآن؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            SetBusyState(True)
            ' Like search and order loading, this step signs in first when no token is held.
            If Not Await EnsureAuthenticatedAsync() Then
                ' Returning inside Try still runs Finally, so the busy state is cleared when
                ' settings validation fails.
                Return
            End If
            Dim result = Await AumetOnlineOrderService.PlaceBulkOrderAsync(_settings, selectedItem.ItemId, _bearerToken)
            ' The raw JSON reply is shown whether or not the service reports success; Success only
            ' chooses the message box title and icon.
            txtSentBulkOrderDetails.Text = result.RawJson
            AppendStatus(result.Message)
            MessageBox.Show(result.Message, If(result.Success, "تم", "تنبيه"), MessageBoxButtons.OK, If(result.Success, MessageBoxIcon.Information, MessageBoxIcon.Warning))

            ' Calls the bulk-order grid's selection handler directly, as if the selection had
            ' changed, so whatever it shows for the selected bulk order is produced again after
            ' confirming.
            If dgvSentBulkOrders.SelectedRows.Count > 0 Then
                dgvSentBulkOrders_SelectionChanged(dgvSentBulkOrders, EventArgs.Empty)
            End If
        Catch ex As Exception
            ' Errors from sign-in or the service end up here and are both logged to the status
            ' area and shown in a message box.
            AppendStatus("خطأ تأكيد الأوردر: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    Private Async Sub btnSearchAumetProducts_Click(sender As Object, e As EventArgs)
        If _isBusy Then
            Return
        End If

        ' The If guards against a Nothing Text. Trimming means whitespace-only input counts as an
        ' empty search, which the status message below reports as loading all products.
        Dim searchText As String = (If(txtAumetSearch.Text, "")).Trim()

        Try
            SetBusyState(True)
            If Not Await EnsureAuthenticatedAsync() Then
                Return
            End If

            Dim products = Await AumetOnlineOrderService.SearchMarketplaceProductsAsync(_settings, _settings.CountryId, searchText, _bearerToken)
            ' Old rows and details are cleared only after the request succeeds, so a failed search
            ' leaves the previous results on screen.
            dgvAumetProducts.Rows.Clear()
            txtAumetProductDetails.Text = ""
            If lblAumetProductsCount IsNot Nothing Then
                ' The label is set to zero first and gets the real count only after every row is
                ' added, so an error while filling leaves it at zero.
                lblAumetProductsCount.Text = "عدد الأصناف: 0"
            End If

            For Each productInfo In products
                ' Numbers use invariant culture, and prices always have two decimals: 12.5 becomes
                ' 12.50 on any regional setting.
                Dim rowIndex As Integer = dgvAumetProducts.Rows.Add(
                    productInfo.ProductId.ToString(System.Globalization.CultureInfo.InvariantCulture),
                    productInfo.ProductCode,
                    productInfo.DisplayName,
                    productInfo.ScientificName,
                    productInfo.ProductTypeName,
                    productInfo.ConcentrationText,
                    productInfo.ManufacturerName,
                    productInfo.Price.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
                )
                ' The row keeps the product object itself, so later code can read it back with
                ' TryCast instead of parsing cell text.
                dgvAumetProducts.Rows(rowIndex).Tag = productInfo
            Next

            If lblAumetProductsCount IsNot Nothing Then
                lblAumetProductsCount.Text = "عدد الأصناف: " & products.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            If searchText = "" Then
                AppendStatus("تم تحميل كل أصناف أوميت: " & products.Count.ToString())
            Else
                AppendStatus("تم تحميل نتائج بحث أوميت: " & products.Count.ToString())
            End If
        Catch ex As Exception
            AppendStatus("خطأ بحث أوميت: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    Private Async Sub btnLoadPharmacyOrders_Click(sender As Object, e As EventArgs)
        If _isBusy Then
            Return
        End If

        Try
            SetBusyState(True)
            If Not Await EnsureAuthenticatedAsync() Then
                Return
            End If

            Dim orders = Await AumetOnlineOrderService.GetPharmacyOrdersAsync(_settings, _bearerToken)
            dgvPharmacyOrders.Rows.Clear()
            txtPharmacyOrderDetails.Text = ""
            If lblPharmacyOrdersCount IsNot Nothing Then
                ' Unlike the product search, the count here is written before the rows are filled.
                lblPharmacyOrdersCount.Text = "عدد الأوردرات: " & orders.Count.ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If

            For Each orderInfo In orders
                Dim rowIndex As Integer = dgvPharmacyOrders.Rows.Add(
                    orderInfo.OrderId.ToString(System.Globalization.CultureInfo.InvariantCulture),
                    orderInfo.SellerName,
                    orderInfo.WarehouseName,
                    orderInfo.StatusText,
                    orderInfo.CreatedAtText,
                    orderInfo.TotalAmount.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture)
                )
                dgvPharmacyOrders.Rows(rowIndex).Tag = orderInfo
            Next

            AppendStatus("تم تحميل أوردرات الصيدلية: " & orders.Count.ToString())
        Catch ex As Exception
            AppendStatus("خطأ تحميل أوردرات الصيدلية: " & ex.Message)
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetBusyState(False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the items of the selected pharmacy order into the lower grid. It neither checks
    ''' _isBusy nor signs in, so it uses whatever token is held. The _loadingPharmacyOrderDetails
    ''' flag makes selection changes during the await return early instead of starting overlapping
    ''' loads.
    ''' </summary>
    Private Async Sub dgvPharmacyOrders_SelectionChanged(sender As Object, e As EventArgs)
        If _loadingPharmacyOrderDetails OrElse dgvPharmacyOrders Is Nothing OrElse dgvPharmacyOrders.SelectedRows.Count = 0 Then
            Return
        End If

        Dim selectedOrder = TryCast(dgvPharmacyOrders.SelectedRows(0).Tag, AumetOrderSummaryInfo)
        If selectedOrder Is Nothing OrElse selectedOrder.OrderId <= 0 Then
            Return
        End If

        Try
            _loadingPharmacyOrderDetails = True
            Dim details = Await AumetOnlineOrderService.GetPharmacyOrderDetailsInfoAsync(_settings, selectedOrder.OrderId, _bearerToken)

            dgvPharmacyOrderItems.Rows.Clear()
            If details IsNot Nothing Then
                ' When the summary row had no warehouse but the details do, the name goes into the
                ' grid cell only; the summary object in Tag keeps its blank value.
                If selectedOrder.WarehouseName.Trim() = "" AndAlso details.WarehouseName.Trim() <> "" Then
                    dgvPharmacyOrders.SelectedRows(0).Cells("colPharmacyOrderWarehouse").Value = details.WarehouseName
                End If

                For Each itemInfo In details.Items
                    ' Quantities use the 0.## format, so 3 shows as 3, 2.5 as 2.5 and 1.234 as
                    ' 1.23, while prices keep two decimals.
                    Dim rowIndex As Integer = dgvPharmacyOrderItems.Rows.Add(
                        itemInfo.ItemId.ToString(System.Globalization.CultureInfo.InvariantCulture),
                        itemInfo.ProductCode,
                        itemInfo.ProductName,
                        itemInfo.ScientificName,
                        itemInfo.Quantity.ToString("0.##", System.Globalization.CultureInfo.InvariantCulture),
                        itemInfo.UnitPrice.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture),
                        itemInfo.TotalPrice.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture),
                        itemInfo.WarehouseName
                    )
                    dgvPharmacyOrderItems.Rows(rowIndex).Tag = itemInfo
                Next

                txtPharmacyOrderDetails.Text = details.RawJson
            Else
                txtPharmacyOrderDetails.Text = ""
            End If
        Catch ex As Exception
            ' Failures are shown in the details box rather than a message box.
            txtPharmacyOrderDetails.Text = ex.Message
        Finally
            ' Clearing the flag in Finally lets the next selection load again, even after an
            ' error.
            _loadingPharmacyOrderDetails = False
        End Try
    End Sub

    Private Async Function EnsureAuthenticatedAsync() As Task(Of Boolean)
        ' Settings are rebuilt from the form on every call, so each operation uses current input
        ' even when a token is already held.
        _settings = BuildSettingsFromUi()
        If Not ValidateLoginSettings(_settings, True) Then
            Return False
        End If

        ' In Visual Basic a Nothing string compares equal to an empty string, so both mean no
        ' token yet. A token already held is reused as is.
        If _bearerToken <> "" Then
            Return True
        End If

        AppendStatus("جاري تسجيل الدخول...")
        ' A login exception propagates to the calling handler's Catch. On success the token is
        ' kept for later calls and True is returned.
        _bearerToken = Await AumetOnlineOrderService.LoginAsync(_settings)
        AppendStatus("تم تسجيل الدخول بنجاح.")
        Return True
    End Function

End Class
