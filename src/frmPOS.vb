Imports System.Data.SqlClient

''' <summary>
''' The sales invoice screen: customer, salesman and warehouse, lines entered by code, barcode,
''' name or the lookup, units and discounts, totals and payment. Saving, suspending and the direct
''' edits driven by the suspended-invoices and fleet screens are in frmPOS.Save.vb.
''' </summary>
Partial Public Class frmPOS

    ''' <summary>
    ''' Payment method codes as stored in InvoiceInfo.PaymentMethodCode and
    ''' Invoice_Payment.PaymentMethodCode; index = code. Code 9 marks foreign-currency parts.
    ''' </summary>
    Friend Shared ReadOnly PaymentMethodNames As String() = {"", "نقدي", "توصيل منزلي", "فيزا", "أجل", "تعاقد", "انستاباي", "محفظة", "مختلط", "عملة أجنبية"}

    ''' <summary>
    ''' Each sales screen adds itself here on load and removes itself on close. GetActiveSalesForm
    ''' and NotifyQuickItemsChanged walk this list, so a screen that never loads is never found or
    ''' refreshed.
    ''' </summary>
    Private Shared ReadOnly _openSalesForms As New List(Of frmPOS)()
    ''' <summary>
    ''' This is preferred by GetActiveSalesForm while it is visible. It is set on load, activation,
    ''' entry and btnStock, and cleared when that screen closes.
    ''' </summary>
    Private Shared _lastActiveSalesForm As frmPOS
    ''' <summary>
    ''' These caches are shared by all sales screens. Nothing means the next ApplyDefaultCustomer or
    ''' ApplyDefaultSalesman reads the setting again. The Refresh...SelectionCache methods reset
    ''' them after the defaults change.
    ''' </summary>
    Private Shared _defaultCustomerId As Integer?
    Private Shared _defaultSalesmanId As Integer?

    ''' <summary>
    ''' True while code fills fields, so Totals_TextChanged and
    ''' cmbPaymentMethod_SelectedIndexChanged stay quiet and ApplyCustomer does not replace the
    ''' payment method.
    ''' </summary>
    Private _loading As Boolean
    ''' <summary>
    ''' Unit info of the product on the entry line. While it is Nothing,
    ''' cmbUnit_SelectedIndexChanged ignores the combo, so SetEntryProduct must set it before
    ''' choosing a unit.
    ''' </summary>
    Private _entryUnits As ProductUnitHelper.ProductUnitInfo
    ''' <summary>
    ''' These are the card price and cost of the large unit. Every unit's price and cost on the
    ''' entry line is derived from them when the unit changes, and PromotionDiscountPercent uses the
    ''' price for amount offers.
    ''' </summary>
    Private _entryLargePrice As Decimal
    Private _entryLargeCost As Decimal
    ''' <summary>
    ''' The quick-item strip is created on the first LoadQuickItems call and reused afterwards.
    ''' </summary>
    Private _quickItems As FlowLayoutPanel

    ''' <summary>An opened delivery invoice is finalized instead of suspended again on save.</summary>
    Public Property FinalizeDeliverySuspendedOnSave As Boolean
    ''' <summary>Saving an opened suspended invoice first offers the payment dialog.</summary>
    Public Property PromptForSuspendedPaymentChangeOnSave As Boolean
    ''' <summary>Saving an invoice opened from the suspended list keeps it suspended.</summary>
    Public Property ReturnEditedInvoiceToSuspended As Boolean
    ''' <summary>The list to refresh after this invoice is saved or deleted.</summary>
    Public Property SuspendedSourceForm As Form
    ''' <summary>The WhatsApp order this invoice was opened for; 0 for none.</summary>
    Public Property PendingWhatsAppOrderId As Integer

    Public Sub New()
        InitializeComponent()
        ' Index 0 of the names is empty, so the combo holds codes 1 upward at index code − 1. For
        ' example, code 4 sits at index 3, and SelectedPaymentMethodCode adds the 1 back.
        For code As Integer = 1 To PaymentMethodNames.Length - 1
            cmbPaymentMethod.Items.Add(PaymentMethodNames(code))
        Next
        ' New screens start on code 1.
        cmbPaymentMethod.SelectedIndex = 0
        ' The legacy invoices button stays hidden until load reads the setting that may show it.
        btnLegacyInvoices.Visible = False
    End Sub

#Region "Shared members"
    ''' <summary>
    ''' The sales screen that last had focus, else the last one opened. Hidden and disposed
    ''' instances (the ones the suspended list creates for direct edits) never count.
    ''' </summary>
    Public Shared Function GetActiveSalesForm() As frmPOS
        ' Disposed screens are pruned first, so neither branch below can return one.
        _openSalesForms.RemoveAll(Function(f) f.IsDisposed)
        If _lastActiveSalesForm IsNot Nothing AndAlso Not _lastActiveSalesForm.IsDisposed AndAlso _lastActiveSalesForm.Visible Then Return _lastActiveSalesForm
        ' Otherwise this is the most recently opened visible screen, or Nothing when every
        ' remaining screen is hidden.
        Return _openSalesForms.LastOrDefault(Function(f) f.Visible)
    End Function

    Public Shared Sub RefreshDefaultCustomerSelectionCache()
        ' The next ApplyDefaultCustomer reads the company setting again.
        _defaultCustomerId = Nothing
    End Sub

    Public Shared Sub RefreshDefaultSalesmanSelectionCache()
        ' The next ApplyDefaultSalesman reads the saved default again.
        _defaultSalesmanId = Nothing
    End Sub

    Public Shared Sub NotifyQuickItemsChanged()
        ' The loop walks a copy, so screens opening or closing during the refresh cannot break the
        ' enumeration.
        For Each f In _openSalesForms.ToArray()
            If Not f.IsDisposed Then f.LoadQuickItems()
        Next
    End Sub
#End Region

