Imports System.Data.SqlClient
Imports System.Drawing.Printing

''' <summary>
''' Saving the sales invoice. A save writes the header, lines and payments, posts the stock
''' through InvoiceLifecycle and records the lifecycle audit in one transaction. A completed
''' sale (status 1) also writes the customer ledger, the finance accounts, the salesman
''' commission and the foreign-currency drawer movements; a suspended one (status 0) keeps its
''' stock reserved until it is finalized or deleted.
''' </summary>
Partial Public Class frmPOS

    ''' <summary>
    ''' Nothing when the stored EditRevision is NULL or no invoice has been read. LoadInvoice and
    ''' CaptureInvoiceEditRevision set it, and PrepareDirectEdit can replace it with the revision a
    ''' caller expects. PersistInvoice, DeletePendingInvoice and every failure record use it, so it
    ''' must always match the version of the invoice the screen is showing.
    ''' </summary>
    Private _editRevision As Long?
    ''' <summary>
    ''' Holds either the payment rows read by LoadInvoicePaymentState or the parts built by
    ''' RunPaymentDialog. BuildPaymentParts hands back a new list made from it for methods 8 and
    ''' foreign currency. SaveDirectEdit and FinalizeSuspendedInvoiceDirectly pass the list itself
    ''' on when it is not empty.
    ''' </summary>
    Private _paymentParts As List(Of InvoicePaymentPartInfo)
    ''' <summary>
    ''' Only RunPaymentDialog sets this, after the currency drawers have been assigned. While it is
    ''' set, a finalizing PersistInvoice posts the currency sale. While it is Nothing,
    ''' ValidateForSave refuses to re-save a completed invoice whose stored parts include foreign
    ''' currency.
    ''' </summary>
    Private _currencyPlan As CurrencySaleHelper.CurrencySalePlan
    ''' <summary>
    ''' -1 means nothing has been loaded. Otherwise it holds InvoiceStatus as read (NULL reads as
    ''' 1), or 1 or 0 after PersistInvoice, depending on whether that save finalized.
    ''' </summary>
    Private _loadedStatus As Integer = -1
    ''' <summary>
    ''' SaveDirectEdit passes this back to PersistInvoice, so a direct edit of a suspended delivery
    ''' invoice keeps its delivery flag.
    ''' </summary>
    Private _loadedDeliverySuspended As Boolean
    ''' <summary>
    ''' SelectedStore falls back to this id and the name below when the store combo has no
    ''' selection. Nothing stands for a NULL StoreID.
    ''' </summary>
    Private _loadedStoreId As Integer?
    Private _loadedStoreName As String = ""
    ''' <summary>
    ''' Shared, so once any form gets True, later saves in the process skip the schema call. A False
    ''' result leaves it unset, and the next save tries again.
    ''' </summary>
    Private Shared _ledgerSchemaReady As Boolean

#Region "Loading a saved invoice"
    ''' <summary>
    ''' Uses its own connection outside any transaction. PersistInvoice calls it after Commit, so
    ''' the next save or delete is checked against the revision this save produced.
    ''' </summary>
    Public Sub CaptureInvoiceEditRevision(invoiceId As Integer)
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT EditRevision FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", invoiceId)
                Dim value = cmd.ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches and DBNull when the column is
                ' NULL; both cases leave the revision as Nothing.
                _editRevision = If(value Is Nothing OrElse value Is DBNull.Value, CType(Nothing, Long?), Convert.ToInt64(value))
            End Using
        End Using
    End Sub

    ''' <summary>Reads the stored payment parts and the paid and due amounts of the invoice.</summary>
    Public Sub LoadInvoicePaymentState(invoiceId As Integer)
        ' The list is replaced before reading, so an invoice with no payment rows ends up with an
        ' empty list instead of the previous invoice's parts.
        _paymentParts = New List(Of InvoicePaymentPartInfo)()
        ' The previous flag value is restored in Finally rather than cleared. When LoadInvoice
        ' calls this with the flag already set, it stays set until LoadInvoice clears it.
        Dim wasLoading = _loading
        _loading = True
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Two result sets come back from one batch: the payment rows in IP_ID order, then
                ' the header totals. Every text column is wrapped in ISNULL, so GetString never
                ' meets DBNull. A missing method code reads as 1 and missing amounts and rates
                ' read as 0.
                Using cmd As New SqlCommand("SELECT ISNULL(PaymentMethodCode,1), ISNULL(TotalPaid,0), ISNULL(FinanceAccountID,0), ISNULL(FinanceAccountType,0), RTRIM(ISNULL(FinanceAccountName,N'')), RTRIM(ISNULL(PaymentReference,N'')), RTRIM(ISNULL(PaymentNotes,N'')), RTRIM(ISNULL(CurrencyCode,N'')), ISNULL(ForeignAmount,0), ISNULL(ExchangeRate,0) FROM dbo.Invoice_Payment WHERE InvoiceID=@ID ORDER BY IP_ID;
SELECT ISNULL(TotalPaid,0), ISNULL(Balance,0) FROM dbo.InvoiceInfo WHERE Inv_ID=@ID;", cn)
                    cmd.Parameters.AddWithValue("@ID", invoiceId)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            _paymentParts.Add(New InvoicePaymentPartInfo() With {
                                .PaymentMethodCode = Convert.ToInt32(rd(0)), .Amount = Convert.ToDecimal(rd(1)), .FinanceAccountID = Convert.ToInt32(rd(2)),
                                .FinanceAccountType = Convert.ToInt32(rd(3)), .FinanceAccountName = rd.GetString(4), .PaymentReference = rd.GetString(5),
                                .PaymentNotes = rd.GetString(6), .CurrencyCode = rd.GetString(7), .ForeignAmount = Convert.ToDecimal(rd(8)), .ExchangeRate = Convert.ToDecimal(rd(9))})
                        End While
                        ' Moves to the header result. If the header row is missing, both text
                        ' boxes keep whatever they showed before.
                        If rd.NextResult() AndAlso rd.Read() Then
                            txtTotalPayment.Text = Convert.ToDecimal(rd(0)).ToString("0.00")
                            txtPaymentDue.Text = Convert.ToDecimal(rd(1)).ToString("0.00")
                        End If
                    End Using
                End Using
            End Using
        Finally
            _loading = wasLoading
        End Try
    End Sub

    ''' <summary>
    ''' Loads a saved invoice into the screen for editing from another screen. Returns False when
    ''' the invoice does not exist.
    ''' </summary>
    Public Function LoadSuspendedInvoiceForExternalEdit(invoiceId As Integer) As Boolean
        If Not LoadInvoice(invoiceId) Then Return False
        Text = If(_loadedStatus = 1, "فاتورة بيع - ", "فاتورة بيع معلقة - ") & txtInvoiceNo.Text
        TabText = Text
        txtCustomerName.ReadOnly = True
        txtContactNo.ReadOnly = True
        Return True
    End Function

    ''' <summary>
    ''' Returns False before touching the grid when the header row is missing, and the Finally still
    ''' clears _loading. The header and the lines are read on one connection. Customer, salesman,
    ''' payment method, payment state and store are applied only after that connection closes.
    ''' </summary>
    Friend Function LoadInvoice(invoiceId As Integer) As Boolean
        Dim customerId As Integer, salesmanId As Integer, methodCode As Integer
        _loading = True
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("SELECT RTRIM(InvoiceNo), InvoiceDate, CustomerID, ISNULL(SalesmanID,0), ISNULL(InvoiceDiscountPer,0), ISNULL(InvoiceDiscountAmount,0), ISNULL(ExtraCharges,0), RTRIM(ISNULL(Remarks,N'')), RTRIM(ISNULL(InvoiceNotes,N'')), ISNULL(InvoiceStatus,1), ISNULL(IsDeliverySuspended,0), ISNULL(PaymentMethodCode,1), StoreID, RTRIM(ISNULL(StoreName,N'')), EditRevision FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn)
                    cmd.Parameters.AddWithValue("@ID", invoiceId)
                    Using rd = cmd.ExecuteReader()
                        ' Returning here leaves the screen unchanged, because the grid is cleared
                        ' only once the row is known to exist.
                        If Not rd.Read() Then Return False
                        DataGridView1.Rows.Clear()
                        ClearEntry()
                        txtID.Text = invoiceId.ToString()
                        txtInvoiceNo.Text = rd.GetString(0)
                        dtpInvoiceDate.Value = Convert.ToDateTime(rd(1))
                        customerId = Convert.ToInt32(rd(2))
                        salesmanId = Convert.ToInt32(rd(3))
                        ' The "0.##" format drops trailing zeros, so 12.50 shows as "12.5" and
                        ' 10.00 shows as "10".
                        txtInvoiceDiscountPer.Text = Convert.ToDecimal(rd(4)).ToString("0.##")
                        txtInvoiceDiscountAmount.Text = Convert.ToDecimal(rd(5)).ToString("0.00")
                        txtExtraCharges.Text = Convert.ToDecimal(rd(6)).ToString("0.00")
                        txtRemarks.Text = rd.GetString(7)
                        TxtNotes.Text = rd.GetString(8)
                        ' A NULL status reads as 1, so such an invoice is treated as completed
                        ' from here on.
                        _loadedStatus = Convert.ToInt32(rd(9))
                        _loadedDeliverySuspended = Convert.ToBoolean(rd(10))
                        methodCode = Convert.ToInt32(rd(11))
                        ' A NULL store stays Nothing rather than 0, so SelectedStore can tell "no
                        ' store" apart from an id.
                        _loadedStoreId = If(rd.IsDBNull(12), CType(Nothing, Integer?), Convert.ToInt32(rd(12)))
                        _loadedStoreName = rd.GetString(13)
                        ' The revision comes from the same row as the shown content, so a later
                        ' save is compared against exactly this version.
                        _editRevision = If(rd.IsDBNull(14), CType(Nothing, Long?), Convert.ToInt64(rd(14)))
                    End Using
                End Using
                ' Qty is stored in small units, and the CASE converts it back to the sold unit:
                ' Qty 24 with UnitQty 12 shows 2, and a UnitQty of 0 or NULL shows Qty unchanged.
                ' Expiry is formatted as MM/yyyy, the same pattern WriteLines parses. Lines come
                ' back in IPo_ID order, which follows the grid order WriteLines inserts them in.
                Using cmd As New SqlCommand("SELECT RTRIM(p.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", RTRIM(ISNULL(d.Barcode,N'')), d.CostPrice, d.SellingPrice, d.Margin, CASE WHEN ISNULL(d.UnitQty,0)>0 THEN d.Qty/d.UnitQty ELSE d.Qty END, d.Amount, d.DiscountPer, d.Discount, d.VATPer, d.VAT, d.TotalAmount, d.ProductID, d.ExpiryDate, ISNULL(d.UnitName,N''), ISNULL(d.UnitQty,1), d.SaleBasePrice, ISNULL(d.UnitLevel,0) FROM dbo.Invoice_Product d JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.InvoiceID=@ID ORDER BY d.IPo_ID", cn)
                    cmd.Parameters.AddWithValue("@ID", invoiceId)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            ' Arguments are positional and follow the SELECT order. A NULL
                            ' SaleBasePrice is passed as Nothing, not 0.
                            LoadSavedSalesInvoiceLine(rd.GetString(0), Convert.ToString(rd(1)), rd.GetString(2), Convert.ToDecimal(rd(3)), Convert.ToDecimal(rd(4)), Convert.ToDecimal(rd(5)),
                                Convert.ToDecimal(rd(6)), Convert.ToDecimal(rd(7)), Convert.ToDecimal(rd(8)), Convert.ToDecimal(rd(9)), Convert.ToDecimal(rd(10)), Convert.ToDecimal(rd(11)), Convert.ToDecimal(rd(12)),
                                Convert.ToInt32(rd(13)), If(rd.IsDBNull(14), "", Convert.ToDateTime(rd(14)).ToString("MM/yyyy")), rd.GetString(15), Convert.ToDecimal(rd(16)),
                                If(rd.IsDBNull(17), CType(Nothing, Decimal?), Convert.ToDecimal(rd(17))), Convert.ToInt32(rd(18)))
                        End While
                    End Using
                End Using
            End Using
            ' Runs after the readers and the connection are closed, still inside the Try so that
            ' _loading stays set.
            ApplyCustomer("ID=@V", customerId)
            ' When a salesman id exists and ApplySalesman reports success, nothing more is needed.
            ' Otherwise the raw id (0 when there is none) stays in txtSM_ID, so the next save
            ' writes the same SalesmanID.
            If salesmanId > 0 AndAlso ApplySalesman("SM_ID=@V", salesmanId) Then
            Else
                txtSM_ID.Text = salesmanId.ToString()
            End If
            SetSelectedPaymentMethodCode(methodCode)
            ' Runs after the method is set so the paid and due boxes end up with the stored
            ' totals. Its own save-and-restore of the flag keeps _loading set.
            LoadInvoicePaymentState(invoiceId)
            ' The store is applied only when the combo has items. With no items, SelectedStore
            ' falls back to the loaded store fields.
            If cmbstore.Items.Count > 0 Then LoadCurrentInvoiceStore()
        Finally
            ' Forced to False, not restored, so LoadInvoice always leaves the screen out of
            ' loading mode.
            _loading = False
        End Try
        ' Only a completed invoice puts the commands into the saved state. A suspended one stays
        ' editable.
        SetCommandState(isSaved:=_loadedStatus = 1)
        ' Totals are recalculated from the loaded grid rows after _loading is cleared.
        RefreshInvoiceTotals()
        Return True
    End Function
#End Region

#Region "Commands"
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        ResetInvoice()
        txtProductCode.Focus()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveFromScreen(suspend:=False)
    End Sub

    ''' <summary>
    ''' This button is the suspend command; btnSave and btnUpdate both save without suspending.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        SaveFromScreen(suspend:=True)
    End Sub

    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        SaveFromScreen(suspend:=False)
    End Sub

    ''' <summary>
    ''' Saves what the screen shows. A delivery sale is kept suspended until it is delivered,
    ''' unless this screen was opened to finalize it; an invoice opened from the suspended list
    ''' goes back there. Only a completed sale passes the licence check.
    ''' </summary>
    Private Sub SaveFromScreen(suspend As Boolean)
        Dim code = SelectedPaymentMethodCode()
        ' An empty string means no problem was found. The suspend policy below is read only when
        ' the basic checks pass.
        Dim problem = ValidateForSave(code)
        If problem = "" AndAlso suspend Then
            Dim mode = SalesSuspendPolicy.GetSalesSuspendMode(cs)
            ' DeliveryOnly allows suspension only for code 2, and AllExceptCredit forbids it only
            ' for code 4. For example, a code 4 suspension under DeliveryOnly matches the first
            ' clause and gets the delivery-only message.
            If (mode = SalesSuspendMode.DeliveryOnly AndAlso code <> 2) OrElse (mode = SalesSuspendMode.AllExceptCredit AndAlso code = 4) Then
                problem = If(mode = SalesSuspendMode.DeliveryOnly, "التعليق مسموح لفواتير التوصيل فقط.", "فواتير الآجل لا تُعلّق.")
            End If
        End If
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' With suspend False and no return to the suspended list, code 1 finalizes. Code 2
        ' finalizes only when FinalizeDeliverySuspendedOnSave is set; otherwise it is saved
        ' suspended with the delivery flag.
        Dim finalize = Not suspend AndAlso Not ReturnEditedInvoiceToSuspended AndAlso (code <> 2 OrElse FinalizeDeliverySuspendedOnSave)
        ' Any dialog runs before the confirmation prompt and the licence check. Nothing means it
        ' was cancelled, and nothing is saved.
        Dim parts = BuildPaymentParts(code, interactive:=True)
        If parts Is Nothing Then Return
        ' The prompt appears only when finalizing an invoice that already has an id. It is given
        ' the paid amount and the remainder, net minus paid.
        If finalize AndAlso PromptForSuspendedPaymentChangeOnSave AndAlso Val(txtID.Text) > 0 Then
            Using dialog As New frmSuspendedPaymentSaveDialog(code, PaymentMethodNames(code), PaidAmount(parts), NetTotal() - PaidAmount(parts), parts, CInt(Val(txtSM_ID.Text)), chkPrintAfterSave.Checked)
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                ' Parts from the dialog replace the built ones only when the dialog returns at
                ' least one.
                If dialog.SelectedPaymentParts IsNot Nothing AndAlso dialog.SelectedPaymentParts.Count > 0 Then parts = dialog.SelectedPaymentParts
                ' The salesman fields are overwritten only when the dialog names a delivery
                ' salesman.
                If dialog.SelectedDeliverySalesmanId <> 0 Then
                    txtSM_ID.Text = dialog.SelectedDeliverySalesmanId.ToString()
                    txtSalesmanID.Text = dialog.SelectedDeliverySalesmanCode
                    txtSalesman.Text = dialog.SelectedDeliverySalesmanName
                End If
                chkPrintAfterSave.Checked = dialog.PrintReceiptAfterSave
            End Using
        End If
        ' Only a finalizing save goes through the licence check; suspending skips it.
        If finalize AndAlso Not LicenseService.EnsureCanSellInvoice(CInt(Val(txtID.Text))) Then Return
        ' Read before the Try, so a failed new invoice is recorded with id 0 and an existing one
        ' with its own id.
        Dim invoiceId = CInt(Val(txtID.Text))
        Try
            Cursor = Cursors.WaitCursor
            ' The delivery flag is set only for a code 2 invoice that is not being finalized.
            invoiceId = PersistInvoice(finalize, deliverySuspended:=Not finalize AndAlso code = 2, parts:=parts, paymentMethodCode:=code, actor:=CurrentUserId())
        Catch ex As Exception
            ' The screen is left as it was after a failure, so the user can correct it and save
            ' again.
            InvoiceTracking.RecordInvoiceFailure(cs, invoiceId, CurrentUserId(), If(finalize, "رفض حفظ فاتورة", "رفض تعليق فاتورة"), _editRevision, ex.Message)
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            Cursor = Cursors.Default
        End Try
        ' Called only on success, after Finally has restored the cursor.
        AfterSave(finalize, chkPrintAfterSave.Checked)
    End Sub

    Private Function ValidateForSave(code As Integer) As String
        ' The checks run in order and the first failure wins. An empty string lets the save go on.
        If DataGridView1.Rows.Count = 0 Then Return "أضف صنفًا واحدًا على الأقل."
        If Val(txtCID.Text) <= 0 Then Return "اختر العميل."
        If Not SelectedStore().Item1.HasValue Then Return "اختر المخزن."
        ' A completed invoice whose stored parts include foreign currency is refused unless a
        ' currency plan has been built since it was loaded.
        If _loadedStatus = 1 AndAlso _currencyPlan Is Nothing AndAlso _paymentParts IsNot Nothing AndAlso _paymentParts.Any(Function(p) p.PaymentMethodCode = CurrencySaleHelper.PaymentMethodForeignCurrency) Then Return "فاتورة العملة الأجنبية لا تُعدّل."
        If CashCustomerHelper.IsPaymentMethodNotAllowedForCashCustomer(code) AndAlso CashCustomerHelper.IsCashCustomerCode(txtCustomerID.Text) Then Return CashCustomerHelper.CashCustomerPaymentBlockedMessage()
        ' The claim check's result becomes this method's result, so any text it returns stops the
        ' save.
        Return WhatsAppOrderClaimHelper.CheckClaimBeforeSave(cs, PendingWhatsAppOrderId)
    End Function

    ''' <summary>
    ''' After a save: a completed sale prints and sends its WhatsApp message as configured, the
    ''' suspended list that opened it is refreshed, and the screen is closed when another screen
    ''' opened it or cleared for the next sale.
    ''' </summary>
    Private Sub AfterSave(finalized As Boolean, print As Boolean)
        ' Read first because ResetInvoice at the end clears the box, and both the print and the
        ' order updates need the number.
        Dim invoiceNo = txtInvoiceNo.Text
        If finalized Then
            ' Printing on save never previews, and copies 0 takes the configured POS copy count.
            If print Then ExecuteConfiguredSalesPrintForInvoice(invoiceNo, txtCustomerName.Text, txtSalesman.Text, False, False, 0)
            SendSaleWhatsApp(ask:=True)
        End If
        ' A pending WhatsApp order is marked delivered for a completed sale and out for delivery
        ' for a suspended one. Its claim is cleared either way.
        If PendingWhatsAppOrderId > 0 Then
            If finalized Then
                WhatsAppOrderInbox.MarkDelivered(cs, PendingWhatsAppOrderId, invoiceNo, txtCustomerID.Text, CurrentUserId())
            Else
                WhatsAppOrderInbox.MarkOutForDelivery(cs, PendingWhatsAppOrderId, invoiceNo, txtCustomerID.Text, CurrentUserId())
            End If
            WhatsAppOrderClaimHelper.ClearClaim(cs, PendingWhatsAppOrderId)
        End If
        ' The null-conditional call does nothing when there is no source form or it is another
        ' type.
        TryCast(SuspendedSourceForm, frmSuspendedSalesInvoices)?.RefreshSuspendedInvoicesList()
        ' A screen opened from the suspended list, or opened to finalize or return an invoice,
        ' closes. Otherwise it is cleared for the next sale.
        If SuspendedSourceForm IsNot Nothing OrElse FinalizeDeliverySuspendedOnSave OrElse ReturnEditedInvoiceToSuspended Then
            Close()
        Else
            ResetInvoice()
            txtProductCode.Focus()
        End If
    End Sub

    ''' <summary>
    ''' WhatsApp "after sale" mode: 0 never, 1 ask, 2 always. Customers without a mobile number,
    ''' and the cash customer, are skipped.
    ''' </summary>
    Private Sub SendSaleWhatsApp(ask As Boolean)
        ' Skipped without a message. Button3 warns about a missing number itself before calling
        ' this.
        If txtContactNo.Text.Trim() = "" OrElse CashCustomerHelper.IsCashCustomerCode(txtCustomerID.Text) Then Return
        ' ask False forces mode 2, which is how the manual resend sends without a question.
        Dim mode = If(ask, WhatsAppHelper.LoadWhatsAppSettingsFromIni().AfterSaleMode, 2)
        If mode = 0 Then Return
        ' Mode 1 asks first; any other non-zero mode sends straight away.
        If mode = 1 AndAlso MessageBox.Show("إرسال الفاتورة للعميل على واتساب؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' With a customer row id, the code is re-read from the database; otherwise the code text
        ' on screen is used.
        Dim customerCode = If(Val(txtCID.Text) > 0, CustomerCodeOf(CInt(Val(txtCID.Text))), txtCustomerID.Text)
        WhatsAppHelper.SendSaleWhatsAppAfterSave(customerCode, txtInvoiceNo.Text, NetTotal(), PosShiftHelper.GetUserDisplayName(cs, CurrentUserId()))
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Only an invoice that has been saved and has an id can be resent.
        If Val(txtID.Text) <= 0 Then Return
        If txtContactNo.Text.Trim() = "" Then
            MessageBox.Show("العميل ليس له رقم موبايل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        SendSaleWhatsApp(ask:=False)
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' The print button always previews first, and copies 0 takes the configured count.
        If Val(txtID.Text) > 0 Then ExecuteConfiguredSalesPrintForInvoice(txtInvoiceNo.Text, txtCustomerName.Text, txtSalesman.Text, False, True, 0)
    End Sub

    ''' <summary>Deletes the pending invoice shown; its reserved stock goes back.</summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim invoiceId = CInt(Val(txtID.Text))
        ' An unsaved screen or a refused delete permission stops here without a message from this
        ' method.
        If invoiceId <= 0 OrElse Not SalesSuspendPolicy.EnsureCanDeleteSuspendedSale(cs) Then Return
        ' The default button is No, so pressing Enter does not delete.
        If MessageBox.Show("حذف الفاتورة رقم " & txtInvoiceNo.Text & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        ' The warehouse lock is checked before any connection is opened.
        If Not WarehouseLockHelper.EnsureSalesInvoiceWarehouseUnlocked(Me, invoiceId, Nothing) Then Return
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The revision goes with the delete, so it is checked against the loaded version.
                InvoiceLifecycle.DeletePendingInvoice(cn, invoiceId, CurrentUserId(), _editRevision)
            End Using
        Catch ex As Exception
            InvoiceTracking.RecordInvoiceFailure(cs, invoiceId, CurrentUserId(), "رفض حذف معلقة", _editRevision, ex.Message)
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        TryCast(SuspendedSourceForm, frmSuspendedSalesInvoices)?.RefreshSuspendedInvoicesList()
        ' Closes when opened from the suspended list; otherwise the screen is cleared.
        If SuspendedSourceForm IsNot Nothing Then Close() Else ResetInvoice()
    End Sub
#End Region

#Region "Payment"
    Private Function NetTotal() As Decimal
        ' Val reads only a leading number, so text that does not start with a digit gives 0.
        Return CDec(Val(txtNetTotal.Text))
    End Function

    Private Shared Function PaidAmount(parts As IEnumerable(Of InvoicePaymentPartInfo)) As Decimal
        ' Parts with codes 4 and 5 count as unpaid. For example, parts of 300 (code 1) and 200
        ' (code 4) give 300, and an empty list gives 0.
        Return parts.Where(Function(p) p.PaymentMethodCode <> 4 AndAlso p.PaymentMethodCode <> 5).Sum(Function(p) p.Amount)
    End Function

    ''' <summary>
    ''' The payment parts for the selected method: the whole net in one part, a down payment in
    ''' cash for credit and contract sales, or the parts of the mixed and foreign-currency dialogs.
    ''' Returns Nothing when a dialog is cancelled.
    ''' </summary>
    Friend Function BuildPaymentParts(code As Integer, interactive As Boolean) As List(Of InvoicePaymentPartInfo)
        ' Totals are recalculated first so the net matches the grid.
        RefreshInvoiceTotals()
        Dim net = NetTotal()
        Dim parts As New List(Of InvoicePaymentPartInfo)()
        Select Case code
            Case 8, CurrencySaleHelper.PaymentMethodForeignCurrency
                ' The dialog runs when no parts are stored, or for a foreign-currency sale in
                ' interactive mode when no plan has been built yet.
                If _paymentParts Is Nothing OrElse _paymentParts.Count = 0 OrElse (code = CurrencySaleHelper.PaymentMethodForeignCurrency AndAlso _currencyPlan Is Nothing AndAlso interactive) Then
                    ' In non-interactive mode this returns the empty list without showing a
                    ' dialog. In interactive mode a cancelled dialog returns Nothing.
                    If Not interactive OrElse Not RunPaymentDialog(code, net) Then Return If(interactive, Nothing, parts)
                End If
                ' Each stored part goes through Clone into a new list, and that new list is what
                ' is returned.
                parts = _paymentParts.Select(Function(p) p.Clone()).ToList()
            Case 4, 5
                ' The typed payment becomes one cash part capped at the net. Net 500 with 700
                ' typed gives a cash part of 500, while 0 or less adds no part and the whole net
                ' stays due.
                Dim downPayment = CDec(Val(txtTotalPayment.Text))
                If downPayment > 0D Then parts.Add(New InvoicePaymentPartInfo() With {.PaymentMethodCode = 1, .Amount = Math.Min(net, downPayment)})
            Case Else
                ' Every other code pays the whole net in one part.
                Dim part As New InvoicePaymentPartInfo() With {.PaymentMethodCode = code, .Amount = net}
                ' The details form opens only in interactive mode: for code 3 when the visa prompt
                ' is enabled, and for codes 6 and 7 when the wallet prompt is enabled. It lists
                ' bank accounts for code 3 and e-wallets otherwise.
                If interactive AndAlso ((code = 3 AndAlso AppRuntimeSettings.IsVisaPaymentDetailsPromptEnabled()) OrElse ((code = 6 OrElse code = 7) AndAlso AppRuntimeSettings.IsWalletPaymentDetailsPromptEnabled())) Then
                    Using details As New frmInvoicePaymentDetails("بيانات " & PaymentMethodNames(code), PaymentMethodNames(code) & " - " & net.ToString("0.00"), "الحساب", "رقم العملية",
                                                                  FinanceAccountHelper.GetFinanceAccountsForCombo(cs, If(code = 3, FinanceAccountType.Bank, FinanceAccountType.EWallet)))
                        details.AmountText = net.ToString("0.00")
                        ' Visa starts with the default bank selected.
                        If code = 3 Then details.SelectedAccountId = AppRuntimeSettings.GetDefaultBankId()
                        ' Cancelling returns Nothing, which makes SaveFromScreen abandon the save.
                        If details.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
                        part.FinanceAccountID = details.SelectedAccountId
                        part.FinanceAccountType = details.SelectedAccountType
                        part.FinanceAccountName = details.SelectedAccountName
                        part.PaymentReference = details.PaymentReference
                        part.PaymentNotes = details.PaymentNotes
                    End Using
                End If
                parts.Add(part)
        End Select
        ' Defaults are applied to every part, including those from dialogs. Parts that already
        ' name an account keep it.
        For Each part In parts
            ApplyDefaultFinanceAccount(part)
        Next
        Return parts
    End Function

    ''' <summary>
    ''' Cash and home-delivery cash go to this device's POS point, visa to the default bank and
    ''' InstaPay or wallet to the preferred e-wallet. A part that names its account keeps it.
    ''' </summary>
    Private Sub ApplyDefaultFinanceAccount(part As InvoicePaymentPartInfo)
        ' Any part that already has an account is left alone.
        If part.FinanceAccountID > 0 Then Return
        Dim accountId As Integer, accountType As Integer
        Select Case part.PaymentMethodCode
            Case 1, 2
                accountId = CurrentPosPointId() : accountType = FinanceAccountType.PosPoint
            Case 3
                accountId = AppRuntimeSettings.GetDefaultBankId() : accountType = FinanceAccountType.Bank
            Case 6, 7
                Dim wallet = FinanceAccountHelper.GetPreferredEWalletAccountForPayment(cs, part.PaymentMethodCode)
                ' When no wallet is found, the id stays 0 and the method returns below without
                ' changes.
                If wallet IsNot Nothing Then accountId = wallet.AccountID : accountType = wallet.AccountType
        End Select
        ' Codes with no rule here (such as 4, 5 and 8) end with id 0. Such parts stay without an
        ' account, so ApplyFinancePayments skips them and WritePayments stores NULL.
        If accountId <= 0 Then Return
        part.FinanceAccountID = accountId
        part.FinanceAccountType = accountType
        part.FinanceAccountName = FinanceAccountHelper.GetFinanceAccountName(cs, accountId)
    End Sub

    ''' <summary>
    ''' Mixed payment splits the net over cash, visa, InstaPay and wallet (the rest is credit for a
    ''' named customer). Foreign-currency payment reprices the lines by the currency's markup and
    ''' takes the tendered currencies into this POS point's currency drawers.
    ''' </summary>
    Private Function RunPaymentDialog(code As Integer, net As Decimal) As Boolean
        If code = 8 Then
            ' The second argument says whether the customer is a named one, so the dialog can
            ' leave the remainder as credit.
            Using dialog As New frmDirectMixedPaymentDialog(net, Not CashCustomerHelper.IsCashCustomerCode(txtCustomerID.Text))
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return False
                ' Zero amounts are dropped, and each key becomes the part's method code.
                _paymentParts = dialog.SelectedParts.Where(Function(p) p.Value > 0D).Select(Function(p) New InvoicePaymentPartInfo() With {.PaymentMethodCode = p.Key, .Amount = p.Value}).ToList()
            End Using
        Else
            Dim currencies = CurrencyHelper.LoadCurrencies(cs, activeOnly:=True)
            ' With no active currency the method returns False, so BuildPaymentParts returns
            ' Nothing and the save stops.
            If currencies.Count = 0 Then
                MessageBox.Show("لا توجد عملات أجنبية مفعلة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
            ' Product ids come from the grid's colPID cells, and the excluded set is then used for
            ' every price.
            Dim excluded = CurrencySaleHelper.LoadNoForeignMarkupProducts(cs, DataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(Val(r.Cells("colPID").Value))))
            ' The dialog gets a callback that works out the repriced net for any markup without
            ' changing the grid, because apply is False.
            Using dialog As New frmCurrencyPayment(currencies, CurrencyHelper.LoadCurrencySettings(cs), Function(ci) RepricedNet(ci.MarkupPercent, excluded, False))
                If dialog.ShowDialog(Me) <> DialogResult.OK OrElse dialog.Plan Is Nothing Then Return False
                ' Drawers are assigned before any price is written. If that fails, the grid and
                ' the stored parts stay as they were.
                Dim problem = CurrencySaleHelper.AssignCurrencyDrawers(cs, CurrentPosPointId(), dialog.Plan)
                If problem <> "" Then
                    MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
                ' Only after the plan is accepted are the repriced prices written into the rows.
                RepricedNet(dialog.Plan.MarkupPercent, excluded, True)
                _currencyPlan = dialog.Plan
                _paymentParts = CurrencySaleHelper.BuildCurrencyPaymentParts(dialog.Plan)
            End Using
        End If
        ' Totals are recalculated after repricing so NetTotal matches the new prices.
        RefreshInvoiceTotals()
        Return True
    End Function

    ''' <summary>The net with every line priced up by the currency markup; apply writes the prices.</summary>
    Private Function RepricedNet(markupPercent As Decimal, excluded As HashSet(Of Integer), apply As Boolean) As Decimal
        ' The line math follows this pattern. A 100 line price with quantity 3 gives 300, a 10%
        ' discount takes 30, and 14% VAT on 270 adds 37.80, so the line adds 307.80 to the total.
        Dim grand = 0D
        For Each row As DataGridViewRow In DataGridView1.Rows
            ' Products in the excluded set are flagged, so ForeignLinePrice can price them
            ' differently from the rest.
            Dim price = CurrencySaleHelper.ForeignLinePrice(CDec(Val(row.Cells("colPrice").Value)), markupPercent, excluded.Contains(CInt(Val(row.Cells("colPID").Value))))
            Dim amount = Math.Round(price * CDec(Val(row.Cells("colQty").Value)), 2)
            Dim discount = Math.Round(amount * CDec(Val(row.Cells("colDiscountPer").Value)) / 100D, 2)
            grand += amount - discount + Math.Round((amount - discount) * CDec(Val(row.Cells("colVATPer").Value)) / 100D, 2)
            If apply Then
                ' Only when apply is True are the row's price cell and its line totals rewritten.
                row.Cells("colPrice").Value = price
                RecalculateLine(row)
            End If
        Next
        Dim discountPer = CDec(Val(txtInvoiceDiscountPer.Text))
        ' A positive invoice percentage wins over the typed discount amount. Extra charges are
        ' added last, then the result is rounded: a total of 1000 at 5% plus 20 extra gives 970.
        Return Math.Round(grand - If(discountPer > 0D, Math.Round(grand * discountPer / 100D, 2), CDec(Val(txtInvoiceDiscountAmount.Text))) + CDec(Val(txtExtraCharges.Text)), 2)
    End Function
#End Region

#Region "Persisting"
    Private Function SelectedStore() As Tuple(Of Integer?, String)
        ' A selection in the combo wins. Without one, the loaded store is used, which may be
        ' Nothing and then fails ValidateForSave.
        If cmbstore.SelectedIndex >= 0 Then Return Tuple.Create(WarehouseHelper.GetSelectedWarehouseId(cmbstore), WarehouseHelper.GetSelectedWarehouseName(cmbstore))
        Return Tuple.Create(_loadedStoreId, _loadedStoreName)
    End Function

    Private Function CustomerCodeOf(customerId As Integer) As String
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT RTRIM(ISNULL(CustomerID,N'')) FROM dbo.Customer WHERE ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", customerId)
                ' With no matching row, ExecuteScalar returns Nothing, which Convert.ToString
                ' turns into an empty string.
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Writes the invoice on the screen. finalize = True completes the sale (status 1); otherwise
    ''' it is saved suspended (status 0) with its stock reserved, marked as a delivery invoice when
    ''' deliverySuspended. An edited invoice must still have the revision it was loaded with.
    ''' Returns the invoice id. This is the step behind the licence check. A completed sale is
    ''' handed to the branch sync for the head office.
    ''' </summary>
    Friend Function PersistInvoice(finalize As Boolean, deliverySuspended As Boolean, parts As List(Of InvoicePaymentPartInfo), paymentMethodCode As Integer, actor As String) As Integer
        ' Schema checks run before the transaction is opened.
        ProductUnitHelper.EnsureProductUnitSchema()
        ' The sales ledger row carries Manual_Inv, which only the finance screens add otherwise.
        If Not _ledgerSchemaReady Then _ledgerSchemaReady = FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(cs)
        ' Totals are recalculated so the net written below matches the grid.
        RefreshInvoiceTotals()
        Dim invoiceId = CInt(Val(txtID.Text))
        Dim isNew = invoiceId <= 0
        Dim store = SelectedStore()
        Dim net = NetTotal()
        ' The paid amount is capped at the net: net 450 with a 500 cash part stores 450 paid and a
        ' balance of 0. The payment rows still keep each part's own amount.
        Dim paid = Math.Min(net, PaidAmount(parts))
        ' The first part with an account fills the header's account fields. With no such part they
        ' are NULL and empty.
        Dim mainPart = parts.FirstOrDefault(Function(p) p.FinanceAccountID > 0)
        Dim employeeId = PosShiftHelper.GetUserEmployeeId(cs, actor)
        ' The customer code and employee id are read before the transaction, on separate
        ' connections.
        Dim customerCode = CustomerCodeOf(CInt(Val(txtCID.Text)))
        Dim shiftId As Integer? = Nothing
        ' A shift is taken only when finalizing or creating. Re-saving a suspended invoice without
        ' finalizing passes Nothing, and the UPDATE keeps the stored ShiftID through ISNULL.
        If finalize OrElse isNew Then
            Dim posPoint = CurrentPosPointId()
            ' A missing store is passed as DBNull, and a POS point id of 0 as Nothing.
            shiftId = PosShiftHelper.GetOrCreateOpenShiftId(cs, actor, If(store.Item1.HasValue, CObj(store.Item1.Value), DBNull.Value), store.Item2,
                                                           If(posPoint > 0, CObj(posPoint), Nothing), FinanceAccountHelper.GetFinanceAccountName(cs, posPoint))
        End If
        Dim action As String

        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Every write below shares this transaction. If an exception leaves before Commit,
            ' disposing it rolls everything back.
            Using tr = cn.BeginTransaction()
                Dim before As String = ""
                Dim wasCompleted As Boolean
                If isNew Then
                    ' A transaction-owned application lock with a 10 second timeout serializes
                    ' number allocation, and a negative result throws. MAX+1 is then read under
                    ' UPDLOCK and HOLDLOCK: with highest id 120, the new invoice gets 121. Both
                    ' locks last until commit or rollback.
                    Using cmd As New SqlCommand("DECLARE @lock int;
EXEC @lock=sys.sp_getapplock @Resource=N'SalesInvoice.Number',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=10000;
IF @lock<0 THROW 50001,N'تعذر حجز رقم الفاتورة. حاول مرة أخرى.',1;
SELECT ISNULL(MAX(Inv_ID),0)+1 FROM dbo.InvoiceInfo WITH(UPDLOCK,HOLDLOCK);", cn, tr)
                        invoiceId = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using
                    ' The invoice number is the new id as text.
                    txtInvoiceNo.Text = invoiceId.ToString()
                    action = If(finalize, "حفظ فاتورة جديدة", "تعليق فاتورة جديدة")
                Else
                    ' The revision check runs inside the transaction and before anything is read
                    ' or written for the existing invoice.
                    InvoiceLifecycle.RequireInvoiceRevision(cn, tr, invoiceId, _editRevision)
                    ' The snapshot from before the change is kept for the lifecycle audit written
                    ' at the end.
                    before = InvoiceTracking.ReadInvoiceSnapshot(cn, tr, invoiceId)
                    Using cmd As New SqlCommand("SELECT ISNULL(InvoiceStatus,1), (SELECT COUNT(*) FROM dbo.SalesReturn WHERE SalesID=@ID) FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", invoiceId)
                        Using rd = cmd.ExecuteReader()
                            rd.Read()
                            ' Status 2 is treated as deleted and stops the save.
                            If Convert.ToInt32(rd(0)) = 2 Then Throw New InvalidOperationException("الفاتورة محذوفة.")
                            wasCompleted = Convert.ToInt32(rd(0)) = 1
                            ' A completed invoice can neither go back to suspended nor be edited
                            ' once it has a sales return.
                            If wasCompleted AndAlso Not finalize Then Throw New InvalidOperationException("الفاتورة مكتملة؛ لا يمكن تعليقها.")
                            If wasCompleted AndAlso Convert.ToInt32(rd(1)) > 0 Then Throw New InvalidOperationException("لا يمكن تعديل فاتورة مرتبطة بمرتجع مبيعات.")
                        End Using
                    End Using
                    action = If(wasCompleted, "تعديل فاتورة مكتملة", If(finalize, "إنهاء فاتورة معلقة", "تعديل فاتورة معلقة"))
                End If

                ' Payments of a completed invoice are taken off their accounts while the old
                ' payment rows still exist. WritePayments then replaces them, and
                ' ApplyFinancePayments adds the new parts. Suspended invoices need no reversal
                ' because their parts were never applied.
                If wasCompleted Then ReverseFinancePayments(cn, tr, invoiceId)
                ' The INSERT sets the finalize time and employee only for status 1. The UPDATE
                ' keeps the first finalize values through ISNULL and sets them to NULL for status
                ' 0. CreatedAt, device and creator are written only on insert.
                Using cmd As New SqlCommand(If(isNew,
"INSERT dbo.InvoiceInfo(Inv_ID,InvoiceNo,InvoiceDate,CustomerID,GrandTotal,TotalPaid,Balance,Remarks,SalesmanID,InvoiceDiscountPer,InvoiceDiscountAmount,ExtraCharges,StoreID,StoreName,InvoiceStatus,IsDeliverySuspended,PaymentMethodCode,FinanceAccountID,FinanceAccountName,InvoiceNotes,SalesReturnStatus,ShiftID,DeviceName,EmployeeSerial,EmployeeID,CreatedAt,FinalizedAt,FinalizedByEmployeeSerial,FinalizedByEmployeeID)
VALUES(@ID,@No,@Date,@Customer,@Net,@Paid,@Balance,@Remarks,@Salesman,@DiscountPer,@Discount,@Extra,@StoreID,@StoreName,@Status,@Delivery,@Method,@Account,@AccountName,@Notes,0,@Shift,@Device,@Serial,@Employee,GETDATE(),
 CASE WHEN @Status=1 THEN GETDATE() END,CASE WHEN @Status=1 THEN @Serial END,CASE WHEN @Status=1 THEN @Employee END);",
"UPDATE dbo.InvoiceInfo SET InvoiceDate=@Date,CustomerID=@Customer,GrandTotal=@Net,TotalPaid=@Paid,Balance=@Balance,Remarks=@Remarks,SalesmanID=@Salesman,
 InvoiceDiscountPer=@DiscountPer,InvoiceDiscountAmount=@Discount,ExtraCharges=@Extra,StoreID=@StoreID,StoreName=@StoreName,InvoiceStatus=@Status,IsDeliverySuspended=@Delivery,
 PaymentMethodCode=@Method,FinanceAccountID=@Account,FinanceAccountName=@AccountName,InvoiceNotes=@Notes,ShiftID=ISNULL(@Shift,ShiftID),
 FinalizedAt=CASE WHEN @Status=1 THEN ISNULL(FinalizedAt,GETDATE()) END,FinalizedByEmployeeSerial=CASE WHEN @Status=1 THEN ISNULL(FinalizedByEmployeeSerial,@Serial) END,
 FinalizedByEmployeeID=CASE WHEN @Status=1 THEN ISNULL(FinalizedByEmployeeID,@Employee) END WHERE Inv_ID=@ID;"), cn, tr)
                    cmd.Parameters.AddWithValue("@ID", invoiceId)
                    cmd.Parameters.AddWithValue("@No", txtInvoiceNo.Text.Trim())
                    cmd.Parameters.AddWithValue("@Date", dtpInvoiceDate.Value)
                    cmd.Parameters.AddWithValue("@Customer", CInt(Val(txtCID.Text)))
                    cmd.Parameters.AddWithValue("@Net", net)
                    cmd.Parameters.AddWithValue("@Paid", paid)
                    cmd.Parameters.AddWithValue("@Balance", net - paid)
                    cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
                    cmd.Parameters.AddWithValue("@Salesman", CInt(Val(txtSM_ID.Text)))
                    cmd.Parameters.AddWithValue("@DiscountPer", CDec(Val(txtInvoiceDiscountPer.Text)))
                    cmd.Parameters.AddWithValue("@Discount", CDec(Val(txtInvoiceDiscountAmount.Text)))
                    cmd.Parameters.AddWithValue("@Extra", CDec(Val(txtExtraCharges.Text)))
                    ' The nullable store id falls back to DBNull when it has no value.
                    cmd.Parameters.Add("@StoreID", SqlDbType.Int).Value = If(store.Item1, CObj(DBNull.Value))
                    cmd.Parameters.AddWithValue("@StoreName", store.Item2)
                    cmd.Parameters.AddWithValue("@Status", If(finalize, 1, 0))
                    cmd.Parameters.AddWithValue("@Delivery", deliverySuspended)
                    cmd.Parameters.AddWithValue("@Method", paymentMethodCode)
                    cmd.Parameters.Add("@Account", SqlDbType.Int).Value = If(mainPart Is Nothing, CObj(DBNull.Value), mainPart.FinanceAccountID)
                    cmd.Parameters.AddWithValue("@AccountName", If(mainPart Is Nothing, "", mainPart.FinanceAccountName))
                    cmd.Parameters.AddWithValue("@Notes", TxtNotes.Text.Trim())
                    cmd.Parameters.Add("@Shift", SqlDbType.Int).Value = If(shiftId, CObj(DBNull.Value))
                    cmd.Parameters.AddWithValue("@Device", PosShiftHelper.GetCurrentTerminalName())
                    ' Appending an empty string turns a Nothing label text into "" before Trim.
                    cmd.Parameters.AddWithValue("@Serial", (lblUser1.Text & "").Trim())
                    cmd.Parameters.Add("@Employee", SqlDbType.Int).Value = If(employeeId, DBNull.Value)
                    cmd.ExecuteNonQuery()
                End Using

                ' Lines and payments are fully replaced, and the sales synchronization runs after
                ' both are in place within the same transaction.
                WriteLines(cn, tr, invoiceId)
                WritePayments(cn, tr, invoiceId, parts)
                InvoiceLifecycle.SynchronizeInvoiceSales(cn, tr, invoiceId, True, actor)
                If finalize Then
                    ' The customer ledger, the account balances, the commission and any currency
                    ' posting are written only when finalizing.
                    InvoiceTracking.SaveInvoiceLedger(cn, tr, dtpInvoiceDate.Value, txtCustomerName.Text.Trim(), txtInvoiceNo.Text.Trim(), net, paid, customerCode, "")
                    ApplyFinancePayments(cn, tr, parts)
                    WriteSalesmanCommission(cn, tr, invoiceId, net)
                    If _currencyPlan IsNot Nothing Then CurrencySaleHelper.PostCurrencySale(cn, tr, _currencyPlan, invoiceId, shiftId)
                End If
                ' The audit is written last, with the action text and the snapshot from before the
                ' change.
                InvoiceTracking.WriteInvoiceLifecycleAudit(cn, tr, invoiceId, action, actor, before)
                tr.Commit()
            End Using
        End Using
        ' After commit the screen takes the final id and status. The new revision is read on a
        ' fresh connection so the next save does not conflict with this one.
        txtID.Text = invoiceId.ToString()
        _loadedStatus = If(finalize, 1, 0)
        CaptureInvoiceEditRevision(invoiceId)
        ' Only completed sales are queued for the branch sync, and only after commit.
        If finalize Then BranchOperationalSyncHelper.TryQueueBranchDocument(cs, BranchOperationalSyncHelper.BranchDocumentKind.Sale, invoiceId)
        Return invoiceId
    End Function

    ''' <summary>
    ''' Replaces the lines. Qty and BaseQty hold the small units that move stock; UnitQty is the
    ''' factor of the sold unit, so Qty / UnitQty is the quantity on the screen.
    ''' </summary>
    Private Sub WriteLines(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer)
        ' The commands are created without a connection and collected in the batch, which runs
        ' them on this connection and transaction in order: the delete first, then one insert per
        ' grid row.
        Dim batch As New SqlWriteBatch(cn, tr)
        Dim delete As New SqlCommand("DELETE dbo.Invoice_Product WHERE InvoiceID=@ID")
        delete.Parameters.AddWithValue("@ID", invoiceId)
        batch.Add(delete)
        For Each row As DataGridViewRow In DataGridView1.Rows
            Dim unitQty = CDec(Val(row.Cells("colUnitQty").Value))
            ' A missing or non-positive unit factor counts as 1.
            If unitQty <= 0D Then unitQty = 1D
            ' The base quantity is the screen quantity times the unit factor, rounded to 4 places:
            ' 2 boxes of 12 become 24. Both Qty and BaseQty receive this value through @Qty.
            Dim baseQty = Math.Round(CDec(Val(row.Cells("colQty").Value)) * unitQty, 4)
            Dim expiryText = Convert.ToString(row.Cells("colExpiry").Value).Trim()
            Dim expiry As Date
            Dim cmd As New SqlCommand("INSERT dbo.Invoice_Product(InvoiceID,ProductID,CostPrice,SellingPrice,Margin,Qty,Amount,DiscountPer,Discount,VATPer,VAT,TotalAmount,Barcode,ExpiryDate,SaleBasePrice,UnitName,UnitQty,UnitLevel,BaseQty,UnitPricingVersion)
VALUES(@ID,@Product,@Cost,@Price,@Margin,@Qty,@Amount,@DiscountPer,@Discount,@VATPer,@VAT,@Total,@Barcode,@Expiry,@BasePrice,@Unit,@UnitQty,@Level,@Qty,@Version)")
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Product", CInt(Val(row.Cells("colPID").Value)))
            cmd.Parameters.AddWithValue("@Cost", CDec(Val(row.Cells("colCost").Value)))
            cmd.Parameters.AddWithValue("@Price", CDec(Val(row.Cells("colPrice").Value)))
            cmd.Parameters.AddWithValue("@Margin", CDec(Val(row.Cells("colMargin").Value)))
            cmd.Parameters.AddWithValue("@Qty", baseQty)
            cmd.Parameters.AddWithValue("@Amount", CDec(Val(row.Cells("colAmount").Value)))
            cmd.Parameters.AddWithValue("@DiscountPer", CDec(Val(row.Cells("colDiscountPer").Value)))
            cmd.Parameters.AddWithValue("@Discount", CDec(Val(row.Cells("colDiscount").Value)))
            cmd.Parameters.AddWithValue("@VATPer", CDec(Val(row.Cells("colVATPer").Value)))
            cmd.Parameters.AddWithValue("@VAT", CDec(Val(row.Cells("colVAT").Value)))
            cmd.Parameters.AddWithValue("@Total", CDec(Val(row.Cells("colTotal").Value)))
            cmd.Parameters.AddWithValue("@Barcode", Convert.ToString(row.Cells("colBarcode").Value))
            ' Only text in MM/yyyy form parses, as the first day of that month. Blank or any other
            ' text stores NULL.
            cmd.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = If(Date.TryParseExact(expiryText, "MM/yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expiry), CObj(expiry), DBNull.Value)
            ' A blank base price cell stores NULL.
            cmd.Parameters.Add("@BasePrice", SqlDbType.Decimal).Value = If(row.Cells("colBasePrice").Value, DBNull.Value)
            cmd.Parameters.AddWithValue("@Unit", Convert.ToString(row.Cells("colUnit").Value))
            cmd.Parameters.AddWithValue("@UnitQty", unitQty)
            cmd.Parameters.AddWithValue("@Level", CInt(Val(row.Cells("colUnitLevel").Value)))
            cmd.Parameters.AddWithValue("@Version", ProductUnitHelper.UnitPricingVersionAligned)
            batch.Add(cmd)
        Next
        batch.Execute()
    End Sub

    Private Shared Sub WritePayments(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, parts As List(Of InvoicePaymentPartInfo))
        Dim batch As New SqlWriteBatch(cn, tr)
        Dim delete As New SqlCommand("DELETE dbo.Invoice_Payment WHERE InvoiceID=@ID")
        delete.Parameters.AddWithValue("@ID", invoiceId)
        batch.Add(delete)
        ' Parts with a zero amount produce no row; non-zero amounts, negative ones included, are
        ' written.
        For Each part In parts.Where(Function(p) p.Amount <> 0D)
            Dim cmd As New SqlCommand("INSERT dbo.Invoice_Payment(InvoiceID,PaymentDate,TotalPaid,PaymentMode,PaymentMethodCode,FinanceAccountID,FinanceAccountType,FinanceAccountName,PaymentReference,PaymentNotes,CurrencyCode,ForeignAmount,ExchangeRate)
VALUES(@ID,GETDATE(),@Amount,@Mode,@Code,@Account,@Type,@AccountName,@Reference,@Notes,@Currency,@Foreign,@Rate)")
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Amount", part.Amount)
            ' The code is clamped to the name array before indexing: 0 uses entry 1, and a code
            ' past the end uses the last entry.
            cmd.Parameters.AddWithValue("@Mode", PaymentMethodNames(Math.Max(1, Math.Min(PaymentMethodNames.Length - 1, part.PaymentMethodCode))))
            cmd.Parameters.AddWithValue("@Code", part.PaymentMethodCode)
            cmd.Parameters.Add("@Account", SqlDbType.Int).Value = If(part.FinanceAccountID > 0, CObj(part.FinanceAccountID), DBNull.Value)
            cmd.Parameters.Add("@Type", SqlDbType.Int).Value = If(part.FinanceAccountID > 0, CObj(part.FinanceAccountType), DBNull.Value)
            cmd.Parameters.AddWithValue("@AccountName", If(part.FinanceAccountName, ""))
            cmd.Parameters.AddWithValue("@Reference", If(part.PaymentReference, ""))
            cmd.Parameters.AddWithValue("@Notes", If(part.PaymentNotes, ""))
            ' The currency code, foreign amount and rate are stored only for parts that carry a
            ' currency code, and are NULL otherwise.
            cmd.Parameters.Add("@Currency", SqlDbType.NVarChar, 3).Value = If(String.IsNullOrEmpty(part.CurrencyCode), CObj(DBNull.Value), part.CurrencyCode)
            cmd.Parameters.Add("@Foreign", SqlDbType.Decimal).Value = If(String.IsNullOrEmpty(part.CurrencyCode), CObj(DBNull.Value), part.ForeignAmount)
            cmd.Parameters.Add("@Rate", SqlDbType.Decimal).Value = If(String.IsNullOrEmpty(part.CurrencyCode), CObj(DBNull.Value), part.ExchangeRate)
            batch.Add(cmd)
        Next
        batch.Execute()
    End Sub

    ''' <summary>
    ''' Paid parts raise the balance of their account. Currency parts are posted to their drawers
    ''' by CurrencySaleHelper instead.
    ''' </summary>
    Private Shared Sub ApplyFinancePayments(cn As SqlConnection, tr As SqlTransaction, parts As List(Of InvoicePaymentPartInfo))
        ' Only parts with an account, a non-zero amount and a method other than foreign currency
        ' change a balance.
        For Each part In parts.Where(Function(p) p.FinanceAccountID > 0 AndAlso p.Amount <> 0D AndAlso p.PaymentMethodCode <> CurrencySaleHelper.PaymentMethodForeignCurrency)
            ' A NULL balance counts as 0 before the amount is added.
            Using cmd As New SqlCommand("UPDATE dbo.FinanceAccount SET CurrentBalance=ISNULL(CurrentBalance,0)+@Amount WHERE AccountID=@ID", cn, tr)
                cmd.Parameters.AddWithValue("@Amount", part.Amount)
                cmd.Parameters.AddWithValue("@ID", part.FinanceAccountID)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>Takes the stored payments of a completed invoice back off their accounts before it is re-saved.</summary>
    Private Shared Sub ReverseFinancePayments(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer)
        ' Paid rows are summed per account and subtracted: rows of 100 and 50 on one account take
        ' 150 off it. Rows with no account or with method code 9 are left out. This reads the
        ' stored rows, so it must run before WritePayments deletes them.
        Using cmd As New SqlCommand("
;WITH paid AS (
 SELECT FinanceAccountID,SUM(TotalPaid) Amount FROM dbo.Invoice_Payment
 WHERE InvoiceID=@ID AND ISNULL(FinanceAccountID,0)>0 AND ISNULL(PaymentMethodCode,1)<>9 GROUP BY FinanceAccountID)
UPDATE a SET CurrentBalance=ISNULL(a.CurrentBalance,0)-p.Amount
FROM dbo.FinanceAccount a JOIN paid p ON p.FinanceAccountID=a.AccountID;", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>The salesman's fixed commission, else his percentage of the net.</summary>
    Private Sub WriteSalesmanCommission(cn As SqlConnection, tr As SqlTransaction, invoiceId As Integer, net As Decimal)
        ' Without a salesman, the percentage stays 0 and the fixed amount Nothing, so the
        ' calculation has only those values to work with.
        Dim salesmanId = CInt(Val(txtSM_ID.Text))
        Dim percentage = 0D, fixedAmount As Decimal? = Nothing
        If salesmanId > 0 Then
            ' The FixedCommission column is checked first, so a database without it reads NULL and
            ' falls back to the percentage.
            Using cmd As New SqlCommand("SELECT ISNULL(CommissionPer,0), " & If(TableHasColumn(cn, tr, "Salesman", "FixedCommission"), "FixedCommission", "NULL") & " FROM dbo.Salesman WHERE SM_ID=@ID", cn, tr)
                cmd.Parameters.AddWithValue("@ID", salesmanId)
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        percentage = Convert.ToDecimal(rd(0))
                        If Not rd.IsDBNull(1) Then fixedAmount = Convert.ToDecimal(rd(1))
                    End If
                End Using
            End Using
        End If
        Dim commission = Math.Round(SalesmanCommissionHelper.CalculateSalesmanCommission(net, percentage, fixedAmount), 2)
        ' The previous commission row is always deleted, and a new one is inserted only when the
        ' rounded commission is not zero, so a zero result removes any old row.
        Using cmd As New SqlCommand("DELETE dbo.Salesman_Commission WHERE InvoiceID=@ID;
IF @Commission<>0 INSERT dbo.Salesman_Commission(InvoiceID,CommissionPer,Commission) VALUES(@ID,@Per,@Commission);", cn, tr)
            cmd.Parameters.AddWithValue("@ID", invoiceId)
            cmd.Parameters.AddWithValue("@Per", percentage)
            cmd.Parameters.AddWithValue("@Commission", commission)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function TableHasColumn(cn As SqlConnection, tr As SqlTransaction, tableName As String, columnName As String) As Boolean
        Using cmd As New SqlCommand("SELECT COL_LENGTH(@T,@C)", cn, tr)
            cmd.Parameters.AddWithValue("@T", "dbo." & tableName)
            cmd.Parameters.AddWithValue("@C", columnName)
            ' COL_LENGTH returns NULL for a missing table or column, which reads here as False.
            Return cmd.ExecuteScalar() IsNot DBNull.Value
        End Using
    End Function
#End Region

#Region "Direct edits of suspended invoices"
    ''' <summary>
    ''' Loads a pending invoice into this (hidden) screen for a direct edit by another screen.
    ''' The edit is refused when the invoice changed since the caller read it.
    ''' </summary>
    Private Sub PrepareDirectEdit(invoiceId As Integer, expectedRevision As Long?, userName As String, userType As String, userSerial As String)
        ' The caller's user labels are set before loading, because PersistInvoice later reads
        ' lblUser1 for the serial.
        lblUser.Text = userName
        lblUserType.Text = userType
        lblUser1.Text = userSerial
        ' The invoice must exist and still be suspended; any other status stops the direct edit.
        If Not LoadInvoice(invoiceId) Then Throw New InvalidOperationException("الفاتورة غير موجودة.")
        If _loadedStatus <> 0 Then Throw New InvalidOperationException("الفاتورة لم تعد معلقة.")
        If expectedRevision.HasValue Then
            ' The stored revision (-1 when NULL) is compared with the caller's. The caller's value
            ' is then kept, so PersistInvoice checks it again inside the transaction.
            InvoiceLifecycle.CheckInvoiceRevision(If(_editRevision, -1L), expectedRevision)
            _editRevision = expectedRevision
        End If
    End Sub

    Private Function LineAt(lineRowIndex As Integer, productId As Integer) As DataGridViewRow
        ' Both the row index and the product id must match the grid. Otherwise a change made since
        ' the caller read the lines stops the edit.
        If lineRowIndex < 0 OrElse lineRowIndex >= DataGridView1.Rows.Count OrElse CInt(Val(DataGridView1.Rows(lineRowIndex).Cells("colPID").Value)) <> productId Then
            Throw New InvalidOperationException("أصناف الفاتورة تغيرت. أعد تحميل الفاتورة.")
        End If
        Return DataGridView1.Rows(lineRowIndex)
    End Function

    Private Sub SaveDirectEdit()
        Dim code = SelectedPaymentMethodCode()
        ' Stored parts are reused for mixed and foreign-currency methods. Any other case builds
        ' them without dialogs.
        Dim parts = If(_paymentParts IsNot Nothing AndAlso _paymentParts.Count > 0 AndAlso (code = 8 OrElse code = CurrencySaleHelper.PaymentMethodForeignCurrency), _paymentParts, BuildPaymentParts(code, interactive:=False))
        ' Saved as suspended, keeping the loaded delivery flag, with lblUser as the actor.
        PersistInvoice(False, _loadedDeliverySuspended, parts, code, lblUser.Text.Trim())
    End Sub

    Public Sub AddProductToSuspendedInvoiceDirectly(invoiceId As Integer, expectedRevision As Long?, owner As Form, userName As String, userType As String, userSerial As String)
        PrepareDirectEdit(invoiceId, expectedRevision, userName, userType, userSerial)
        ' The grid's total quantity is taken before the lookup. After the lookup closes, an
        ' unchanged total returns without saving.
        Dim before = DataGridView1.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colQty").Value)))
        Using lookup As New frmProductSalesLookup()
            lookup.TargetSalesForm = Me
            Dim store = SelectedStore()
            lookup.SetWarehouseFilterContext(store.Item1, store.Item2)
            lookup.ShowDialog(owner)
        End Using
        If DataGridView1.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colQty").Value))) = before Then Return
        SaveDirectEdit()
    End Sub

    Public Sub RemoveSuspendedInvoiceLineDirectly(invoiceId As Integer, expectedRevision As Long?, owner As Form, userName As String, userType As String, userSerial As String, lineRowIndex As Integer, lineId As Integer)
        PrepareDirectEdit(invoiceId, expectedRevision, userName, userType, userSerial)
        Dim row = LineAt(lineRowIndex, lineId)
        ' The last line cannot be removed; a suspended invoice with no lines is deleted instead.
        If DataGridView1.Rows.Count <= 1 Then Throw New InvalidOperationException("لا يمكن حذف آخر صنف؛ احذف الفاتورة نفسها.")
        ' The audit runs before the row is removed, while its cells can still be read.
        AuditLine("حذف", row, "", "")
        DataGridView1.Rows.Remove(row)
        SaveDirectEdit()
    End Sub

    Public Sub SetSuspendedInvoiceLineQtyDirectly(invoiceId As Integer, expectedRevision As Long?, owner As Form, userName As String, userType As String, userSerial As String, lineRowIndex As Integer, lineId As Integer, newQty As Decimal)
        ' Validated before the invoice is loaded, so a bad quantity never touches the screen.
        If newQty <= 0D Then Throw New InvalidOperationException("أدخل كمية صحيحة.")
        PrepareDirectEdit(invoiceId, expectedRevision, userName, userType, userSerial)
        Dim row = LineAt(lineRowIndex, lineId)
        Dim oldQty = CDec(Val(row.Cells("colQty").Value))
        row.Cells("colQty").Value = newQty
        RecalculateLine(row)
        ' The audit records the old and new quantities with up to four decimals.
        AuditLine("تعديل", row, "الكمية: " & oldQty.ToString("0.####"), "الكمية: " & newQty.ToString("0.####"))
        SaveDirectEdit()
    End Sub

    ''' <summary>
    ''' Moves a line to the unit whose factor to the small unit is newFactor. The quantity stays
    ''' as typed and the line is repriced from the card for the new unit.
    ''' </summary>
    Public Sub SetSuspendedInvoiceLineUnitDirectly(invoiceId As Integer, expectedRevision As Long?, owner As Form, userName As String, userType As String, userSerial As String, lineRowIndex As Integer, productId As Integer, newFactor As Decimal)
        PrepareDirectEdit(invoiceId, expectedRevision, userName, userType, userSerial)
        Dim row = LineAt(lineRowIndex, productId)
        Dim units = ProductUnitHelper.LoadProductUnitInfo(productId)
        ' Levels 1 to 3 are tried in order, and the first whose factor is within 0.0001 of
        ' newFactor wins. FirstOrDefault gives 0 when none matches.
        Dim level = Enumerable.Range(1, 3).FirstOrDefault(Function(l) Math.Abs(ProductUnitHelper.GetFactorToSmall(units, l) - newFactor) < 0.0001D)
        If level = 0 Then Throw New InvalidOperationException("الوحدة غير موجودة في كارت الصنف.")
        Dim card = FindProductRow("p.PID=@V", productId)
        ' The card price is converted from the "Large" unit to the chosen level, then the unit's
        ' extra is added and the sum rounded to 2 places. The same value becomes both the price
        ' and the base price.
        Dim price = Math.Round(ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(units, Convert.ToDecimal(card("السعر")), "Large", level) + SalesPricingPolicy.GetSaleUnitExtra(cs, productId, level), 2)
        Dim oldUnit = Convert.ToString(row.Cells("colUnit").Value)
        row.Cells("colUnit").Value = ProductUnitHelper.GetUnitNameByLevel(units, level)
        row.Cells("colUnitQty").Value = ProductUnitHelper.GetFactorToSmall(units, level)
        row.Cells("colUnitLevel").Value = level
        row.Cells("colPrice").Value = price
        row.Cells("colBasePrice").Value = price
        ' Cost is converted from the default purchase unit and rounded to 4 places, finer than the
        ' price.
        row.Cells("colCost").Value = Math.Round(ProductUnitHelper.ConvertCostPriceFromDefaultPurchaseUnitByLevel(units, Convert.ToDecimal(card("CostPrice")), level), 4)
        RecalculateLine(row)
        AuditLine("تعديل", row, "الوحدة: " & oldUnit, "الوحدة: " & Convert.ToString(row.Cells("colUnit").Value))
        SaveDirectEdit()
    End Sub

    ''' <summary>
    ''' Completes a pending invoice without showing the screen. Without parts the stored payment
    ''' is kept; a delivery salesman, when given, becomes the invoice's salesman. silent (the bulk
    ''' save) reports a failure only through the result.
    ''' </summary>
    Public Function FinalizeSuspendedInvoiceDirectly(invoiceId As Integer, sourceForm As Form, userName As String, userType As String, userSerial As String,
                                                     paymentParts As List(Of InvoicePaymentPartInfo), paymentMethodCode As Integer,
                                                     deliverySalesmanId As Integer, deliverySalesmanCode As String, deliverySalesmanName As String,
                                                     printReceiptAfterSave As Boolean, silent As Boolean) As Boolean
        Try
            ' Passing Nothing skips the caller-side check, and PersistInvoice then checks against
            ' the revision just loaded.
            PrepareDirectEdit(invoiceId, Nothing, userName, userType, userSerial)
            If deliverySalesmanId <> 0 Then
                txtSM_ID.Text = deliverySalesmanId.ToString()
                txtSalesmanID.Text = deliverySalesmanCode
                txtSalesman.Text = deliverySalesmanName
            End If
            ' A positive method code from the caller wins over the one loaded with the invoice.
            Dim code = If(paymentMethodCode > 0, paymentMethodCode, SelectedPaymentMethodCode())
            Dim parts As List(Of InvoicePaymentPartInfo)
            If paymentParts IsNot Nothing AndAlso paymentParts.Count > 0 Then
                ' Supplied parts are cloned and get default accounts; BuildPaymentParts is not
                ' used for them.
                parts = paymentParts.Select(Function(p) p.Clone()).ToList()
                For Each part In parts
                    ApplyDefaultFinanceAccount(part)
                Next
            Else
                _loading = True
                SetSelectedPaymentMethodCode(code)
                ' Set to False afterwards, not restored.
                _loading = False
                ' Falls back to the stored parts, or to a non-interactive build when none are
                ' stored.
                parts = If(_paymentParts IsNot Nothing AndAlso _paymentParts.Count > 0, _paymentParts, BuildPaymentParts(code, interactive:=False))
            End If
            ' A refused licence returns False without recording a failure or showing a message
            ' here.
            If Not LicenseService.EnsureCanSellInvoice(invoiceId) Then Return False
            ' Always saved as completed and never with the delivery flag.
            PersistInvoice(True, False, parts, code, userName)
            ' Prints from the invoice-list settings and never previews.
            If printReceiptAfterSave Then ExecuteConfiguredSalesPrintForInvoice(txtInvoiceNo.Text, txtCustomerName.Text, txtSalesman.Text, True, False, 0)
            If Not silent Then TryCast(sourceForm, frmSuspendedSalesInvoices)?.RefreshSuspendedInvoicesList()
            Return True
        Catch ex As Exception
            ' Every failure, including one from PrepareDirectEdit, is recorded, with the revision
            ' held at that moment.
            InvoiceTracking.RecordInvoiceFailure(cs, invoiceId, userName, "رفض حفظ معلقة", _editRevision, ex.Message)
            If Not silent Then MessageBox.Show(ex.Message, "حفظ الفاتورة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function
#End Region

#Region "Printing"
    ''' <summary>
    ''' Prints the receipt of a saved invoice: a foreign-currency invoice through its currency
    ''' receipt, any other as an 80 mm receipt. copies 0 takes the configured copies of the POS or
    ''' of the invoice list; preview shows it first instead of printing.
    ''' </summary>
    Public Sub ExecuteConfiguredSalesPrintForInvoice(invoiceNo As String, customerText As String, salesmanName As String, fromInvoiceList As Boolean, preview As Boolean, copies As Integer)
        ' Zero or negative copies take the configured count for the POS or the invoice list.
        If copies <= 0 Then copies = AppRuntimeSettings.GetSalesReceiptCopies(fromInvoiceList)
        Try
            ' Mode 1 previews and mode 2 prints. When the currency receipt handles the invoice,
            ' the plain receipt is skipped.
            If CurrencyReceiptHelper.TryPrintCurrencyReceipt(cs, invoiceNo, If(preview, 1, 2), "", copies, Me) Then Return
            Dim lines = BuildReceiptLines(invoiceNo, customerText, salesmanName)
            ' An empty list is how BuildReceiptLines reports that no invoice has this number.
            If lines.Count = 0 Then
                MessageBox.Show("الفاتورة غير موجودة.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            PrintReceiptLines(Me, lines, "فاتورة " & invoiceNo, preview, copies)
        Catch ex As Exception
            MessageBox.Show("تعذر طباعة الفاتورة: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Receipt text: pairs of (text, value); a value of Nothing centres the text.</summary>
    Friend Function BuildReceiptLines(invoiceNo As String, customerText As String, salesmanName As String) As List(Of KeyValuePair(Of String, String))
        Dim lines As New List(Of KeyValuePair(Of String, String))()
        Dim add = Sub(text As String, value As String) lines.Add(New KeyValuePair(Of String, String)(text, value))
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Two result sets: the first company row by ID, then the newest invoice with this
            ' trimmed number.
            Using cmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(CompanyName,N'')), RTRIM(ISNULL(ContactNo,N'')) FROM dbo.Company ORDER BY ID;
SELECT TOP 1 Inv_ID, InvoiceDate, ISNULL(GrandTotal,0), ISNULL(TotalPaid,0), ISNULL(Balance,0), ISNULL(InvoiceDiscountAmount,0), ISNULL(ExtraCharges,0), ISNULL(PaymentMethodCode,1) FROM dbo.InvoiceInfo WHERE RTRIM(InvoiceNo)=@No ORDER BY Inv_ID DESC;", cn)
                cmd.Parameters.AddWithValue("@No", (invoiceNo & "").Trim())
                Using rd = cmd.ExecuteReader()
                    If rd.Read() Then
                        ' Company name and phone have no value, so DrawReceipt centres them in
                        ' bold. An empty phone is left out.
                        add(rd.GetString(0), Nothing)
                        If rd.GetString(1) <> "" Then add(rd.GetString(1), Nothing)
                    End If
                    ' When no invoice matches, a new empty list is returned and the company lines
                    ' already added are dropped.
                    If Not rd.NextResult() OrElse Not rd.Read() Then Return New List(Of KeyValuePair(Of String, String))()
                    Dim invoiceId = Convert.ToInt32(rd(0))
                    add("فاتورة بيع رقم " & invoiceNo, Nothing)
                    add("التاريخ", Convert.ToDateTime(rd(1)).ToString("dd/MM/yyyy HH:mm"))
                    If (customerText & "").Trim() <> "" Then add("العميل", customerText.Trim())
                    If (salesmanName & "").Trim() <> "" Then add("المندوب", salesmanName.Trim())
                    ' Index 0 is the net, 1 paid, 2 balance, 3 discount amount and 4 extra
                    ' charges.
                    Dim totals = {Convert.ToDecimal(rd(2)), Convert.ToDecimal(rd(3)), Convert.ToDecimal(rd(4)), Convert.ToDecimal(rd(5)), Convert.ToDecimal(rd(6))}
                    Dim method = Convert.ToInt32(rd(7))
                    ' The reader is closed before the items command runs on the same connection.
                    rd.Close()
                    add("-", "")
                    ' The quantity uses the same small-unit to sold-unit conversion as
                    ' LoadInvoice.
                    Using items As New SqlCommand("SELECT " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", CASE WHEN ISNULL(d.UnitQty,0)>0 THEN d.Qty/d.UnitQty ELSE d.Qty END, ISNULL(d.UnitName,N''), d.TotalAmount FROM dbo.Invoice_Product d JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.InvoiceID=@ID ORDER BY d.IPo_ID", cn)
                        items.Parameters.AddWithValue("@ID", invoiceId)
                        Using ir = items.ExecuteReader()
                            While ir.Read()
                                ' Each item shows as name × quantity and unit, with its total as
                                ' the value.
                                add(Convert.ToString(ir(0)) & " × " & Convert.ToDecimal(ir(1)).ToString("0.##") & " " & Convert.ToString(ir(2)), Convert.ToDecimal(ir(3)).ToString("0.00"))
                            End While
                        End Using
                    End Using
                    ' The "-" entries become separator lines in DrawReceipt.
                    add("-", "")
                    ' Discount, extra charges and the remaining balance appear only when they are
                    ' not zero.
                    If totals(3) <> 0D Then add("الخصم", totals(3).ToString("0.00"))
                    If totals(4) <> 0D Then add("مصاريف إضافية", totals(4).ToString("0.00"))
                    add("الصافي", totals(0).ToString("0.00"))
                    ' The method code is clamped into the name array, as in WritePayments.
                    add("طريقة الدفع", PaymentMethodNames(Math.Max(1, Math.Min(PaymentMethodNames.Length - 1, method))))
                    add("المدفوع", totals(1).ToString("0.00"))
                    If totals(2) <> 0D Then add("الباقي", totals(2).ToString("0.00"))
                End Using
            End Using
        End Using
        Return lines
    End Function

    ''' <summary>Prints or previews receipt lines on an 80 mm roll; the quotation and service bill use it too.</summary>
    Friend Shared Sub PrintReceiptLines(owner As IWin32Window, lines As List(Of KeyValuePair(Of String, String)), title As String, preview As Boolean, copies As Integer)
        Using document As New PrintDocument()
            ' PaperSize uses hundredths of an inch, so 315 is about 80 mm wide. The height grows
            ' 18 per line on top of 400: 20 lines give 760.
            document.DefaultPageSettings.PaperSize = New PaperSize("Receipt80", 315, 400 + lines.Count * 18)
            document.DefaultPageSettings.Margins = New Margins(8, 8, 8, 8)
            ' Any copies value below 1 prints one copy.
            document.PrinterSettings.Copies = CShort(Math.Max(1, copies))
            ' The handler captures the lines list, so all copies and the preview draw the same
            ' content.
            AddHandler document.PrintPage, Sub(s, e) DrawReceipt(e, lines)
            If preview Then
                Using dialog As New PrintPreviewDialog() With {.Document = document, .Width = 420, .Height = 760, .Text = title}
                    dialog.ShowDialog(owner)
                End Using
            Else
                document.Print()
            End If
        End Using
    End Sub

    Private Shared Sub DrawReceipt(e As PrintPageEventArgs, lines As List(Of KeyValuePair(Of String, String)))
        Dim bounds = CType(e.MarginBounds, RectangleF)
        Dim y = bounds.Top
        Using font As New Font("Tahoma", 8.5F), bold As New Font("Tahoma", 10, FontStyle.Bold)
            Dim right As New StringFormat(StringFormatFlags.DirectionRightToLeft)
            Dim center As New StringFormat() With {.Alignment = StringAlignment.Center}
            For Each line In lines
                ' A "-" key draws a gray rule across the margins instead of text.
                If line.Key = "-" Then
                    e.Graphics.DrawLine(Pens.Gray, bounds.Left, y + 6, bounds.Right, y + 6)
                ElseIf line.Value Is Nothing Then
                    e.Graphics.DrawString(line.Key, bold, Brushes.Black, New RectangleF(bounds.Left, y, bounds.Width, 20), center)
                Else
                    ' The key is drawn right to left in the area past the first 70 units. The
                    ' value sits at the left margin.
                    e.Graphics.DrawString(line.Key, font, Brushes.Black, New RectangleF(bounds.Left + 70, y, bounds.Width - 70, 18), right)
                    e.Graphics.DrawString(line.Value, font, Brushes.Black, bounds.Left, y)
                End If
                ' Each entry advances 18 units, the same step PrintReceiptLines used to size the
                ' page height.
                y += 18
            Next
        End Using
        ' The receipt is always one page, its height sized from the line count.
        e.HasMorePages = False
    End Sub
#End Region

End Class
