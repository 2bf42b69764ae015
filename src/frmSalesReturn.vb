Imports System.Data.SqlClient

''' <summary>
''' Sales return against a completed invoice: the quantities still returnable on each line, the
''' refund from a finance account, the customer's account or the invoice currency, and the safe
''' save and delete of SalesReturnSafety. A saved return can be opened again from the returns
''' report to be viewed or deleted.
''' </summary>
Partial Public Class frmSalesReturn

    ''' <summary>Columns the return lines carry that no schema step of the program adds.</summary>
    Private Shared ReadOnly ReturnSchemaStatements As String() = {
        "IF COL_LENGTH('dbo.SalesReturn_Join','BaseReturnQty') IS NULL ALTER TABLE dbo.SalesReturn_Join ADD BaseReturnQty DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.SalesReturn_Join','ExpiryDate') IS NULL ALTER TABLE dbo.SalesReturn_Join ADD ExpiryDate DATETIME NULL;",
        "IF COL_LENGTH('dbo.SalesReturn_Join','UnitQty') IS NULL ALTER TABLE dbo.SalesReturn_Join ADD UnitQty DECIMAL(18,4) NULL;",
        "IF COL_LENGTH('dbo.SalesReturn_Join','UnitName') IS NULL ALTER TABLE dbo.SalesReturn_Join ADD UnitName NVARCHAR(50) NULL;"
    }
    ''' <summary>
    ''' Shared across every instance of the form, so the schema steps run at most once per process.
    ''' It is set only after every step has succeeded; if one throws, it stays False and the next
    ''' call runs the whole set again.
    ''' </summary>
    Private Shared _schemaReady As Boolean

    ''' <summary>
    ''' Inv_ID of the loaded invoice. Zero means no invoice, which both the Save check and the Load
    ''' handler rely on.
    ''' </summary>
    Private _invoiceId As Integer
    ''' <summary>
    ''' EditRevision read together with the invoice, or Nothing when the column is NULL. It is
    ''' handed to LockReturnSource at save time.
    ''' </summary>
    Private _invoiceRevision As Long?
    ''' <summary>
    ''' Positive only after OpenExistingReturnForView. It is what lets Delete run and stops the Load
    ''' handler from clearing the form.
    ''' </summary>
    Private _returnId As Integer
    ''' <summary>
    ''' StoreID of the invoice, or Nothing when NULL. It is used for the stock movement, the shift
    ''' lookup and the return header.
    ''' </summary>
    Private _storeId As Integer?
    Private _storeName As String = ""
    ''' <summary>
    ''' Raw trimmed CustomerID of the invoice's customer. The text box shows the display code from
    ''' CashCustomerHelper, while this raw value goes to the return ledger.
    ''' </summary>
    Private _customerCode As String = ""
    ''' <summary>
    ''' Filled in the same loop as cmbCurrency.Items, so a combo index is also an index into this
    ''' list. PersistReturn relies on that pairing.
    ''' </summary>
    Private _currencyOptions As New List(Of CurrencyReturnHelper.CurrencyRefundOption)()

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Friend and Shared so it can run without a loaded form. It is called from Load and again at
    ''' the start of PersistReturn, and the flag makes the second call free. Each statement is
    ''' guarded by COL_LENGTH, so a rerun adds nothing.
    ''' </summary>
    Friend Shared Sub EnsureReturnSchema()
        If _schemaReady Then Return
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Statements run one at a time on one connection with no transaction. If a later
            ' statement fails, columns added before it remain.
            For Each statement In ReturnSchemaStatements
                Using cmd As New SqlCommand(statement, cn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The helpers' own schema steps run only after this form's columns exist. The flag is set
        ' only once all three have returned.
        FinanceMovementHelper.EnsureReturnSettlementSchema(cs)
        FinanceMovementHelper.EnsureSupplierLedgerBookManualReferenceSchema(cs)
        CurrencyReturnHelper.EnsureCurrencyReturnSchema(cs)
        _schemaReady = True
    End Sub

    Private Sub frmSalesReturn_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            EnsureReturnSchema()
            LoadRefundAccounts()
            ' OpenExistingReturnForView or LoadInvoice may fill the form before it is shown.
            ' Resetting only when neither an invoice nor a return is set keeps that data from
            ' being wiped when Load fires.
            If _returnId <= 0 AndAlso _invoiceId <= 0 Then Reset()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The customer's account first, then the active finance accounts with this device's POS
    ''' point selected.
    ''' </summary>
    Private Sub LoadRefundAccounts()
        ' The customer-account row is inserted at index 0 with AccountID 0 and AccountType -1.
        ' PersistReturn treats an AccountID of 0 or less as a credit to the customer rather than a
        ' payout from an account.
        Dim accounts = FinanceAccountHelper.GetFinanceAccountsForCombo(cs)
        Dim customerRow = accounts.NewRow()
        customerRow("AccountID") = 0
        customerRow("DisplayText") = "حساب العميل (آجل)"
        customerRow("AccountName") = ""
        customerRow("AccountType") = -1
        accounts.Rows.InsertAt(customerRow, 0)
        cmbRefundAccount.DisplayMember = "DisplayText"
        cmbRefundAccount.ValueMember = "AccountID"
        cmbRefundAccount.DataSource = accounts
        ' The current POS point from the runtime context wins when it is positive; otherwise the
        ' configured default is used. LoadInvoice and PersistReturn repeat the same rule.
        Dim posPoint = If(FinanceRuntimeContext.CurrentPosPointId > 0, FinanceRuntimeContext.CurrentPosPointId, AppRuntimeSettings.GetDefaultPosPointId())
        ' SelectedValue is set only when that point is one of the listed accounts. Otherwise the
        ' combo keeps the row that data binding selected.
        If accounts.Select("AccountID=" & posPoint).Length > 0 Then cmbRefundAccount.SelectedValue = posPoint
    End Sub

    ''' <summary>
    ''' Clears all invoice and return state and the grid. It makes the invoice box editable, enables
    ''' Save and disables Delete, which is the starting state for a new return.
    ''' </summary>
    Public Sub Reset()
        _invoiceId = 0
        _invoiceRevision = Nothing
        _returnId = 0
        _storeId = Nothing
        _storeName = ""
        _customerCode = ""
        For Each box As TextBox In {txtInvoiceNo, txtInvoiceDate, txtCustomerID, txtCustomerName, txtStore, txtReturnNo, txtGrandTotal}
            box.Text = ""
        Next
        txtInvoiceNo.ReadOnly = False
        dtpReturnDate.Value = Date.Now
        dgw.Rows.Clear()
        ' Undoes the view-only mode that OpenExistingReturnForView sets.
        dgw.ReadOnly = False
        _currencyOptions.Clear()
        ' The options list and the combo items are cleared together so their indexes stay paired.
        cmbCurrency.Items.Clear()
        chkCurrencyRefund.Checked = False
        chkCurrencyRefund.Visible = False
        cmbCurrency.Visible = False
        btnSave.Enabled = True
        btnDelete.Enabled = False
    End Sub

    ''' <summary>
    ''' Concatenating with an empty string turns a Nothing label text into an empty string, so Trim
    ''' cannot fail. An empty label falls back to the logged-in user.
    ''' </summary>
    Private Function CurrentUserId() As String
        Dim user = (lblUser.Text & "").Trim()
        Return If(user <> "", user, FinanceRuntimeContext.LoggedInUserId())
    End Function

    Private Sub txtInvoiceNo_KeyDown(sender As Object, e As KeyEventArgs) Handles txtInvoiceNo.KeyDown
        ' Only Enter acts. A read-only box means an invoice is loaded or a return is being viewed,
        ' so typing cannot replace it until Reset.
        If e.KeyCode <> Keys.Enter OrElse txtInvoiceNo.ReadOnly Then Return
        e.SuppressKeyPress = True
        Try
            If Not LoadInvoice(txtInvoiceNo.Text.Trim()) Then MessageBox.Show("لا توجد فاتورة بيع مكتملة بهذا الرقم.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads a completed invoice with, for each line, what earlier returns of the same product and
    ''' expiry already took back (taken from the first lines first) and the line's net unit price:
    ''' its total per unit less its share of the invoice discount.
    ''' </summary>
    Friend Function LoadInvoice(invoiceNo As String) As Boolean
        ' Base quantities already returned, keyed by LineKey (product plus expiry month). Invoice
        ' lines consume these amounts in order as they are read.
        Dim returned As New Dictionary(Of String, Decimal)()
        Dim netFactor As Decimal
        Dim allowService = AppRuntimeSettings.IsServiceProductSalesReturnAllowed()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' RTRIM on the stored number lets trailing spaces still match. A NULL status counts as
            ' completed. When several rows share the number, the highest Inv_ID wins.
            Using cmd As New SqlCommand("SELECT TOP 1 h.Inv_ID, h.InvoiceDate, RTRIM(ISNULL(c.CustomerID,N'')), RTRIM(ISNULL(c.Name,N'')), h.StoreID, RTRIM(ISNULL(h.StoreName,N'')), h.EditRevision FROM dbo.InvoiceInfo h LEFT JOIN dbo.Customer c ON c.ID=h.CustomerID WHERE RTRIM(h.InvoiceNo)=@No AND ISNULL(h.InvoiceStatus,1)=1 ORDER BY h.Inv_ID DESC", cn)
                cmd.Parameters.AddWithValue("@No", invoiceNo)
                Using rd = cmd.ExecuteReader()
                    ' Returning before Reset leaves the current form content untouched when no
                    ' invoice matches.
                    If Not rd.Read() Then Return False
                    ' Reset runs inside the reader, before any field is filled, so nothing from a
                    ' previous invoice or its currency options survives.
                    Reset()
                    _invoiceId = Convert.ToInt32(rd(0))
                    txtInvoiceNo.Text = invoiceNo
                    txtInvoiceDate.Text = Convert.ToDateTime(rd(1)).ToString("dd/MM/yyyy HH:mm")
                    _customerCode = rd.GetString(2)
                    txtCustomerID.Text = CashCustomerHelper.GetCustomerDisplayCode(_customerCode)
                    txtCustomerName.Text = rd.GetString(3)
                    _storeId = If(rd.IsDBNull(4), CType(Nothing, Integer?), Convert.ToInt32(rd(4)))
                    _storeName = rd.GetString(5)
                    txtStore.Text = _storeName
                    _invoiceRevision = If(rd.IsDBNull(6), CType(Nothing, Long?), Convert.ToInt64(rd(6)))
                End Using
            End Using
            ' This factor multiplies each line's unit price. For example, a factor of 0.9 on a
            ' line total of 100 for 4 units gives 100 / 4 × 0.9 = 22.5 per unit.
            netFactor = SalesReturnSafety.ReturnNetFactor(cn, Nothing, _invoiceId)
            ' BaseReturnQty is summed, falling back to ReturnQty on rows where it is NULL. Rows
            ' are grouped by trimmed product and expiry, covering every earlier return of this
            ' invoice.
            Using cmd As New SqlCommand("SELECT RTRIM(d.ProductID), d.ExpiryDate, SUM(ISNULL(d.BaseReturnQty,d.ReturnQty)) FROM dbo.SalesReturn h JOIN dbo.SalesReturn_Join d ON d.SalesReturnID=h.SR_ID WHERE h.SalesID=@ID GROUP BY RTRIM(d.ProductID), d.ExpiryDate", cn)
                cmd.Parameters.AddWithValue("@ID", _invoiceId)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        ' ProductID is read as text and passed through Val so the key matches the
                        ' integer product ids of the invoice lines.
                        returned(LineKey(CInt(Val(rd(0))), rd(1))) = Convert.ToDecimal(rd(2))
                    End While
                End Using
            End Using
            ' Rows are ordered by IPo_ID, so earlier returns are charged against the lines in
            ' entry order. A NULL or zero UnitQty becomes 1, keeping the divisions below safe.
            ' BaseQty falls back to Qty.
            Using cmd As New SqlCommand("SELECT d.ProductID, RTRIM(p.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", RTRIM(ISNULL(d.Barcode,N'')), ISNULL(d.UnitName,N''), ISNULL(NULLIF(d.UnitQty,0),1), d.ExpiryDate, ISNULL(d.BaseQty,d.Qty), d.SellingPrice, d.TotalAmount, d.CostPrice, d.VATPer, d.DiscountPer, ISNULL(p.IsServiceProduct,0) FROM dbo.Invoice_Product d JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.InvoiceID=@ID ORDER BY d.IPo_ID", cn)
                cmd.Parameters.AddWithValue("@ID", _invoiceId)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim productId = Convert.ToInt32(rd(0)), unitQty = Convert.ToDecimal(rd(5)), soldBase = Convert.ToDecimal(rd(7))
                        Dim key = LineKey(productId, rd(6))
                        ' What earlier returns took is capped at this line's sold base quantity,
                        ' and the remainder stays in the dictionary for later lines with the same
                        ' key. Example: product 7 with no expiry sold 10 and then 5, with 12
                        ' returned before. The first line takes 10, the second takes 2 and still
                        ' has 3 to return.
                        Dim taken = Math.Min(soldBase, If(returned.ContainsKey(key), returned(key), 0D))
                        If returned.ContainsKey(key) Then returned(key) -= taken
                        ' Quantities shown in the grid are in the line's own unit. For example, 24
                        ' base units at UnitQty 12 are 2.
                        Dim soldQty = soldBase / unitQty
                        Dim row = dgw.Rows(dgw.Rows.Add())
                        row.Cells("colPID").Value = productId
                        row.Cells("colCode").Value = rd.GetString(1)
                        row.Cells("colName").Value = Convert.ToString(rd(2))
                        row.Cells("colBarcode").Value = rd.GetString(3)
                        row.Cells("colUnit").Value = rd.GetString(4)
                        row.Cells("colUnitQty").Value = unitQty
                        row.Cells("colExpiry").Value = If(rd.IsDBNull(6), "", Convert.ToDateTime(rd(6)).ToString("MM/yyyy"))
                        ' The Tag keeps the full expiry value, or Nothing, while the Value shows
                        ' only month and year. PersistReturn writes the Tag, not the text.
                        row.Cells("colExpiry").Tag = If(rd.IsDBNull(6), Nothing, rd(6))
                        row.Cells("colSoldQty").Value = Math.Round(soldQty, 4)
                        row.Cells("colReturnedQty").Value = Math.Round(taken / unitQty, 4)
                        ' This remaining quantity is the upper bound that CellEndEdit enforces.
                        row.Cells("colRemaining").Value = Math.Round((soldBase - taken) / unitQty, 4)
                        row.Cells("colReturnQty").Value = 0D
                        row.Cells("colPrice").Value = Convert.ToDecimal(rd(8))
                        ' Net price per line unit is TotalAmount / soldQty × netFactor. For
                        ' example, 120 for 2 units with a factor of 0.95 gives 57. A line with
                        ' nothing sold gets 0 to avoid dividing by zero.
                        row.Cells("colNetPrice").Value = If(soldQty > 0D, Math.Round(Convert.ToDecimal(rd(9)) / soldQty * netFactor, 4), 0D)
                        row.Cells("colAmount").Value = 0D
                        row.Cells("colCost").Value = Convert.ToDecimal(rd(10))
                        row.Cells("colVATPer").Value = Convert.ToDecimal(rd(11))
                        row.Cells("colDiscountPer").Value = Convert.ToDecimal(rd(12))
                        ' Service products become read-only unless the setting allows returning
                        ' them, so their return quantity stays 0. PersistReturn also skips stock
                        ' movement for read-only rows.
                        row.ReadOnly = Convert.ToBoolean(rd(13)) AndAlso Not allowService
                    End While
                End Using
            End Using
        End Using
        Dim invoiceCurrency = ""
        _currencyOptions = CurrencyReturnHelper.LoadCurrencyRefundOptions(cs, _invoiceId, If(FinanceRuntimeContext.CurrentPosPointId > 0, FinanceRuntimeContext.CurrentPosPointId, AppRuntimeSettings.GetDefaultPosPointId()), invoiceCurrency)
        For Each currencyOption In _currencyOptions
            cmbCurrency.Items.Add(currencyOption.CurrencyCode & " - " & currencyOption.DrawerName)
        Next
        ' The currency checkbox and combo appear only when there is at least one option. Reset has
        ' already unchecked the box, so account refunds are the default.
        chkCurrencyRefund.Visible = _currencyOptions.Count > 0
        cmbCurrency.Visible = _currencyOptions.Count > 0
        If cmbCurrency.Items.Count > 0 Then cmbCurrency.SelectedIndex = 0
        ' The invoice number stays locked until Reset, so the lines cannot be swapped for another
        ' invoice's after editing.
        txtInvoiceNo.ReadOnly = True
        ' Fills every line amount with zero and the total with 0.00, since no return quantity has
        ' been entered yet.
        UpdateTotal()
        Return True
    End Function

    ''' <summary>
    ''' Joins the product id with the expiry as yyyyMM. A missing or DBNull expiry gives an empty
    ''' part, so product 7 without expiry becomes "7|". Expiries within the same month share one
    ''' key.
    ''' </summary>
    Private Shared Function LineKey(productId As Integer, expiry As Object) As String
        Return productId.ToString() & "|" & If(expiry Is Nothing OrElse expiry Is DBNull.Value, "", Convert.ToDateTime(expiry).ToString("yyyyMM"))
    End Function

    Private Sub dgw_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellEndEdit
        Dim row = dgw.Rows(e.RowIndex)
        ' Val turns any text that is not a number into 0, so bad input ends up as a zero quantity
        ' rather than an error.
        Dim qty = CDec(Val(row.Cells("colReturnQty").Value))
        ' A negative quantity, or one above the remaining quantity, is reset to 0 instead of being
        ' clamped to the limit.
        If qty < 0D OrElse qty > CDec(Val(row.Cells("colRemaining").Value)) Then
            MessageBox.Show("الكمية المرتجعة تتجاوز المتاح للإرجاع.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            qty = 0D
        End If
        row.Cells("colReturnQty").Value = qty
        UpdateTotal()
    End Sub

    ''' <summary>
    ''' Each amount is the return quantity × net price, rounded to 2 places; for example, 3 × 22.5 =
    ''' 67.50. The grand total is the sum of those rounded amounts. Rows loaded for viewing have no
    ''' net price, so running this on them would set every amount to zero.
    ''' </summary>
    Private Sub UpdateTotal()
        For Each row As DataGridViewRow In dgw.Rows
            row.Cells("colAmount").Value = Math.Round(CDec(Val(row.Cells("colReturnQty").Value)) * CDec(Val(row.Cells("colNetPrice").Value)), 2)
        Next
        txtGrandTotal.Text = dgw.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colAmount").Value))).ToString("0.00")
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Commits a cell still in edit so its CellEndEdit check runs before quantities are read.
        dgw.EndEdit()
        If _invoiceId <= 0 OrElse Not dgw.Rows.Cast(Of DataGridViewRow)().Any(Function(r) CDec(Val(r.Cells("colReturnQty").Value)) > 0D) Then
            MessageBox.Show("اختر الفاتورة وأدخل كمية المرتجع.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' A refund goes to the customer's account only when the customer row (value 0) is selected
        ' and no currency refund is ticked. The cash customer cannot hold such a credit, so save
        ' stops.
        Dim refundToCustomer = CInt(cmbRefundAccount.SelectedValue) = 0 AndAlso Not chkCurrencyRefund.Checked
        If refundToCustomer AndAlso CashCustomerHelper.IsCashCustomerCode(txtCustomerID.Text) Then
            MessageBox.Show("عميل النقدي لا يُرد له على الحساب؛ اختر حساب الرد.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            Cursor = Cursors.WaitCursor
            PersistReturn(CurrentUserId())
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        Finally
            Cursor = Cursors.Default
        End Try
        ' PersistReturn set the return number before Reset clears it, so the message must read it
        ' first.
        MessageBox.Show("تم حفظ المرتجع رقم " & txtReturnNo.Text & " بقيمة " & txtGrandTotal.Text & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Reset()
    End Sub

    ''' <summary>
    ''' Writes the return in one transaction: the invoice is locked at the revision it was loaded
    ''' with, each line is checked against what is left to return, stock goes back to the
    ''' invoice's warehouse, the refund leaves its account (from this shift's drawer for a POS
    ''' point) or the currency drawer, and the ledger, audit and the invoice's return status follow.
    ''' The saved return, and its invoice with the new return status, are handed to the branch sync.
    ''' Returns the return id.
    ''' </summary>
    Friend Function PersistReturn(actor As String) As Integer
        ' Repeated here because PersistReturn is Friend and can be called without the form's Load
        ' having run.
        EnsureReturnSchema()
        ' Recomputes the amounts so the total written matches the grid as it is now.
        UpdateTotal()
        Dim total = CDec(Val(txtGrandTotal.Text))
        Dim account = TryCast(cmbRefundAccount.SelectedItem, DataRowView)
        Dim accountId = If(account Is Nothing, 0, CInt(account("AccountID")))
        Dim accountType = If(account Is Nothing, -1, CInt(account("AccountType")))
        Dim accountName = If(account Is Nothing, "", Convert.ToString(account("AccountName")))
        ' The option is picked by combo index, which works because the list and the combo items
        ' were filled together. A chosen currency then replaces the account id, type and name with
        ' its drawer.
        Dim currency = If(chkCurrencyRefund.Checked AndAlso cmbCurrency.SelectedIndex >= 0, _currencyOptions(cmbCurrency.SelectedIndex), Nothing)
        If currency IsNot Nothing Then
            accountId = currency.DrawerAccountID : accountType = CInt(FinanceAccountType.CurrencyCash) : accountName = currency.DrawerName
        End If
        ' The payment mode label is chosen in this order: currency refund first, then customer
        ' credit when accountId ≤ 0, then account types 2 and 3, and finally cash for any other
        ' type.
        Dim paymentMode = If(currency IsNot Nothing, "عملة أجنبية", If(accountId <= 0, "أجل", If(accountType = 2, "فيزا", If(accountType = 3, "محفظة", "نقدي"))))
        Dim employeeId = PosShiftHelper.GetUserEmployeeId(cs, actor)
        Dim posPoint = If(FinanceRuntimeContext.CurrentPosPointId > 0, FinanceRuntimeContext.CurrentPosPointId, AppRuntimeSettings.GetDefaultPosPointId())
        ' The shift is found or opened on its own connection, before the return transaction
        ' starts. It gets the invoice's store and the same POS point rule as LoadRefundAccounts.
        Dim shiftId = PosShiftHelper.GetOrCreateOpenShiftId(cs, actor, If(_storeId.HasValue, CObj(_storeId.Value), DBNull.Value), _storeName,
                                                           If(posPoint > 0, CObj(posPoint), Nothing), FinanceAccountHelper.GetFinanceAccountName(cs, posPoint))
        Dim returnId As Integer
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' The invoice is locked with the revision read at load, before the return id is
                ' taken. A failure here throws, and disposing the uncommitted transaction rolls
                ' everything back.
                SalesReturnSafety.LockReturnSource(cn, tr, _invoiceId, _invoiceRevision)
                returnId = SalesReturnSafety.AllocateReturnId(cn, tr)
                Dim returnNo = returnId.ToString()
                Using cmd As New SqlCommand("INSERT dbo.SalesReturn(SR_ID,SRNo,[Date],SalesID,GrandTotal,PaymentMode,FinanceAccountID,FinanceAccountType,FinanceAccountName,StoreID,ShiftID,DeviceName,EmployeeSerial,EmployeeID,CreatedAt)
VALUES(@ID,@No,@Date,@Invoice,@Total,@Mode,@Account,@Type,@AccountName,@Store,@Shift,@Device,@Serial,@Employee,GETDATE())", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", returnId)
                    cmd.Parameters.AddWithValue("@No", returnNo)
                    cmd.Parameters.AddWithValue("@Date", dtpReturnDate.Value)
                    cmd.Parameters.AddWithValue("@Invoice", _invoiceId)
                    cmd.Parameters.AddWithValue("@Total", total)
                    cmd.Parameters.AddWithValue("@Mode", paymentMode)
                    ' FinanceAccountID and FinanceAccountType are written as NULL for a
                    ' customer-account return.
                    cmd.Parameters.Add("@Account", SqlDbType.Int).Value = If(accountId > 0, CObj(accountId), DBNull.Value)
                    cmd.Parameters.Add("@Type", SqlDbType.Int).Value = If(accountId > 0, CObj(accountType), DBNull.Value)
                    cmd.Parameters.AddWithValue("@AccountName", accountName)
                    cmd.Parameters.Add("@Store", SqlDbType.Int).Value = If(_storeId, CObj(DBNull.Value))
                    cmd.Parameters.AddWithValue("@Shift", shiftId)
                    cmd.Parameters.AddWithValue("@Device", PosShiftHelper.GetCurrentTerminalName())
                    cmd.Parameters.AddWithValue("@Serial", actor)
                    cmd.Parameters.Add("@Employee", SqlDbType.Int).Value = If(employeeId, DBNull.Value)
                    cmd.ExecuteNonQuery()
                End Using
                ' Read once inside the transaction and passed to every line's sale-without-stock
                ' step.
                Dim canReturnUnsettled = EmployeeHelper.UserCanReturnSaleWithoutStock(cn, tr, actor)
                For Each row As DataGridViewRow In dgw.Rows
                    Dim qty = CDec(Val(row.Cells("colReturnQty").Value))
                    If qty <= 0D Then Continue For
                    Dim productId = CInt(Val(row.Cells("colPID").Value))
                    Dim unitQty = CDec(Val(row.Cells("colUnitQty").Value))
                    ' Base quantity is the return quantity × UnitQty, rounded to 4 places; for
                    ' example, 1.5 at UnitQty 12 gives 18.
                    Dim baseQty = Math.Round(qty * unitQty, 4)
                    Dim amount = CDec(Val(row.Cells("colAmount").Value))
                    Dim expiry = If(row.Cells("colExpiry").Tag, CObj(DBNull.Value))
                    ' Each line is checked against what remains before it is inserted. A throw
                    ' from any line rolls back the header and every earlier line.
                    SalesReturnSafety.ValidateReturnLine(cn, tr, _invoiceId, productId, expiry, baseQty, amount)
                    ' Qty stores the sold quantity and ReturnQty the returned one. The VAT and
                    ' Discount amounts are stored as 0, while their percentages are kept.
                    Using cmd As New SqlCommand("INSERT dbo.SalesReturn_Join(SalesReturnID,ProductID,Qty,Price,TotalAmount,Barcode,ReturnQty,VATPer,VAT,DiscountPer,Discount,CostPrice,Margin,BaseReturnQty,ExpiryDate,UnitQty,UnitName,UnitPricingVersion)
VALUES(@ID,@Product,@Sold,@Price,@Amount,@Barcode,@Qty,@VATPer,0,@DiscountPer,0,@Cost,@Margin,@Base,@Expiry,@UnitQty,@Unit,@Version)", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", returnId)
                        cmd.Parameters.AddWithValue("@Product", productId.ToString())
                        cmd.Parameters.AddWithValue("@Sold", CDec(Val(row.Cells("colSoldQty").Value)))
                        cmd.Parameters.AddWithValue("@Price", CDec(Val(row.Cells("colPrice").Value)))
                        cmd.Parameters.AddWithValue("@Amount", amount)
                        cmd.Parameters.AddWithValue("@Barcode", Convert.ToString(row.Cells("colBarcode").Value))
                        cmd.Parameters.AddWithValue("@Qty", qty)
                        cmd.Parameters.AddWithValue("@VATPer", CDec(Val(row.Cells("colVATPer").Value)))
                        cmd.Parameters.AddWithValue("@DiscountPer", CDec(Val(row.Cells("colDiscountPer").Value)))
                        cmd.Parameters.AddWithValue("@Cost", CDec(Val(row.Cells("colCost").Value)))
                        ' Margin is amount − cost × qty. For example, 67.50 − 20 × 3 = 7.50.
                        cmd.Parameters.AddWithValue("@Margin", Math.Round(amount - CDec(Val(row.Cells("colCost").Value)) * qty, 2))
                        cmd.Parameters.AddWithValue("@Base", baseQty)
                        cmd.Parameters.Add("@Expiry", SqlDbType.DateTime).Value = expiry
                        cmd.Parameters.AddWithValue("@UnitQty", unitQty)
                        cmd.Parameters.AddWithValue("@Unit", Convert.ToString(row.Cells("colUnit").Value))
                        cmd.Parameters.AddWithValue("@Version", ProductUnitHelper.UnitPricingVersionAligned)
                        cmd.ExecuteNonQuery()
                    End Using
                    ' Rows marked read-only at load get no stock movement. The stock change joins
                    ' the same connection and transaction.
                    If Not row.ReadOnly Then
                        StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.SalesReturn, productId, baseQty, dtpReturnDate.Value, _storeName,
                            Convert.ToString(row.Cells("colBarcode").Value), expiry, "", "", returnNo, returnId, _storeId, actor, If(employeeId Is Nothing OrElse employeeId Is DBNull.Value, CType(Nothing, Integer?), Convert.ToInt32(employeeId)),
                            cn, tr, True, True, False, True)
                    End If
                    SaleWithoutStockHelper.ApplySalesReturnToSaleWithoutStock(cn, tr, _invoiceId, productId, _storeId, expiry, baseQty, returnId, canReturnUnsettled, actor)
                Next
                ' The currency drawer takes the refund through RefundFor(total). Otherwise a real
                ' account is changed by −total, and only a POS-point account passes the shift id.
                ' A customer-account return changes no finance account here.
                If currency IsNot Nothing Then
                    CurrencyReturnHelper.PostCurrencyRefund(cn, tr, returnId, currency, currency.RefundFor(total), shiftId, returnNo)
                ElseIf accountId > 0 Then
                    SalesReturnSafety.ChangeReturnFinance(cn, tr, accountId, -total, If(accountType = CInt(FinanceAccountType.PosPoint), shiftId, CType(Nothing, Integer?)))
                End If
                ' The flag accountId > 0 tells the ledger whether the refund was paid out from an
                ' account or credited to the customer.
                SalesReturnSafety.WriteReturnLedger(cn, tr, returnNo, _customerCode, txtCustomerName.Text, total, accountId > 0, accountName)
                SalesReturnSafety.AuditSalesReturn(cn, tr, returnId, _invoiceId, actor, "حفظ مرتجع")
                SalesReturnSafety.RefreshSafeReturnStatus(cn, tr, _invoiceId)
                tr.Commit()
                ' The return number is shown only after the commit succeeds.
                txtReturnNo.Text = returnNo
            End Using
        End Using
        ' Both documents are queued only after the transaction is committed and closed. The
        ' invoice is queued too because its return status changed.
        BranchOperationalSyncHelper.TryQueueBranchDocument(cs, BranchOperationalSyncHelper.BranchDocumentKind.SalesReturn, returnId)
        BranchOperationalSyncHelper.TryQueueBranchDocument(cs, BranchOperationalSyncHelper.BranchDocumentKind.Sale, _invoiceId)
        Return returnId
    End Function

    ''' <summary>Shows a saved return (from the returns report) so it can be checked or deleted.</summary>
    Public Sub OpenExistingReturnForView(returnId As Integer, returnNo As String, returnDate As String, salesId As Integer, invoiceNo As String, invoiceDate As String,
                                         customerCode As String, customerName As String, grandTotal As String)
        ' Reset runs first, so the return id and invoice id set next are not cleared.
        Reset()
        _returnId = returnId
        _invoiceId = salesId
        txtReturnNo.Text = returnNo
        Dim parsedDate As Date
        ' An unparseable date leaves the picker at the current time that Reset set.
        If Date.TryParse(returnDate, parsedDate) Then dtpReturnDate.Value = parsedDate
        txtInvoiceNo.Text = invoiceNo
        txtInvoiceNo.ReadOnly = True
        txtInvoiceDate.Text = invoiceDate
        _customerCode = customerCode
        txtCustomerID.Text = CashCustomerHelper.GetCustomerDisplayCode(customerCode)
        txtCustomerName.Text = customerName
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The LEFT JOIN keeps lines whose product row is missing, showing them with an empty
            ' code. Rows come in SRJ_ID order, the order they were saved.
            Using cmd As New SqlCommand("SELECT RTRIM(d.ProductID), RTRIM(ISNULL(p.ProductCode,N'')), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", ISNULL(d.UnitName,N''), d.ExpiryDate, ISNULL(d.Qty,0), ISNULL(d.ReturnQty,0), ISNULL(d.Price,0), ISNULL(d.TotalAmount,0) FROM dbo.SalesReturn_Join d LEFT JOIN dbo.Product p ON p.PID=d.ProductID WHERE d.SalesReturnID=@ID ORDER BY d.SRJ_ID", cn)
                cmd.Parameters.AddWithValue("@ID", returnId)
                Using rd = cmd.ExecuteReader()
                    While rd.Read()
                        Dim row = dgw.Rows(dgw.Rows.Add())
                        row.Cells("colPID").Value = CInt(Val(rd(0)))
                        row.Cells("colCode").Value = rd.GetString(1)
                        row.Cells("colName").Value = Convert.ToString(rd(2))
                        row.Cells("colUnit").Value = rd.GetString(3)
                        row.Cells("colExpiry").Value = If(rd.IsDBNull(4), "", Convert.ToDateTime(rd(4)).ToString("MM/yyyy"))
                        ' The Qty column holds the sold quantity that was stored when the return
                        ' was saved.
                        row.Cells("colSoldQty").Value = Convert.ToDecimal(rd(5))
                        row.Cells("colReturnQty").Value = Convert.ToDecimal(rd(6))
                        row.Cells("colPrice").Value = Convert.ToDecimal(rd(7))
                        row.Cells("colAmount").Value = Convert.ToDecimal(rd(8))
                    End While
                End Using
            End Using
        End Using
        ' The total comes from the caller's text and is not summed from the lines. Val turns text
        ' that is not a number into 0.00.
        txtGrandTotal.Text = CDec(Val(grandTotal)).ToString("0.00")
        ' Grid and Save are locked, so a viewed return can only be deleted.
        dgw.ReadOnly = True
        btnSave.Enabled = False
        btnDelete.Enabled = True
        ' Show, BringToFront and Activate bring an already open instance to the front as well as a
        ' new one.
        Show()
        BringToFront()
        Activate()
    End Sub

    ''' <summary>Deletes the return shown: stock, refund and ledger are reversed and audited.</summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Only a return opened through OpenExistingReturnForView has an id here.
        If _returnId <= 0 Then Return
        ' The default button is No, so pressing Enter does not delete.
        If MessageBox.Show("حذف المرتجع رقم " & txtReturnNo.Text & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The reversal runs inside the helper on this single connection and takes the
                ' current user for the audit.
                SalesReturnSafety.DeleteSalesReturnSafely(cn, _returnId, _invoiceId, CurrentUserId())
            End Using
            ' The form resets only on success. After an error it keeps showing the return so the
            ' delete can be retried.
            Reset()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
        txtInvoiceNo.Focus()
    End Sub

    Private Sub btnRecords_Click(sender As Object, e As EventArgs) Handles btnRecords.Click
        ' The records form gets lblSet set to "SR" and is shown owned by this form.
        Dim records As New frmSalesReturnRecord()
        records.lblSet.Text = "SR"
        records.Show(Me)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