#Region "Form"
    Private Sub frmPOS_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The screen registers before anything that can throw, so even a screen whose load failed
        ' is tracked and is removed again on close.
        _openSalesForms.Add(Me)
        _lastActiveSalesForm = Me
        Try
            ' Warehouses are loaded and defaulted before ResetInvoice runs, because ResetInvoice
            ' only picks the default warehouse when the combo already has items.
            WarehouseHelper.LoadWarehousesIntoCombo(cmbstore, cs)
            WarehouseHelper.SelectDefaultWarehouseInCombo(cmbstore, cs, WarehouseHelper.WarehouseDefaultRoleSale)
            WarehouseLockHelper.AttachWarehouseLockGuard(Me, cmbstore)
            LoadAutoCompleteLists()
            btnLegacyInvoices.Visible = AppRuntimeSettings.GetSalesLegacyInvoicesEnabled()
            txtSellingPrice.ReadOnly = Not AppRuntimeSettings.IsSalesSellingPriceEditEnabled()
            ' The grid's price column follows the same setting as the entry box, so grid edits
            ' cannot bypass it.
            DataGridView1.Columns("colPrice").ReadOnly = txtSellingPrice.ReadOnly
            LoadQuickItems()
            ' Only a screen with no invoice ID is cleared. A screen given an ID before it is shown
            ' keeps what was loaded into it.
            If Val(txtID.Text) <= 0 Then ResetInvoice()
        Catch ex As Exception
            ' Any load failure is reported and the screen stays open with whatever had been filled
            ' so far.
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmPOS_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated, MyBase.Enter
        ' Enter is handled too, so focus moving into this screen also makes it the active sales
        ' screen.
        _lastActiveSalesForm = Me
    End Sub

    Private Sub frmPOS_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        _openSalesForms.Remove(Me)
        If _lastActiveSalesForm Is Me Then _lastActiveSalesForm = Nothing
        ' Releases any claim on a pending WhatsApp order; PendingWhatsAppOrderId is 0 when the
        ' screen holds none.
        WhatsAppOrderClaimHelper.ReleaseClaim(cs, PendingWhatsAppOrderId)
    End Sub

    Private Sub frmPOS_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F2 : btnLookup.PerformClick()
            Case Keys.F5 : btnNew.PerformClick()
            ' F9 and F12 only act when their buttons are enabled, so the shortcuts follow
            ' SetCommandState.
            Case Keys.F9 : If Button2.Enabled Then Button2.PerformClick()
            Case Keys.F12 : If btnSave.Enabled Then btnSave.PerformClick()
            ' Escape only hides the product search list.
            Case Keys.Escape : dgw.Visible = False
            ' Other keys are left unhandled so the focused control still gets them.
            Case Else : Return
        End Select
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Clears the screen for a new invoice with the default customer, salesman and sale
    ''' warehouse. The user labels are kept.
    ''' </summary>
    Public Sub ResetInvoice()
        ' Set for the whole reset, so clearing the totals boxes and the payment combo triggers no
        ' recalculation until the end.
        _loading = True
        txtID.Text = ""
        txtInvoiceNo.Text = ""
        _editRevision = Nothing
        dtpInvoiceDate.Value = Date.Now
        DataGridView1.Rows.Clear()
        ClearEntry()
        ' The totals boxes are reset to 0 rather than left blank.
        For Each box As TextBox In {txtInvoiceDiscountPer, txtInvoiceDiscountAmount, txtExtraCharges, txtTotalPayment}
            box.Text = "0"
        Next
        txtRemarks.Text = ""
        TxtNotes.Text = ""
        txtCustomerName.ReadOnly = False
        txtContactNo.ReadOnly = False
        ' The payment split and the currency plan of the previous invoice are dropped together
        ' with it.
        _paymentParts = Nothing
        _currencyPlan = Nothing
        ' The old order's claim is released before its ID is zeroed; after zeroing, the claim
        ' could no longer be found.
        WhatsAppOrderClaimHelper.ReleaseClaim(cs, PendingWhatsAppOrderId)
        PendingWhatsAppOrderId = 0
        cmbPaymentMethod.SelectedIndex = 0
        ' The flag is cleared before the defaults are applied so that ApplyCustomer may preselect
        ' the customer's own payment method for the new invoice.
        _loading = False
        ApplyDefaultCustomer()
        ApplyDefaultSalesman()
        ' The grid was just cleared, so this picks the default sale warehouse whenever the combo
        ' has items.
        If DataGridView1.Rows.Count = 0 AndAlso cmbstore.Items.Count > 0 Then
            WarehouseHelper.SelectDefaultWarehouseInCombo(cmbstore, cs, WarehouseHelper.WarehouseDefaultRoleSale)
        End If
        SetCommandState(isSaved:=False)
        Text = "فاتورة البيع"
        TabText = Text
        ' Recomputing from the empty grid writes zero totals and a zero amount due.
        RefreshInvoiceTotals()
    End Sub

    ''' <summary>
    ''' New and pending invoices can be saved, suspended and deleted; completed ones can be
    ''' updated, printed and sent.
    ''' </summary>
    Private Sub SetCommandState(isSaved As Boolean)
        btnSave.Enabled = Not isSaved
        Button2.Enabled = Not isSaved
        ' Delete also needs a stored invoice, so a new unsaved invoice cannot be deleted.
        btnDelete.Enabled = Not isSaved AndAlso Val(txtID.Text) > 0
        btnUpdate.Enabled = isSaved
        btnPrint.Enabled = isSaved
        Button3.Enabled = isSaved
        lblSet.Text = If(isSaved, "Not Allowed", "Allowed")
        ' Adding lines stays enabled in both states.
        btnAdd.Enabled = True
    End Sub

    Private Function CurrentUserId() As String
        Dim user = (lblUser.Text & "").Trim()
        ' The user label wins; the logged-in user is only used when the label is blank.
        Return If(user <> "", user, FinanceRuntimeContext.LoggedInUserId())
    End Function

    Private Function CurrentPosPointId() As Integer
        ' A POS point set at runtime wins; otherwise the configured default is used.
        Return If(FinanceRuntimeContext.CurrentPosPointId > 0, FinanceRuntimeContext.CurrentPosPointId, AppRuntimeSettings.GetDefaultPosPointId())
    End Function
#End Region

