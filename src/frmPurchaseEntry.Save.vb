Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmPurchaseEntry

    ''' <summary>
    ''' The product card prices one line implies: cost in the card's default purchase unit and
    ''' selling price per large unit.
    ''' </summary>
    Private Class CardPriceChange
        ''' <summary>
        ''' Each instance describes one product. The After values are rounded to two decimals, and
        ''' WritePurchase writes them to the product row.
        ''' </summary>
        Public ProductId As Integer
        Public CostBefore As Decimal
        Public CostAfter As Decimal
        Public SellingBefore As Decimal
        Public SellingAfter As Decimal
    End Class

    ''' <summary>
    ''' Checks and saves the invoice, then runs the after-save steps and starts a new invoice.
    ''' Returns the new ST_ID, or 0 when nothing was saved.
    ''' </summary>
    Friend Function SaveInvoice() As Integer
        ' Commits a cell still being edited, so ReadLine and the validation see the last typed
        ' value.
        DataGridView1.EndEdit()
        Dim problem As String = ValidateInvoice()
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 0
        End If

        Dim lines As New List(Of PurchaseLine)
        For Each row As DataGridViewRow In DataGridView1.Rows
            lines.Add(ReadLine(row))
        Next
        ' Totals and card price choices are worked out before the write. Any price question is
        ' therefore asked before the transaction opens.
        Dim totals = CalculateTotals()
        Dim priceChanges = ChooseCardPriceChanges(lines)
        ' The form's user label wins; the runtime context's logged-in user is used only when the
        ' label is blank.
        Dim userId As String = If(lblUser.Text.Trim() <> "", lblUser.Text.Trim(), FinanceRuntimeContext.LoggedInUserId())
        Dim invoiceNo As String = txtInvoiceNo.Text.Trim()
        Dim stockId As Integer

        Try
            ' WritePurchase rolls back on failure. The error is shown, 0 is returned, and none of
            ' the after-save steps, label printing or form reset run.
            stockId = WritePurchase(lines, totals, priceChanges, userId)
        Catch ex As Exception
            MessageBox.Show("تعذر حفظ فاتورة الشراء." & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try

        ModFunc.LogFunc(userId, "added purchase invoice '" & invoiceNo & "'")
        RunAfterSaveSteps(stockId, invoiceNo, userId)
        ' Labels are printed from DataGridView1 before NewInvoice runs.
        If chkPrintBarcodeOnSave.Checked Then frmBarcodeLabelPrinting.PrintPurchaseBarcodeLabels(Me, DataGridView1)
        MessageBox.Show("تم حفظ فاتورة الشراء رقم " & invoiceNo & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        NewInvoice()
        Return stockId
    End Function

    ''' <summary>The first reason the invoice cannot be saved, or "".</summary>
    Friend Function ValidateInvoice() As String
        ' Val turns a blank or non-numeric supplier ID into 0, which is rejected.
        If CInt(Val(txtSup_ID.Text)) <= 0 Then Return "اختر المورد أولاً."
        If txtInvoiceNo.Text.Trim() = "" Then Return "اكتب رقم الفاتورة."
        If Not WarehouseHelper.GetSelectedWarehouseId(cmbstore).HasValue Then Return "اختر المخزن."
        If DataGridView1.Rows.Count = 0 Then Return "أضف صنفًا واحدًا على الأقل."

        ' The comparison is strict. With a limit of 30 days, an invoice dated exactly 30 days ago
        ' passes, and one dated 31 days ago fails.
        Dim maxBackDays = AppRuntimeSettings.GetPurchaseMaxBackDateDays()
        If dtpDate.Value.Date < Date.Today.AddDays(-maxBackDays) Then
            Return "تاريخ الفاتورة أقدم من المسموح (" & maxBackDays & " يوم)."
        End If
        ' The full timestamp is compared. With a tolerance of 10 minutes, a date 11 minutes ahead
        ' of now is rejected.
        If dtpDate.Value > Date.Now.AddMinutes(AppRuntimeSettings.GetPurchaseFutureDateToleranceMinutes()) Then
            Return "تاريخ الفاتورة في المستقبل."
        End If

        For Each row As DataGridViewRow In DataGridView1.Rows
            Dim line = ReadLine(row)
            Dim name = Convert.ToString(row.Cells(Column3.Index).Value).Trim()
            ' Quantity plus bonus must be positive, so a line holding only bonus quantity passes.
            If line.Qty + line.BonusQty <= 0D Then Return "الصنف «" & name & "» بدون كمية."
            ' ProductRequiresExpiry is queried only for lines whose expiry text is empty.
            If line.ExpiryText = "" AndAlso ProductUnitHelper.ProductRequiresExpiry(line.ProductId) Then
                Return "الصنف «" & name & "» له صلاحية: اكتب تاريخ الصلاحية."
            End If
        Next

        ' A net total of exactly zero is allowed.
        If CalculateTotals().NetTotal < 0D Then Return "صافي الفاتورة بالسالب."

        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Invoice numbers are unique per supplier after trimming. Deleted invoices are
            ' ignored, and the same number from another supplier is allowed.
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.Stock WHERE SupplierID=@S AND LTRIM(RTRIM(InvoiceNo))=@No AND ISNULL(IsDeleted,0)=0", cn)
                cmd.Parameters.AddWithValue("@S", CInt(Val(txtSup_ID.Text)))
                cmd.Parameters.AddWithValue("@No", txtInvoiceNo.Text.Trim())
                If CInt(cmd.ExecuteScalar()) > 0 Then Return "رقم الفاتورة " & txtInvoiceNo.Text.Trim() & " مسجل من قبل لنفس المورد."
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Lines whose prices differ from the product card, kept for the card update as the purchase
    ''' setting says: always, never, or when the user agrees.
    ''' </summary>
    Private Function ChooseCardPriceChanges(lines As List(Of PurchaseLine)) As List(Of CardPriceChange)
        ' InvoiceOnly mode returns an empty list without reading any card. In other modes, the
        ' first line of each product decides its change and later lines of that product are
        ' skipped. Products with no card row are skipped.
        Dim changes As New List(Of CardPriceChange)
        Dim mode = AppRuntimeSettings.GetPurchaseProductCardUpdateMode()
        If mode = ProductCardUpdateMode.InvoiceOnly Then Return changes
        For Each line In lines
            If changes.Exists(Function(c) c.ProductId = line.ProductId) Then Continue For
            Dim card = ReadProductCard(line.ProductId)
            If card Is Nothing Then Continue For
            ' Cost is converted from the line's unit level to the card's default purchase level,
            ' and selling price to level 1. This matches what CardPriceChange describes.
            Dim info = ProductUnitHelper.LoadProductUnitInfo(line.ProductId)
            Dim lineLevel = ProductUnitHelper.LevelIntToString(line.UnitLevel)
            Dim change As New CardPriceChange With {
                .ProductId = line.ProductId,
                .CostBefore = CDec(card("CostPrice")),
                .CostAfter = Math.Round(ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, line.Price, lineLevel, ProductUnitHelper.LevelStringToInt(info.DefaultPurchaseUnit)), 2),
                .SellingBefore = CDec(card("SellingPrice")),
                .SellingAfter = Math.Round(ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, line.SellingPrice, lineLevel, 1), 2)}
            ' A line without a selling price keeps the card's selling price instead of writing
            ' zero.
            If change.SellingAfter <= 0D Then change.SellingAfter = change.SellingBefore
            ' The Before values are rounded before comparing. A card cost of 10.004 therefore
            ' equals a new cost of 10.00, and no change is kept.
            If change.CostAfter <> Math.Round(change.CostBefore, 2) OrElse change.SellingAfter <> Math.Round(change.SellingBefore, 2) Then changes.Add(change)
        Next
        ' Only Ask mode prompts; declining drops every change. Any mode other than InvoiceOnly and
        ' Ask keeps them all without asking.
        If changes.Count > 0 AndAlso mode = ProductCardUpdateMode.Ask AndAlso
           MessageBox.Show("أسعار " & changes.Count & " صنف في الفاتورة مختلفة عن كارت الصنف." & vbCrLf & "تحديث سعر الشراء والبيع في كارت الصنف؟",
                           Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            changes.Clear()
        End If
        Return changes
    End Function

    ''' <summary>
    ''' One transaction: the Stock header, its Stock_Product lines, a purchase movement per line,
    ''' the supplier ledger row, sales made without stock settled from the new batches, and the
    ''' chosen product card prices.
    ''' </summary>
    Private Function WritePurchase(lines As List(Of PurchaseLine), totals As PurchaseTotals, priceChanges As List(Of CardPriceChange), userId As String) As Integer
        ' Form values and user lookups are read before the connection opens. .Value on the
        ' warehouse relies on ValidateInvoice having checked HasValue. A missing open shift is
        ' written as DBNull.
        Dim supplierDbId As Integer = CInt(Val(txtSup_ID.Text))
        Dim warehouseId As Integer = WarehouseHelper.GetSelectedWarehouseId(cmbstore).Value
        Dim warehouseName As String = WarehouseHelper.GetSelectedWarehouseName(cmbstore)
        Dim invoiceNo As String = txtInvoiceNo.Text.Trim()
        Dim purchaseDate As Date = dtpDate.Value
        Dim purchaseType As String = If(IsCashPurchase(), PurchaseTypeCash, PurchaseTypeCredit)
        Dim displayName As String = PosShiftHelper.GetUserDisplayName(cs, userId)
        Dim employeeId As Object = PosShiftHelper.GetUserEmployeeId(cs, userId)
        Dim shiftId As Integer? = PosShiftHelper.GetCurrentOpenShiftId(cs, FinanceRuntimeContext.CurrentPosPointId)

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                Try
                    Dim stockId As Integer = NextPurchaseId(cn, tr)
                    ' Writes the header as not deleted and not suspended, with save state 0. The
                    ' cashier name is filled only for cash purchases.
                    Using cmd As New SqlCommand("INSERT INTO dbo.Stock (ST_ID, InvoiceNo, [Date], PurchaseType, SupplierID, SubTotal, DiscountPer, Discount, PreviousDue, FreightCharges, OtherCharges, Total, RoundOff, GrandTotal, TotalPayment, PaymentDue, Remarks, VATPer, VATAmt, StoreID, StoreName, ShiftID, CreatedAt, IsDeleted, IsSuspended, PurchaseSaveState, EmployeeID, EmployeeSerial, DeviceName, CashUserName, ItemsCount) " &
                                                "VALUES (@ST_ID, @InvoiceNo, @Date, @PurchaseType, @SupplierID, @SubTotal, @DiscountPer, @Discount, @PreviousDue, @FreightCharges, @OtherCharges, @Total, @RoundOff, @GrandTotal, @TotalPayment, @PaymentDue, @Remarks, @VATPer, @VATAmt, @StoreID, @StoreName, @ShiftID, GETDATE(), 0, 0, 0, @EmployeeID, @EmployeeSerial, @DeviceName, @CashUserName, @ItemsCount)", cn, tr)
                        cmd.Parameters.AddWithValue("@ST_ID", stockId)
                        cmd.Parameters.AddWithValue("@InvoiceNo", invoiceNo)
                        cmd.Parameters.AddWithValue("@Date", purchaseDate)
                        cmd.Parameters.AddWithValue("@PurchaseType", purchaseType)
                        cmd.Parameters.AddWithValue("@SupplierID", supplierDbId)
                        cmd.Parameters.AddWithValue("@SubTotal", totals.SubTotal)
                        cmd.Parameters.AddWithValue("@DiscountPer", totals.DiscountPer)
                        cmd.Parameters.AddWithValue("@Discount", totals.Discount)
                        cmd.Parameters.AddWithValue("@PreviousDue", totals.PreviousDue)
                        cmd.Parameters.AddWithValue("@FreightCharges", totals.FreightCharges)
                        cmd.Parameters.AddWithValue("@OtherCharges", totals.OtherCharges)
                        cmd.Parameters.AddWithValue("@Total", totals.Total)
                        cmd.Parameters.AddWithValue("@RoundOff", totals.RoundOff)
                        cmd.Parameters.AddWithValue("@GrandTotal", totals.GrandTotal)
                        cmd.Parameters.AddWithValue("@TotalPayment", totals.TotalPayment)
                        cmd.Parameters.AddWithValue("@PaymentDue", totals.PaymentDue)
                        cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
                        cmd.Parameters.AddWithValue("@VATPer", totals.VATPer)
                        cmd.Parameters.AddWithValue("@VATAmt", totals.VATAmount)
                        cmd.Parameters.AddWithValue("@StoreID", warehouseId)
                        cmd.Parameters.AddWithValue("@StoreName", warehouseName)
                        cmd.Parameters.AddWithValue("@ShiftID", If(shiftId.HasValue, CType(shiftId.Value, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@EmployeeID", employeeId)
                        cmd.Parameters.AddWithValue("@EmployeeSerial", displayName)
                        cmd.Parameters.AddWithValue("@DeviceName", PosShiftHelper.GetCurrentTerminalName())
                        cmd.Parameters.AddWithValue("@CashUserName", If(purchaseType = PurchaseTypeCash, CType(displayName, Object), DBNull.Value))
                        cmd.Parameters.AddWithValue("@ItemsCount", lines.Count)
                        cmd.ExecuteNonQuery()
                    End Using

                    For Each line In lines
                        ' Blank or unparsable expiry text is expected to give Nothing, which is
                        ' stored as DBNull.
                        Dim expiry As Date? = ParseExpiry(line.ExpiryText)
                        Using cmd As New SqlCommand("INSERT INTO dbo.Stock_Product (StockID, ProductID, Qty, Price, TotalAmount, Barcode, ExpiryDate, SellingPrice, UnitName, UnitQty, BaseQty, BonusQty, DiscountPer, DiscountAmount, VATPer, VATAmount) " &
                                                    "VALUES (@StockID, @ProductID, @Qty, @Price, @TotalAmount, @Barcode, @ExpiryDate, @SellingPrice, @UnitName, @UnitQty, @BaseQty, @BonusQty, @DiscountPer, @DiscountAmount, @VATPer, @VATAmount)", cn, tr)
                            cmd.Parameters.AddWithValue("@StockID", stockId)
                            cmd.Parameters.AddWithValue("@ProductID", line.ProductId)
                            ' Qty is the base quantity rounded half away from zero, so 2.5 becomes
                            ' 3. The exact base quantity is also kept in BaseQty.
                            cmd.Parameters.AddWithValue("@Qty", CInt(Math.Round(line.BaseQty, MidpointRounding.AwayFromZero)))
                            cmd.Parameters.AddWithValue("@Price", line.Price)
                            cmd.Parameters.AddWithValue("@TotalAmount", line.TotalAmount)
                            cmd.Parameters.AddWithValue("@Barcode", line.Barcode)
                            cmd.Parameters.AddWithValue("@ExpiryDate", If(expiry.HasValue, CType(expiry.Value, Object), DBNull.Value))
                            cmd.Parameters.AddWithValue("@SellingPrice", line.SellingPrice)
                            cmd.Parameters.AddWithValue("@UnitName", line.UnitName)
                            cmd.Parameters.AddWithValue("@UnitQty", line.UnitFactor)
                            cmd.Parameters.AddWithValue("@BaseQty", line.BaseQty)
                            cmd.Parameters.AddWithValue("@BonusQty", line.BonusQty)
                            cmd.Parameters.AddWithValue("@DiscountPer", line.DiscountPer)
                            cmd.Parameters.AddWithValue("@DiscountAmount", line.DiscountAmount)
                            cmd.Parameters.AddWithValue("@VATPer", line.VATPer)
                            cmd.Parameters.AddWithValue("@VATAmount", line.VATAmount)
                            cmd.ExecuteNonQuery()
                        End Using
                        ' One movement per line for its base quantity. It is given cn and tr so it
                        ' joins this transaction. The employee is passed only when the lookup
                        ' returned an Integer; otherwise it is Nothing.
                        StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.Purchase, line.ProductId, line.BaseQty, purchaseDate,
                                                             warehouseName:=warehouseName, barcode:=line.Barcode,
                                                             expiryDate:=If(expiry.HasValue, CType(expiry.Value, Object), Nothing),
                                                             referenceNo:=invoiceNo, referenceId:=stockId, warehouseId:=warehouseId,
                                                             userId:=userId, employeeId:=If(TypeOf employeeId Is Integer, CType(employeeId, Integer?), Nothing),
                                                             connection:=cn, transaction:=tr)
                    Next

                    ' The supplier is credited with what this invoice adds and debited with what was paid on it.
                    Using cmd As New SqlCommand("INSERT INTO dbo.SupplierLedgerBook ([Date], [Name], LedgerNo, Label, Debit, Credit, PartyID) VALUES (@Date, @Name, @LedgerNo, @Label, @Debit, @Credit, @PartyID)", cn, tr)
                        cmd.Parameters.AddWithValue("@Date", purchaseDate)
                        cmd.Parameters.AddWithValue("@Name", txtSupplierName.Text.Trim())
                        cmd.Parameters.AddWithValue("@LedgerNo", invoiceNo)
                        cmd.Parameters.AddWithValue("@Label", PurchaseInvoiceLedgerLabel)
                        ' For a net total of 1000 with 400 paid, the row credits 1000 and debits
                        ' 400, leaving 600 owed. PartyID comes from txtSupplierID, not the numeric
                        ' txtSup_ID stored on the Stock row.
                        cmd.Parameters.AddWithValue("@Debit", totals.TotalPayment)
                        cmd.Parameters.AddWithValue("@Credit", totals.NetTotal)
                        cmd.Parameters.AddWithValue("@PartyID", txtSupplierID.Text.Trim())
                        cmd.ExecuteNonQuery()
                    End Using

                    ' Runs after the Stock_Product lines are inserted in the same transaction, so
                    ' the sale settlement sees the new batches.
                    SaleWithoutStockHelper.SettleSaleWithoutStockForPurchase(cn, tr, stockId, userId)

                    ' Card prices are updated and logged inside the transaction, so a failure here
                    ' also undoes the invoice. The log carries the invoice date and warehouse.
                    For Each change In priceChanges
                        Using cmd As New SqlCommand("UPDATE dbo.Product SET CostPrice=@Cost, SellingPrice=@Selling WHERE PID=@P", cn, tr)
                            cmd.Parameters.AddWithValue("@Cost", change.CostAfter)
                            cmd.Parameters.AddWithValue("@Selling", change.SellingAfter)
                            cmd.Parameters.AddWithValue("@P", change.ProductId)
                            cmd.ExecuteNonQuery()
                        End Using
                        ProductPriceChangeHelper.LogProductPriceChange(cs, change.ProductId, ProductPriceChangeHelper.ProductPriceChangeSourcePurchaseInvoice, userId,
                                                                       change.SellingBefore, change.SellingAfter, change.CostBefore, change.CostAfter,
                                                                       displayName, Nothing, warehouseName, warehouseId, invoiceNo, cn, tr, purchaseDate)
                    Next
                    tr.Commit()
                    Return stockId
                Catch
                    ' Any failure rolls back the header, lines, movements, ledger row and price
                    ' updates, and is rethrown to SaveInvoice.
                    tr.Rollback()
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Steps outside the save transaction; each failure is reported and the saved invoice stays.
    ''' </summary>
    Private Sub RunAfterSaveSteps(stockId As Integer, invoiceNo As String, userId As String)
        ' The steps run in order: shortage notebook, customer requests, branch sync. Each is
        ' wrapped on its own, so a failing step shows a warning naming it and the later steps
        ' still run.
        Dim steps As New List(Of KeyValuePair(Of String, Action)) From {
            New KeyValuePair(Of String, Action)("كشكول النواقص", Sub() ShortageNotebookHelper.ReceivePurchaseIntoShortageNotebook(cs, stockId, userId, invoiceNo)),
            New KeyValuePair(Of String, Action)("طلبات العملاء", Sub()
                                                                    Dim arrived = CustomerRequestHelper.MarkCustomerRequestsArrivedForPurchase(cs, stockId, userId)
                                                                    ' Arrived requests are shown only when a main menu
                                                                    ' form is open; ?. skips the call otherwise.
                                                                    Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault()?.ShowArrivedCustomerRequests(arrived)
                                                                End Sub),
            New KeyValuePair(Of String, Action)("مزامنة الفروع", Sub() BranchOperationalSyncHelper.TryQueueBranchDocument(cs, BranchOperationalSyncHelper.BranchDocumentKind.Purchase, stockId))}
        For Each stepItem In steps
            Try
                stepItem.Value.Invoke()
            Catch ex As Exception
                MessageBox.Show("تم حفظ الفاتورة، لكن تعذر تحديث " & stepItem.Key & "." & vbCrLf & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        Next
    End Sub
End Class