#Region "Customer, salesman, warehouse"
    Private Sub LoadAutoCompleteLists()
        Dim customers As New AutoCompleteStringCollection()
        Dim salesmen As New AutoCompleteStringCollection()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Names are right-trimmed and blank names are skipped, so the suggestions hold no
            ' empty entries.
            Using cmd As New SqlCommand("SELECT RTRIM(Name) FROM dbo.Customer WHERE LTRIM(RTRIM(ISNULL(Name,N'')))<>N''", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read() : customers.Add(rd.GetString(0)) : End While
                End Using
            End Using
            Using cmd As New SqlCommand("SELECT RTRIM(Name) FROM dbo.Salesman WHERE LTRIM(RTRIM(ISNULL(Name,N'')))<>N''", cn)
                Using rd = cmd.ExecuteReader()
                    While rd.Read() : salesmen.Add(rd.GetString(0)) : End While
                End Using
            End Using
        End Using
        ' Both boxes get the same suggest-and-append setup, each with its own list.
        For Each pair In {Tuple.Create(txtCustomerName, customers), Tuple.Create(txtSalesman, salesmen)}
            pair.Item1.AutoCompleteCustomSource = pair.Item2
            pair.Item1.AutoCompleteSource = AutoCompleteSource.CustomSource
            pair.Item1.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        Next
    End Sub

    ''' <summary>
    ''' Loads the first customer matching the condition into the header. On a new invoice the
    ''' customer's own payment method is preselected.
    ''' </summary>
    Private Function ApplyCustomer(condition As String, value As Object) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The condition is placed in the WHERE clause with @V as its value. TOP 1 with ORDER
            ' BY ID makes the lowest ID win when several customers match. A null payment method is
            ' read as 1.
            Using cmd As New SqlCommand("SELECT TOP 1 ID, RTRIM(ISNULL(CustomerID,N'')), RTRIM(ISNULL(Name,N'')), RTRIM(ISNULL(ContactNo,N'')), RTRIM(ISNULL(CustomerType,N'')), ISNULL(PaymentMethodCode,1) FROM dbo.Customer WHERE " & condition & " ORDER BY ID", cn)
                cmd.Parameters.AddWithValue("@V", value)
                Using rd = cmd.ExecuteReader()
                    ' When no row matches, the header is left untouched and False is returned.
                    If Not rd.Read() Then Return False
                    txtCID.Text = Convert.ToString(rd(0))
                    ' The stored code goes through the cash-customer helper before it is shown.
                    txtCustomerID.Text = CashCustomerHelper.GetCustomerDisplayCode(rd.GetString(1))
                    txtCustomerName.Text = rd.GetString(2)
                    txtContactNo.Text = rd.GetString(3)
                    txtCustomerType.Text = rd.GetString(4)
                    ' The customer's payment method is applied only to a new invoice and only
                    ' outside loading. A saved invoice being filled, or a reset in progress, keeps
                    ' its own method.
                    If Val(txtID.Text) <= 0 AndAlso Not _loading Then SetSelectedPaymentMethodCode(Convert.ToInt32(rd(5)))
                    Return True
                End Using
            End Using
        End Using
    End Function

    Private Sub ApplyDefaultCustomer()
        If Not _defaultCustomerId.HasValue Then
            Dim id = CompanySettingsHelper.GetDefaultCustomerId(cs)
            ' Company setting first; when it is 0 or less, the cash customer's row ID is cached
            ' instead.
            _defaultCustomerId = If(id > 0, id, CashCustomerHelper.GetCashCustomerRowId(cs))
        End If
        ' A cached ID that no longer matches a customer leaves every customer field blank instead
        ' of stale.
        If Not ApplyCustomer("ID=@V", _defaultCustomerId.Value) Then
            For Each box As TextBox In {txtCID, txtCustomerID, txtCustomerName, txtContactNo, txtCustomerType}
                box.Text = ""
            Next
        End If
    End Sub

    ''' <summary>Selects a customer by code for callers that open a sale for a known customer.</summary>
    Public Function SelectCustomerByCode(customerCode As String) As Boolean
        ' Codes are matched trimmed on both sides, so stray spaces in the argument or the column
        ' don't prevent a match.
        Return ApplyCustomer("RTRIM(CustomerID)=@V", (customerCode & "").Trim())
    End Function

    Private Sub CustomerBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCustomerID.KeyDown, txtCustomerName.KeyDown, txtContactNo.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        ' The key press is suppressed so Enter does not reach the box itself.
        e.SuppressKeyPress = True
        Dim box = DirectCast(sender, TextBox)
        Dim value = box.Text.Trim()
        ' Enter in an empty or read-only box does nothing and shows no message.
        If value = "" OrElse box.ReadOnly Then Return
        Dim found As Boolean
        If box Is txtCustomerID Then
            ' A typed cash-customer code is swapped for the configured cash customer's code before
            ' the search.
            found = ApplyCustomer("RTRIM(CustomerID)=@V", If(CashCustomerHelper.IsCashCustomerCode(value), CashCustomerHelper.GetCashCustomerCode(cs), value))
        ElseIf box Is txtContactNo Then
            ' A phone number matches either of the customer's two contact numbers.
            found = ApplyCustomer("(RTRIM(ContactNo)=@V OR RTRIM(ISNULL(ContactNo2,N''))=@V)", value)
        Else
            ' An exact name is tried first, then a partial match. For "Ali", a customer named
            ' exactly "Ali" wins over "Ali Hassan", whatever their IDs.
            found = ApplyCustomer("RTRIM(Name)=@V", value) OrElse ApplyCustomer("Name LIKE @V", "%" & value & "%")
        End If
        If found Then
            ' After a match, focus moves straight to product entry.
            txtProductCode.Focus()
        Else
            MessageBox.Show("لم يتم العثور على العميل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Function ApplySalesman(condition As String, value As Object) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' TOP 1 ordered by name picks the alphabetically first salesman among those matching.
            Using cmd As New SqlCommand("SELECT TOP 1 SM_ID, RTRIM(ISNULL(Salesman_ID,N'')), RTRIM(ISNULL(Name,N'')) FROM dbo.Salesman s WHERE " & condition & " ORDER BY Name", cn)
                cmd.Parameters.AddWithValue("@V", value)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return False
                    txtSM_ID.Text = Convert.ToString(rd(0))
                    txtSalesmanID.Text = rd.GetString(1)
                    txtSalesman.Text = rd.GetString(2)
                    Return True
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The saved default salesman, or the first active seller by name when none is saved or the
    ''' saved one is no longer a seller (the same rule as the settings combo).
    ''' </summary>
    Private Sub ApplyDefaultSalesman()
        ' A seller counts only with a non-blank name that also passes the active-seller filter.
        ' The filter is applied both to the saved ID and to the fallback.
        Dim activeSeller = "LTRIM(RTRIM(ISNULL(s.Name,N'')))<>N'' AND " & EmployeeHelper.ActiveSellerFilterSql("s")
        If Not _defaultSalesmanId.HasValue Then _defaultSalesmanId = AppRuntimeSettings.GetDefaultSalesmanId()
        ' The saved ID is tried only when it is above 0. The fallback filter has no @V, so the 0
        ' passed there is unused and the first active seller by name is taken.
        If (_defaultSalesmanId.Value > 0 AndAlso ApplySalesman("SM_ID=@V AND " & activeSeller, _defaultSalesmanId.Value)) OrElse
           ApplySalesman(activeSeller, 0) Then Return
        ' With no active seller at all, the salesman fields are blanked.
        txtSM_ID.Text = ""
        txtSalesmanID.Text = ""
        txtSalesman.Text = ""
    End Sub

    Private Sub SalesmanBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSalesmanID.KeyDown, txtSalesman.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        Dim value = DirectCast(sender, TextBox).Text.Trim()
        If value = "" Then Return
        ' Enter in the ID box matches the salesman code; Enter in the name box needs an exact
        ' trimmed name, with no partial match unlike customers.
        If ApplySalesman(If(sender Is txtSalesmanID, "RTRIM(Salesman_ID)=@V", "RTRIM(Name)=@V"), value) Then
            txtProductCode.Focus()
        Else
            MessageBox.Show("لم يتم العثور على المندوب.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the warehouse list after the defaults changed. An invoice with lines keeps its
    ''' warehouse; an empty one moves to the default sale warehouse.
    ''' </summary>
    Public Sub RefreshWarehouseSelectionFromDefaults()
        ' The current warehouse is kept only when the invoice has lines. Nothing here sends an
        ' empty invoice to the default below.
        Dim keepId = If(DataGridView1.Rows.Count > 0, WarehouseHelper.GetSelectedWarehouseId(cmbstore), Nothing)
        ' The name is read before the reload so the kept warehouse can be selected again.
        Dim keepName = WarehouseHelper.GetSelectedWarehouseName(cmbstore)
        ' forceRefresh makes the combo reload even if it already holds a list.
        WarehouseHelper.LoadWarehousesIntoCombo(cmbstore, cs, forceRefresh:=True)
        If keepId.HasValue Then
            WarehouseHelper.SelectWarehouseInCombo(cmbstore, keepId, keepName)
        Else
            WarehouseHelper.SelectDefaultWarehouseInCombo(cmbstore, cs, WarehouseHelper.WarehouseDefaultRoleSale)
        End If
    End Sub

    ''' <summary>Selects the warehouse saved on the loaded invoice.</summary>
    Public Sub LoadCurrentInvoiceStore()
        ' Unsaved invoices have no stored warehouse, so this does nothing for them.
        If Val(txtID.Text) <= 0 Then Return
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT StoreID, RTRIM(ISNULL(StoreName,N'')) FROM dbo.InvoiceInfo WHERE Inv_ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", CInt(Val(txtID.Text)))
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return
                    ' The combo is bound first if it has no data source yet, so there is something
                    ' to select.
                    If cmbstore.DataSource Is Nothing Then WarehouseHelper.LoadWarehousesIntoCombo(cmbstore, cs)
                    ' A null StoreID is passed as Nothing together with the stored name.
                    WarehouseHelper.SelectWarehouseInCombo(cmbstore, If(rd.IsDBNull(0), CType(Nothing, Integer?), Convert.ToInt32(rd(0))), rd.GetString(1))
                End Using
            End Using
        End Using
    End Sub
#End Region

#Region "Item entry"
    Private Sub ClearEntry()
        ' Clearing cmbUnit with _entryUnits set to Nothing below leaves nothing for the unit
        ' handler to act on until the next product.
        For Each box As TextBox In {txtProductID, txtProductCode, txtProductName, txtBarcode, txtCostPrice, txtSellingPrice, txtVAT}
            box.Text = ""
        Next
        ' Each entry starts at quantity 1 and no discount.
        txtQty.Text = "1"
        txtDiscountPer.Text = "0"
        cmbUnit.Items.Clear()
        cmbExpiry.Items.Clear()
        _entryUnits = Nothing
        dgw.Visible = False
    End Sub

    ''' <summary>
    ''' Puts a product on the entry line. Prices are the card prices of the large unit; the line
    ''' takes the price of the chosen unit. An expiry text "MM/yyyy" is preselected when it is in
    ''' the product's stock, otherwise the earliest expiry is.
    ''' </summary>
    Private Sub SetEntryProduct(productId As Integer, productCode As String, productName As String, barcode As String, largeCost As Decimal, largePrice As Decimal, expiryText As String, unitLevel As Integer)
        txtProductID.Text = productId.ToString()
        txtProductCode.Text = productCode
        txtProductName.Text = productName
        txtBarcode.Text = barcode
        ' Stored before the units are loaded and the unit chosen, because choosing the unit
        ' derives the line's price and cost from these.
        _entryLargeCost = largeCost
        _entryLargePrice = largePrice
        _entryUnits = ProductUnitHelper.LoadProductUnitInfo(productId)
        cmbUnit.Items.Clear()
        ' All three levels are always listed, so combo index = level − 1.
        For level As Integer = 1 To 3
            cmbUnit.Items.Add(ProductUnitHelper.GetUnitNameByLevel(_entryUnits, level))
        Next
        ' A level of 0 or outside 1–3 falls back to the product's default sales unit. Setting
        ' SelectedIndex fires cmbUnit_SelectedIndexChanged, which fills price and cost.
        Dim level0 = If(unitLevel >= 1 AndAlso unitLevel <= 3, unitLevel, ProductUnitHelper.LevelStringToInt(_entryUnits.DefaultSalesUnit))
        cmbUnit.SelectedIndex = level0 - 1
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ISNULL(VAT,0) FROM dbo.Product WHERE PID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", productId)
                ' A product row with no VAT counts as 0, and so does a missing product, because
                ' ExecuteScalar then returns Nothing.
                txtVAT.Text = Convert.ToDecimal(If(cmd.ExecuteScalar(), 0D)).ToString("0.##")
            End Using
        End Using
        cmbExpiry.Items.Clear()
        ' Only products that require an expiry get the expiry list; others leave it empty, and the
        ' line then stores an empty expiry.
        If ProductUnitHelper.ProductRequiresExpiry(productId) Then
            ' Stock in the selected warehouse is used. Only dated batches with a positive quantity
            ' are listed, as MM/yyyy.
            For Each row In StockMovementHelper.GetStockExpiryBalances(cs, productId, "", WarehouseHelper.GetSelectedWarehouseId(cmbstore))
                If row.ExpiryDate IsNot DBNull.Value AndAlso row.Qty > 0D Then cmbExpiry.Items.Add(Convert.ToDateTime(row.ExpiryDate).ToString("MM/yyyy"))
            Next
            Dim wanted = (expiryText & "").Trim()
            ' A requested expiry with no stock is still offered, placed first.
            If wanted <> "" AndAlso Not cmbExpiry.Items.Contains(wanted) Then cmbExpiry.Items.Insert(0, wanted)
            ' IndexOf gives −1 when the wanted text is blank or absent, and Max turns that into 0,
            ' the first listed item.
            If cmbExpiry.Items.Count > 0 Then cmbExpiry.SelectedIndex = Math.Max(0, cmbExpiry.Items.IndexOf(wanted))
        End If
        ' The entry discount starts at the product's offer percent. This runs after the price is
        ' set, because amount offers are divided by the large-unit price.
        txtDiscountPer.Text = PromotionDiscountPercent(productId).ToString("0.##")
        dgw.Visible = False
    End Sub

    ''' <summary>Unit price and cost of the entry line for its selected unit.</summary>
    Private Sub cmbUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUnit.SelectedIndexChanged
        If _entryUnits Is Nothing OrElse cmbUnit.SelectedIndex < 0 Then Return
        Dim level = cmbUnit.SelectedIndex + 1
        ' The large-unit card price is converted to the chosen level, then the per-unit extra for
        ' that level is added.
        Dim price = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(_entryUnits, _entryLargePrice, "Large", level) +
                    SalesPricingPolicy.GetSaleUnitExtra(cs, CInt(Val(txtProductID.Text)), level)
        ' Price is shown to 2 decimals and cost to 4.
        txtSellingPrice.Text = Math.Round(price, 2).ToString("0.00")
        txtCostPrice.Text = Math.Round(ProductUnitHelper.ConvertCostPriceFromDefaultPurchaseUnitByLevel(_entryUnits, _entryLargeCost, level), 4).ToString("0.####")
    End Sub

    ''' <summary>
    ''' The discount percent of the active offer on the product or its category, if the offer
    ''' tables exist. Amount and gift offers are turned into the percent that gives the same
    ''' price per box.
    ''' </summary>
    Private Function PromotionDiscountPercent(productId As Integer) As Decimal
        ' Any failure, including a missing table or column, is swallowed and yields 0.
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Without the offer table, an empty result with the same columns is returned, so
                ' Read fails and the result is 0. Otherwise the newest active offer in its date
                ' range wins, whether it lists the product or covers its category.
                Using cmd As New SqlCommand("IF OBJECT_ID('dbo.FenvizoPromotion','U') IS NULL SELECT TOP 0 N'' Kind, CAST(0 AS decimal(18,4)) Discount, 0 BuyQty, 0 GiftQty ELSE
SELECT TOP 1 o.Kind, o.Discount, o.BuyQty, o.GiftQty FROM dbo.FenvizoPromotion o JOIN dbo.Product p ON p.PID=@ID
LEFT JOIN dbo.SubCategory sc ON sc.ID=p.SubCategoryID
WHERE o.IsActive=1 AND CAST(GETDATE() AS date) BETWEEN o.StartsOn AND o.EndsOn
AND ((o.Scope=N'Category' AND o.CategoryID=sc.CategoryID) OR EXISTS(SELECT 1 FROM dbo.FenvizoPromotionProduct pp WHERE pp.PromotionID=o.PromotionID AND pp.ProductID=@ID))
ORDER BY o.PromotionID DESC", cn)
                    cmd.Parameters.AddWithValue("@ID", productId)
                    Using rd = cmd.ExecuteReader()
                        If Not rd.Read() Then Return 0D
                        Dim discount = Convert.ToDecimal(rd(1))
                        Select Case Convert.ToString(rd(0))
                            ' Percent offers are capped at 100.
                            Case "Percent" : Return Math.Min(100D, discount)
                            ' An amount off is stated as a percent of the large-unit price. For
                            ' example, 5 off a price of 50 gives 10. A zero price gives 0.
                            Case "Amount" : Return If(_entryLargePrice > 0D, Math.Min(100D, Math.Round(discount * 100D / _entryLargePrice, 4)), 0D)
                            ' For gift offers, buy 10 get 2 gives 2 × 100 / 12 = 16.6667. Max(1,
                            ' …) keeps the divisor positive when both quantities are 0.
                            Case "Gift" : Return Math.Round(Convert.ToDecimal(rd(3)) * 100D / Math.Max(1D, Convert.ToDecimal(rd(2)) + Convert.ToDecimal(rd(3))), 4)
                        End Select
                    End Using
                End Using
            End Using
        Catch
        End Try
        ' Also reached for an offer kind other than the three handled.
        Return 0D
    End Function

    ''' <summary>Card data of the product whose code, card barcode, short code or listed barcode matches.</summary>
    Private Function FindProductRow(condition As String, value As Object) As DataRow
        Dim table As New DataTable()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' At most 50 visible products, ordered by name. Other code reads code, name and price
            ' by position 1, 2 and 3. The balance sums movements in the selected warehouse, or in
            ' all warehouses when none is selected.
            Using cmd As New SqlCommand("SELECT TOP 50 p.PID, RTRIM(ISNULL(p.ProductCode,N'')) AS [الكود], " & AppRuntimeSettings.ProductDisplayNameSql("p") & " AS [الصنف], ISNULL(p.SellingPrice,0) AS [السعر], " &
                                        "(SELECT ISNULL(SUM(m.SignedQty),0) FROM dbo.StockMovement m WHERE m.ProductID=p.PID AND (@W IS NULL OR m.WarehouseID=@W)) AS [الرصيد], RTRIM(ISNULL(p.Barcode,N'')) AS Barcode, ISNULL(p.CostPrice,0) AS CostPrice " &
                                        "FROM dbo.Product p WHERE " & ProductDealingHelper.ProductVisibleSql("p") & " AND (" & condition & ") ORDER BY 3", cn)
                cmd.Parameters.AddWithValue("@V", value)
                ' No selected warehouse sends NULL, which turns off the warehouse filter in the
                ' balance subquery.
                cmd.Parameters.Add("@W", SqlDbType.Int).Value = If(WarehouseHelper.GetSelectedWarehouseId(cmbstore), CObj(DBNull.Value))
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(table)
                End Using
            End Using
        End Using
        ' Only LIKE searches bind the dropdown grid; exact lookups leave its rows as they were.
        If condition.Contains("LIKE") Then
            dgw.DataSource = table
            dgw.Columns("PID").Visible = False
            dgw.Columns("Barcode").Visible = False
            dgw.Columns("CostPrice").Visible = False
        End If
        ' The first row by name is returned, or Nothing when nothing matched.
        Return If(table.Rows.Count > 0, table.Rows(0), Nothing)
    End Function

    Private Sub UseProductRow(row As DataRow)
        ' The card cost and price are passed as large-unit values, and unit level 0 selects the
        ' default sales unit.
        SetEntryProduct(Convert.ToInt32(row("PID")), Convert.ToString(row(1)), Convert.ToString(row(2)), Convert.ToString(row("Barcode")),
                        Convert.ToDecimal(row("CostPrice")), Convert.ToDecimal(row(3)), "", 0)
        ' Focus goes to quantity with its text selected, so typing replaces the default 1.
        txtQty.Focus()
        txtQty.SelectAll()
    End Sub

    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        Dim code = txtProductCode.Text.Trim()
        ' Enter on an empty code box jumps to the payment box once the invoice has lines.
        If code = "" Then
            If DataGridView1.Rows.Count > 0 Then txtTotalPayment.Focus()
            Return
        End If
        ' One box accepts the product code, the card barcode, the short code or any listed
        ' barcode.
        Dim row = FindProductRow("RTRIM(p.ProductCode)=@V OR RTRIM(p.Barcode)=@V OR RTRIM(ISNULL(p.ShortCode,N''))=@V OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("p", "@V"), code)
        If row Is Nothing Then
            MessageBox.Show("الصنف غير موجود.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtProductCode.SelectAll()
            Return
        End If
        UseProductRow(row)
        ' A scanned barcode is sold straight away as one unit.
        If code <> Convert.ToString(row(1)) Then AddEntryLine()
    End Sub

    Private Sub txtProductName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductName.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.SuppressKeyPress = True
                ' With the list open, Enter takes the highlighted row; otherwise Enter runs a new
                ' name search.
                If dgw.Visible AndAlso dgw.CurrentRow IsNot Nothing Then
                    UseProductRow(DirectCast(dgw.CurrentRow.DataBoundItem, DataRowView).Row)
                ElseIf txtProductName.Text.Trim() <> "" Then
                    ' The search pattern is built from the typed text and matched against both
                    ' name columns.
                    FindProductRow("p.ProductName LIKE @V OR ISNULL(p.product_name_ar,N'') LIKE @V", ProductSearchHelper.BuildProductLookupSearchPattern(txtProductName.Text.Trim()))
                    ' The list is placed just under the entry panel, right-aligned to it, and kept
                    ' from going off the left edge.
                    dgw.Location = New Point(Math.Max(0, pnlEntry.Right - dgw.Width), pnlEntry.Bottom)
                    dgw.Visible = dgw.Rows.Count > 0
                End If
            Case Keys.Down
                ' Down arrow moves focus into the open list so its rows can be picked with the
                ' keyboard.
                If dgw.Visible Then dgw.Focus()
        End Select
    End Sub

    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter AndAlso dgw.CurrentRow IsNot Nothing Then
            e.SuppressKeyPress = True
            UseProductRow(DirectCast(dgw.CurrentRow.DataBoundItem, DataRowView).Row)
        End If
    End Sub

    Private Sub dgw_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellDoubleClick
        ' A double click on the header row gives index −1 and is ignored.
        If e.RowIndex >= 0 Then UseProductRow(DirectCast(dgw.Rows(e.RowIndex).DataBoundItem, DataRowView).Row)
    End Sub

    Private Sub EntryBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtQty.KeyDown, txtSellingPrice.KeyDown, txtDiscountPer.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        ' Enter in quantity, price or discount adds the line, just like the add button.
        AddEntryLine()
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        AddEntryLine()
    End Sub

    ''' <summary>Receives a row picked on the current-stock screen.</summary>
    Public Sub LoadSelectedSaleProduct(productId As Integer, productCode As String, productName As String, barcode As String, costPrice As Decimal, sellingPrice As Decimal, sellingPrice2 As Decimal, expiryText As String)
        ' Level 0 lets the product's default sales unit apply, and the two extra price arguments
        ' are not used.
        SetEntryProduct(productId, productCode, productName, barcode, costPrice, sellingPrice, expiryText, 0)
    End Sub

    ''' <summary>
    ''' Receives a product from the sales lookup and adds it as a line in the given unit level (0
    ''' for the product's default sales unit) or the unit named.
    ''' </summary>
    Public Sub AddSelectedSaleProductToGrid(productId As Integer, productCode As String, productName As String, barcode As String, costPrice As Decimal, sellingPrice As Decimal, sellingPrice2 As Decimal, expiryText As String, qty As Decimal, unitLevel As Integer, unitName As String)
        SetEntryProduct(productId, productCode, productName, barcode, costPrice, sellingPrice, expiryText, unitLevel)
        ' A unit name that matches one of the three listed units overrides the level.
        If (unitName & "").Trim() <> "" AndAlso cmbUnit.Items.Contains(unitName.Trim()) Then cmbUnit.SelectedItem = unitName.Trim()
        ' The quantity is written after the unit is set, because SetEntryProduct does not touch
        ' it.
        txtQty.Text = qty.ToString("0.####")
        AddEntryLine()
    End Sub

    ''' <summary>
    ''' Checks the entry line (product in use, quantity, price floor, discount limit) and adds it
    ''' to the grid, merging with an equal line of the same product, unit, expiry and price.
    ''' </summary>
    Friend Function AddEntryLine() As Boolean
        Dim productId = CInt(Val(txtProductID.Text))
        ' Without a product or a unit, nothing is added and focus returns to the code box.
        If productId <= 0 OrElse cmbUnit.SelectedIndex < 0 Then
            txtProductCode.Focus()
            Return False
        End If
        ' Val reads non-numeric text as 0, so a blank quantity fails the check below.
        Dim qty = CDec(Val(txtQty.Text)), price = CDec(Val(txtSellingPrice.Text)), discountPer = CDec(Val(txtDiscountPer.Text))
        Dim unitCost = CDec(Val(txtCostPrice.Text))
        ' The checks run in order and only the first problem is reported. An empty block reason
        ' means the product may be sold.
        Dim problem = ProductDealingHelper.GetProductBlockReason(cs, productId)
        If problem = "" AndAlso qty <= 0D Then problem = "أدخل كمية صحيحة."
        If problem = "" AndAlso Not AppRuntimeSettings.IsSalesPriceAllowed(price, unitCost, AppRuntimeSettings.GetSalesMinimumPriceMode()) Then
            ' The message shows the lowest allowed price for the current cost and minimum-price
            ' mode.
            problem = "سعر البيع أقل من الحد المسموح (" & AppRuntimeSettings.NormalizeSalesPrice(price, unitCost, AppRuntimeSettings.GetSalesMinimumPriceMode()).ToString("0.00") & ")."
        End If
        ' And binds tighter than OrElse. A discount fails when it is negative, or when it is above
        ' both the offer percent and the product's limit. With a limit of 5 and an offer of 10, a
        ' discount of 8 passes.
        If problem = "" AndAlso (discountPer < 0D OrElse discountPer > PromotionDiscountPercent(productId) AndAlso discountPer > SalesPricingPolicy.LoadProductSalePolicy(cs, productId).DiscountLimit) Then
            problem = "نسبة الخصم أكبر من المسموح للصنف (" & SalesPricingPolicy.LoadProductSalePolicy(cs, productId).DiscountLimit.ToString("0.##") & "%)."
        End If
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' A zero price can still be added, but only after a Yes when the warning setting is on.
        If price = 0D AndAlso AppRuntimeSettings.GetWarnOnZeroSalesPrice() AndAlso
           MessageBox.Show("سعر البيع صفر. إضافة الصنف؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return False

        Dim level = cmbUnit.SelectedIndex + 1
        ' No selected expiry is stored as an empty string, which is what the merge test compares.
        Dim expiry = If(cmbExpiry.SelectedItem, "").ToString()
        ' Lines merge only when product, unit level, expiry, price and discount percent all match.
        ' A different price or discount starts a new line.
        Dim existing = DataGridView1.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(
            Function(r) CInt(Val(r.Cells("colPID").Value)) = productId AndAlso CInt(Val(r.Cells("colUnitLevel").Value)) = level AndAlso
                        Convert.ToString(r.Cells("colExpiry").Value) = expiry AndAlso CDec(Val(r.Cells("colPrice").Value)) = price AndAlso
                        CDec(Val(r.Cells("colDiscountPer").Value)) = discountPer)
        If existing IsNot Nothing Then
            Dim oldQty = CDec(Val(existing.Cells("colQty").Value))
            ' The quantities are added, for example 2 + 1 = 3, and the line's amounts are
            ' recomputed.
            existing.Cells("colQty").Value = oldQty + qty
            RecalculateLine(existing)
            AuditLine("تعديل", existing, "الكمية: " & oldQty.ToString("0.####"), "الكمية: " & (oldQty + qty).ToString("0.####"))
        Else
            ' The stored unit quantity is the factor from the chosen unit to the small unit, and
            ' the base price is the entry price.
            Dim index = AddLine(txtProductCode.Text.Trim(), txtProductName.Text.Trim(), txtBarcode.Text.Trim(), unitCost, price, qty, discountPer, CDec(Val(txtVAT.Text)),
                                productId, expiry, cmbUnit.Text, ProductUnitHelper.GetFactorToSmall(_entryUnits, level), price, level)
            AuditLine("إضافة", DataGridView1.Rows(index), "", "")
        End If
        ' The entry line is cleared only after a successful add, so a rejected entry stays for
        ' correction.
        ClearEntry()
        RefreshInvoiceTotals()
        txtProductCode.Focus()
        Return True
    End Function

    Private Sub btnLookup_Click(sender As Object, e As EventArgs) Handles btnLookup.Click
        Using lookup As New frmProductSalesLookup()
            lookup.TargetSalesForm = Me
            ' The lookup starts filtered on this screen's warehouse.
            lookup.SetWarehouseFilterContext(WarehouseHelper.GetSelectedWarehouseId(cmbstore), WarehouseHelper.GetSelectedWarehouseName(cmbstore))
            lookup.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnProductInfo_Click(sender As Object, e As EventArgs) Handles btnProductInfo.Click
        Dim productId = CInt(Val(txtProductID.Text))
        ' Without a product on the entry line, the selected grid line's product is shown.
        If productId <= 0 AndAlso DataGridView1.CurrentRow IsNot Nothing Then productId = CInt(Val(DataGridView1.CurrentRow.Cells("colPID").Value))
        If productId <= 0 Then Return
        Using info As New frmSalesProductInfo()
            info.LoadProduct(productId, WarehouseHelper.GetSelectedWarehouseId(cmbstore), WarehouseHelper.GetSelectedWarehouseName(cmbstore))
            info.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnLegacyInvoices_Click(sender As Object, e As EventArgs) Handles btnLegacyInvoices.Click
        Dim found = frmLegacySalesInvoices.FindCustomerInvoices(txtCustomerName.Text, {txtContactNo.Text})
        ' Matching legacy invoices are passed by number; with none found, the screen opens empty.
        Dim screen = If(found.Count > 0, New frmLegacySalesInvoices(txtCustomerName.Text, found.Select(Function(i) Convert.ToString(i("no")))), New frmLegacySalesInvoices())
        screen.Show(Me)
    End Sub

    ''' <summary>Picks from the current-stock screen, which sends the row back to this screen.</summary>
    Private Sub btnStock_Click(sender As Object, e As EventArgs) Handles btnStock.Click
        ' This makes this screen the one GetActiveSalesForm returns while it stays visible.
        _lastActiveSalesForm = Me
        Dim stock As New frmCurrentStock()
        stock.lblSet.Text = "Billing"
        stock.Show()
    End Sub

    ''' <summary>
    ''' Opens a WhatsApp order as a new sale once this PC holds it: the registered customer, the
    ''' lines in small units and home delivery when the order asks for it. The order's problems
    ''' (lines without a card or balance) are shown.
    ''' </summary>
    Public Function LoadWhatsAppOrderDraft(orderId As Integer) As Boolean
        Dim message = ""
        ' The order is claimed before anything changes; if the claim fails, the current invoice is
        ' left as it is.
        If Not WhatsAppOrderClaimHelper.TryClaimOrder(cs, orderId, CurrentUserId(), message) Then
            MessageBox.Show(message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Dim draft = WhatsAppOrderInbox.LoadInvoiceDraft(cs, orderId)
        ' The reset releases any earlier claim and zeroes PendingWhatsAppOrderId, so the new order
        ' ID is stored only after it.
        ResetInvoice()
        PendingWhatsAppOrderId = orderId
        ' An unknown customer code leaves the default customer from the reset.
        If draft.CustomerCode <> "" Then SelectCustomerByCode(draft.CustomerCode)
        ' Code 2 is home delivery.
        If draft.Delivery Then SetSelectedPaymentMethodCode(2)
        For Each item In draft.Items
            ' Items without a visible product card are skipped here. The draft's problem list is
            ' shown afterwards.
            Dim card = FindProductRow("p.PID=@V", item.ProductID)
            ' Each item is added at unit level 3 with the order's base quantity and the card
            ' price.
            If card IsNot Nothing Then AddSelectedSaleProductToGrid(item.ProductID, item.ProductCode, Convert.ToString(card(2)), Convert.ToString(card("Barcode")), Convert.ToDecimal(card("CostPrice")), Convert.ToDecimal(card(3)), 0D, "", item.BaseQty, 3, "")
        Next
        WhatsAppOrderInbox.MarkOpened(cs, orderId, CurrentUserId())
        If draft.Problems.Count > 0 Then MessageBox.Show(String.Join(vbCrLf, draft.Problems), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return True
    End Function

    ''' <summary>Buttons for the products marked as quick items, when the setting shows them.</summary>
    Friend Sub LoadQuickItems()
        ' The strip is created once and added to the form. The entry panel and both grids are then
        ' raised again, so they stay in front of it.
        If _quickItems Is Nothing Then
            _quickItems = New FlowLayoutPanel() With {.Dock = DockStyle.Top, .AutoSize = True, .RightToLeft = RightToLeft.Yes}
            Controls.Add(_quickItems)
            _quickItems.BringToFront()
            pnlEntry.BringToFront()
            DataGridView1.BringToFront()
            dgw.BringToFront()
        End If
        _quickItems.Controls.Clear()
        ' Old buttons are removed even when the setting now hides the strip.
        _quickItems.Visible = AppRuntimeSettings.GetSalesQuickItemsEnabled()
        If Not _quickItems.Visible Then Return
        Dim level = AppRuntimeSettings.GetSalesQuickItemUnitLevel()
        Dim table = New DataTable()
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' If the quick-item column is missing, no query runs and the table stays empty.
            ' Otherwise up to 40 usable products are listed, ordered by name.
            Using adapter As New SqlDataAdapter("IF COL_LENGTH('dbo.Product','IsQuickItem') IS NOT NULL SELECT TOP 40 PID, RTRIM(ISNULL(ProductCode,N'')) Code, " & AppRuntimeSettings.ProductDisplayNameSql("Product") & " Name, RTRIM(ISNULL(Barcode,N'')) Barcode, ISNULL(CostPrice,0) Cost, ISNULL(SellingPrice,0) Price FROM dbo.Product WHERE IsQuickItem=1 AND " & ProductDealingHelper.ProductUsableSql("Product") & " ORDER BY 3", cn)
                adapter.Fill(table)
            End Using
        End Using
        For Each row As DataRow In table.Rows
            Dim item = row
            Dim b As New Button() With {.Text = Convert.ToString(item("Name")), .AutoSize = True}
            ' Each button adds one unit of its own product, at the configured unit level, through
            ' the same checks as any line.
            AddHandler b.Click, Sub() AddSelectedSaleProductToGrid(CInt(item("PID")), CStr(item("Code")), CStr(item("Name")), CStr(item("Barcode")), CDec(item("Cost")), CDec(item("Price")), 0D, "", 1D, level, "")
            _quickItems.Controls.Add(b)
        Next
    End Sub
#End Region

#Region "Lines and totals"
    Private Function AddLine(code As String, name As String, barcode As String, cost As Decimal, price As Decimal, qty As Decimal, discountPer As Decimal, vatPer As Decimal,
                             productId As Integer, expiryText As String, unitName As String, unitQty As Decimal, basePrice As Decimal?, unitLevel As Integer) As Integer
        ' The row is added empty and filled cell by cell, then its amounts are computed.
        Dim index = DataGridView1.Rows.Add()
        Dim row = DataGridView1.Rows(index)
        row.Cells("colCode").Value = code
        row.Cells("colName").Value = name
        row.Cells("colBarcode").Value = barcode
        row.Cells("colCost").Value = cost
        row.Cells("colPrice").Value = price
        row.Cells("colQty").Value = qty
        row.Cells("colDiscountPer").Value = discountPer
        row.Cells("colVATPer").Value = vatPer
        row.Cells("colPID").Value = productId
        row.Cells("colExpiry").Value = expiryText
        row.Cells("colUnit").Value = unitName
        ' A unit quantity of 0 or less is stored as 1.
        row.Cells("colUnitQty").Value = If(unitQty > 0D, unitQty, 1D)
        ' No base price leaves the cell empty.
        row.Cells("colBasePrice").Value = If(basePrice.HasValue, CObj(basePrice.Value), Nothing)
        row.Cells("colUnitLevel").Value = unitLevel
        RecalculateLine(row)
        Return index
    End Function

    ''' <summary>
    ''' Amount = price × qty, discount on the amount, VAT on the amount after discount; the
    ''' margin is the line total less the cost of the sold units.
    ''' </summary>
    Private Shared Sub RecalculateLine(row As DataGridViewRow)
        ' For price 12.50, qty 3, 10% discount and 14% VAT: amount 37.50, discount 3.75, VAT of
        ' 33.75 is 4.725, which rounds half-even to 4.72. Total is 38.47; with a cost of 10, the
        ' margin is 38.47 − 30 = 8.47.
        Dim price = CDec(Val(row.Cells("colPrice").Value)), qty = CDec(Val(row.Cells("colQty").Value))
        Dim amount = Math.Round(price * qty, 2)
        Dim discount = Math.Round(amount * CDec(Val(row.Cells("colDiscountPer").Value)) / 100D, 2)
        Dim vat = Math.Round((amount - discount) * CDec(Val(row.Cells("colVATPer").Value)) / 100D, 2)
        Dim total = amount - discount + vat
        row.Cells("colAmount").Value = amount
        row.Cells("colDiscount").Value = discount
        row.Cells("colVAT").Value = vat
        row.Cells("colTotal").Value = total
        ' The margin compares the line total, VAT included, with the unit cost times quantity.
        row.Cells("colMargin").Value = Math.Round(total - CDec(Val(row.Cells("colCost").Value)) * qty, 2)
    End Sub

    ''' <summary>Adds a line read back from a saved invoice, with its stored amounts.</summary>
    Public Sub LoadSavedSalesInvoiceLine(productCode As String, productName As String, barcode As String, costPrice As Decimal, sellingPrice As Decimal, margin As Decimal,
                                         qty As Decimal, amount As Decimal, discountPer As Decimal, discount As Decimal, vatPer As Decimal, vat As Decimal, totalAmount As Decimal,
                                         productId As Integer, expiryText As String, unitName As String, unitQty As Decimal, saleBasePrice As Decimal?, savedUnitLevel As Integer)
        Dim level = savedUnitLevel
        ' A level outside 1–3 is worked out from the saved unit name and unit quantity.
        If level < 1 OrElse level > 3 Then level = ProductUnitHelper.ResolveSavedSalesUnitLevel(ProductUnitHelper.LoadProductUnitInfo(productId), unitName, unitQty, savedUnitLevel)
        Dim row = DataGridView1.Rows(AddLine(productCode, productName, barcode, costPrice, sellingPrice, qty, discountPer, vatPer, productId, expiryText, unitName, unitQty, saleBasePrice, level))
        ' The stored amounts replace the ones AddLine just computed, so a reopened invoice shows
        ' exactly what was saved.
        row.Cells("colAmount").Value = amount
        row.Cells("colDiscount").Value = discount
        row.Cells("colVAT").Value = vat
        row.Cells("colTotal").Value = totalAmount
        row.Cells("colMargin").Value = margin
    End Sub

    Private Sub DataGridView1_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles DataGridView1.CellBeginEdit
        ' The cell's old text is kept in the row's Tag, so CellEndEdit can restore it and record
        ' it in the audit.
        DataGridView1.Rows(e.RowIndex).Tag = Convert.ToString(DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
    End Sub

    ''' <summary>Quantity, price and discount edits in the grid, checked like a new line.</summary>
    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        Dim row = DataGridView1.Rows(e.RowIndex)
        Dim column = DataGridView1.Columns(e.ColumnIndex).Name
        Dim oldText = Convert.ToString(row.Tag)
        Dim productId = CInt(Val(row.Cells("colPID").Value))
        ' Val reads whatever was typed; non-numeric text becomes 0.
        Dim value = CDec(Val(row.Cells(column).Value))
        Dim problem = ""
        If column = "colQty" AndAlso value <= 0D Then problem = "أدخل كمية صحيحة."
        If column = "colPrice" AndAlso Not AppRuntimeSettings.IsSalesPriceAllowed(value, CDec(Val(row.Cells("colCost").Value)), AppRuntimeSettings.GetSalesMinimumPriceMode()) Then problem = "سعر البيع أقل من الحد المسموح."
        ' Unlike AddEntryLine, a grid discount is checked only against the product's limit, not
        ' the offer percent.
        If column = "colDiscountPer" AndAlso (value < 0D OrElse value > SalesPricingPolicy.LoadProductSalePolicy(cs, productId).DiscountLimit) Then problem = "نسبة الخصم أكبر من المسموح للصنف."
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' A rejected edit puts the old value back and skips recalculation and audit.
            row.Cells(column).Value = CDec(Val(oldText))
            Return
        End If
        RecalculateLine(row)
        ' An audit entry is written only when the text actually changed.
        If oldText <> Convert.ToString(row.Cells(column).Value) Then AuditLine("تعديل", row, DataGridView1.Columns(e.ColumnIndex).HeaderText & ": " & oldText, DataGridView1.Columns(e.ColumnIndex).HeaderText & ": " & Convert.ToString(row.Cells(column).Value))
        RefreshInvoiceTotals()
    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        If e.KeyCode <> Keys.Delete OrElse DataGridView1.CurrentRow Is Nothing Then Return
        e.Handled = True
        Dim row = DataGridView1.CurrentRow
        ' The default button is No, so a stray Enter keeps the line.
        If MessageBox.Show("حذف الصنف «" & Convert.ToString(row.Cells("colName").Value) & "» من الفاتورة؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        ' The audit reads the row's cells, so it is written before the row is removed.
        AuditLine("حذف", row, "", "")
        DataGridView1.Rows.Remove(row)
        RefreshInvoiceTotals()
    End Sub

    Private Sub AuditLine(action As String, row As DataGridViewRow, oldValues As String, newValues As String)
        ' Lines of an unnumbered invoice are audited under a placeholder number.
        SalesItemAuditHelper.WriteSalesItemAudit(cs, action, CInt(Val(txtID.Text)), If(txtInvoiceNo.Text.Trim() <> "", txtInvoiceNo.Text.Trim(), "مسودة"),
            txtCustomerID.Text, txtCustomerName.Text, WarehouseHelper.GetSelectedWarehouseId(cmbstore), WarehouseHelper.GetSelectedWarehouseName(cmbstore),
            CInt(Val(row.Cells("colPID").Value)), Convert.ToString(row.Cells("colCode").Value), Convert.ToString(row.Cells("colName").Value), Convert.ToString(row.Cells("colBarcode").Value),
            Convert.ToString(row.Cells("colUnit").Value), CDec(Val(row.Cells("colUnitQty").Value)), CDec(Val(row.Cells("colQty").Value)), CDec(Val(row.Cells("colPrice").Value)),
            CDec(Val(row.Cells("colDiscountPer").Value)), CDec(Val(row.Cells("colDiscount").Value)), CDec(Val(row.Cells("colTotal").Value)), Convert.ToString(row.Cells("colExpiry").Value),
            oldValues, newValues, CurrentUserId(), PosShiftHelper.GetUserDisplayName(cs, CurrentUserId()))
    End Sub

    Private Sub Totals_TextChanged(sender As Object, e As EventArgs) Handles txtInvoiceDiscountPer.TextChanged, txtInvoiceDiscountAmount.TextChanged, txtExtraCharges.TextChanged, txtTotalPayment.TextChanged
        ' When the payment box itself changed, the flag tells the recalculation not to overwrite
        ' the typed amount.
        If Not _loading Then RefreshInvoiceTotals(sender Is txtTotalPayment)
    End Sub

    Private Sub cmbPaymentMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPaymentMethod.SelectedIndexChanged
        If _loading Then Return
        ' Changing the method drops the payment split and currency plan chosen for the previous
        ' one.
        _paymentParts = Nothing
        _currencyPlan = Nothing
        Dim code = SelectedPaymentMethodCode()
        ' Credit and contract sales start with no down payment.
        If code = 4 OrElse code = 5 Then
            _loading = True
            txtTotalPayment.Text = "0"
            _loading = False
        End If
        RefreshInvoiceTotals()
    End Sub

    Public Sub RefreshInvoiceTotals()
        RefreshInvoiceTotals(False)
    End Sub

    ''' <summary>
    ''' Grand total is the sum of the line totals; the invoice discount (percent first, else the
    ''' typed amount) comes off it and the extra charges are added to give the net. Credit and
    ''' contract sales take a typed down payment; the other methods are paid in full.
    ''' </summary>
    Private Sub RefreshInvoiceTotals(paymentTyped As Boolean)
        Dim wasLoading = _loading
        ' Writes to the totals boxes below would fire Totals_TextChanged again, so they are muted
        ' while they happen.
        _loading = True
        Try
            Dim grand = DataGridView1.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colTotal").Value)))
            Dim discountPer = CDec(Val(txtInvoiceDiscountPer.Text))
            ' A percent takes priority and its amount is written back. On 200 at 5%, 10.00 is
            ' taken off; at 0%, the typed amount is used.
            Dim discount = If(discountPer > 0D, Math.Round(grand * discountPer / 100D, 2), CDec(Val(txtInvoiceDiscountAmount.Text)))
            If discountPer > 0D Then txtInvoiceDiscountAmount.Text = discount.ToString("0.00")
            ' For example, 200 − 10 + 15 extra charges gives a net of 205.
            Dim net = Math.Round(grand - discount + CDec(Val(txtExtraCharges.Text)), 2)
            txtItemsCount.Text = DataGridView1.Rows.Count.ToString()
            txtGrandTotal.Text = grand.ToString("0.00")
            txtNetTotal.Text = net.ToString("0.00")
            Dim code = SelectedPaymentMethodCode()
            Dim paid As Decimal
            ' Mixed and foreign-currency payments with parts pay the sum of the parts, capped at
            ' the net.
            If _paymentParts IsNot Nothing AndAlso _paymentParts.Count > 0 AndAlso (code = 8 OrElse code = CurrencySaleHelper.PaymentMethodForeignCurrency) Then
                paid = Math.Min(net, PaidAmount(_paymentParts))
            ElseIf code = 4 OrElse code = 5 Then
                ' The typed down payment is clamped between 0 and the net.
                paid = Math.Min(net, Math.Max(0D, CDec(Val(txtTotalPayment.Text))))
            Else
                paid = net
            End If
            ' A typed amount above the net on a paid sale is the cash tendered; the negative due is
            ' the change.
            If Not paymentTyped Then txtTotalPayment.Text = paid.ToString("0.00")
            ' The due amount uses whatever is in the payment box. A tender of 250 on a net of 205
            ' shows −45.
            txtPaymentDue.Text = (net - CDec(Val(txtTotalPayment.Text))).ToString("0.00")
        Finally
            ' The previous value is restored rather than False, so a caller already loading keeps
            ' its suppression.
            _loading = wasLoading
        End Try
    End Sub

    Friend Function SelectedPaymentMethodCode() As Integer
        Return cmbPaymentMethod.SelectedIndex + 1
    End Function

    Public Sub SetSelectedPaymentMethodCode(paymentMethodCode As Integer)
        ' Codes outside 1 to the last name are ignored, so the current selection stays.
        If paymentMethodCode >= 1 AndAlso paymentMethodCode < PaymentMethodNames.Length Then cmbPaymentMethod.SelectedIndex = paymentMethodCode - 1
    End Sub

    ''' <summary>Selects the method by a stored payment mode text, including its older spellings.</summary>
    Public Sub ApplyPaymentMethodSelectionFromName(paymentMethodName As String)
        Dim name = (paymentMethodName & "").Trim()
        Select Case name
            ' Older spellings are mapped to the current names before lookup.
            Case "نقدا", "نقدى" : name = "نقدي"
            Case "توصيل منزلى" : name = "توصيل منزلي"
            Case "فيزا كارت", "بطاقة إئتمان" : name = "فيزا"
            Case "انستاباى" : name = "انستاباي"
        End Select
        ' An unknown name gives −1 and the empty name gives 0; both are ignored by the range
        ' check.
        SetSelectedPaymentMethodCode(Array.IndexOf(PaymentMethodNames, name))
    End Sub
#End Region

End Class
