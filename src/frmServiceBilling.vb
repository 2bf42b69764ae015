Imports System.Data.SqlClient

''' <summary>
''' Bill of a repair service (InvoiceInfo1 with Invoice1_Product and Invoice1_Payment): the
''' service ticket, the parts taken from stock, repair charges and service tax, less the advance
''' already paid on the ticket. Parts leave the default sale warehouse, earliest expiry first.
''' </summary>
Partial Public Class frmServiceBilling

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmServiceBilling_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts every bill from the cleared state, with charge boxes at zero.
        Reset()
    End Sub

    ''' <summary>
    ''' Charge boxes are set to "0" rather than left empty. Each assignment raises TextChanged,
    ''' which recomputes the totals, and a final UpdateTotals covers the cleared grid.
    ''' </summary>
    Public Sub Reset()
        For Each box As TextBox In {txtInvoiceNo, txtServiceID, txtServiceCode, txtCustomerName, txtItemDescription, txtRemarks}
            box.Text = ""
        Next
        For Each box As TextBox In {txtRepairCharges, txtUpfront, txtServiceTaxPer, txtTotalPaid}
            box.Text = "0"
        Next
        dtpInvoiceDate.Value = Date.Today
        dgw.Rows.Clear()
        ClearEntry()
        btnSave.Enabled = True
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Resets only the product entry line, leaving the ticket and the added parts alone. Quantity
    ''' defaults to 1 and discount to 0.
    ''' </summary>
    Private Sub ClearEntry()
        For Each box As TextBox In {txtProductID, txtProductCode, txtProductName, txtBarcode, txtCostPrice, txtSellingPrice, txtMargin, txtVAT}
            box.Text = ""
        Next
        txtDiscountPer.Text = "0"
        txtQty.Text = "1"
    End Sub

    Private Sub txtServiceCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtServiceCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        ' Enter loads the ticket. A failed lookup only warns and leaves the form as it was.
        If Not LoadService(txtServiceCode.Text.Trim()) Then MessageBox.Show("لا توجد خدمة بهذا الكود.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>Loads the service ticket: its customer, device and the advance paid on it.</summary>
    Friend Function LoadService(serviceCode As String) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' When several tickets share a code, the highest S_ID wins. Item and problem
            ' descriptions are joined with " - ", and NULL advance or quote become 0.
            Using cmd As New SqlCommand("SELECT TOP 1 s.S_ID, RTRIM(ISNULL(c.Name,N'')), RTRIM(ISNULL(s.ItemDescription,N'')) + N' - ' + RTRIM(ISNULL(s.ProblemDescription,N'')), ISNULL(s.AdvanceDeposit,0), ISNULL(s.ChargesQuote,0) FROM dbo.Service s LEFT JOIN dbo.Customer c ON c.ID=s.CustomerID WHERE RTRIM(s.ServiceCode)=@Code ORDER BY s.S_ID DESC", cn)
                cmd.Parameters.AddWithValue("@Code", serviceCode)
                Using rd = cmd.ExecuteReader()
                    ' Returns False before touching any field, so a wrong code leaves the current
                    ' ticket in place.
                    If Not rd.Read() Then Return False
                    txtServiceCode.Text = serviceCode
                    txtServiceID.Text = Convert.ToString(rd(0))
                    txtCustomerName.Text = rd.GetString(1)
                    txtItemDescription.Text = rd.GetString(2)
                    ' Setting these boxes raises TextChanged, so the totals already reflect the
                    ' new advance and repair quote before the explicit UpdateTotals.
                    txtUpfront.Text = Convert.ToDecimal(rd(3)).ToString("0.00")
                    txtRepairCharges.Text = Convert.ToDecimal(rd(4)).ToString("0.00")
                End Using
            End Using
        End Using
        UpdateTotals()
        Return True
    End Function

    Private Sub btnSelectProduct_Click(sender As Object, e As EventArgs) Handles btnSelectProduct.Click
        Dim stock As New frmCurrentStock()
        ' The stock picker is opened with lblSet set to "Billing1".
        stock.lblSet.Text = "Billing1"
        stock.Show()
    End Sub

    ''' <summary>Finds the product by code or barcode and fills the entry line with its card prices.</summary>
    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Only products passing ProductUsableSql are searched. A match on code, the Barcode
            ' column or ProductBarcodeEqualsSql counts, and TOP 1 without ORDER BY takes one row
            ' when several match.
            Using cmd As New SqlCommand("SELECT TOP 1 p.PID, RTRIM(p.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", RTRIM(ISNULL(p.Barcode,N'')), ISNULL(p.CostPrice,0), ISNULL(p.SellingPrice,0), ISNULL(p.VAT,0) FROM dbo.Product p WHERE " &
                                        ProductDealingHelper.ProductUsableSql("p") & " AND (RTRIM(p.ProductCode)=@V OR RTRIM(p.Barcode)=@V OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("p", "@V") & ")", cn)
                cmd.Parameters.AddWithValue("@V", txtProductCode.Text.Trim())
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then
                        MessageBox.Show("الصنف غير موجود.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    txtProductID.Text = Convert.ToString(rd(0))
                    txtProductCode.Text = rd.GetString(1)
                    txtProductName.Text = Convert.ToString(rd(2))
                    txtBarcode.Text = rd.GetString(3)
                    ' Cost keeps up to 4 decimals and selling price 2. The margin shown is the
                    ' card selling price minus cost.
                    txtCostPrice.Text = Convert.ToDecimal(rd(4)).ToString("0.####")
                    txtSellingPrice.Text = Convert.ToDecimal(rd(5)).ToString("0.00")
                    txtMargin.Text = (Convert.ToDecimal(rd(5)) - Convert.ToDecimal(rd(4))).ToString("0.00")
                    txtVAT.Text = Convert.ToDecimal(rd(6)).ToString("0.##")
                End Using
            End Using
        End Using
        ' Focus moves to quantity, so a scanned product followed by Enter goes straight to btnAdd.
        txtQty.Focus()
        txtQty.SelectAll()
    End Sub

    Private Sub txtQty_KeyDown(sender As Object, e As KeyEventArgs) Handles txtQty.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        btnAdd.PerformClick()
    End Sub

    ''' <summary>Adds the entry line as a part; quantities are whole units of the card price.</summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' CInt rounds a fractional quantity to the nearest whole number, with halves going to the
        ' even number (2.5 becomes 2). Text that is not a number gives 0 and is rejected.
        Dim productId = CInt(Val(txtProductID.Text)), qty = CInt(Val(txtQty.Text))
        If productId <= 0 OrElse qty <= 0 Then
            MessageBox.Show("اختر الصنف وأدخل الكمية.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' An empty reason means the product may be billed; any other text is shown and the line is
        ' not added.
        Dim problem = ProductDealingHelper.GetProductBlockReason(cs, productId)
        If problem <> "" Then
            MessageBox.Show(problem, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Dim price = CDec(Val(txtSellingPrice.Text)), cost = CDec(Val(txtCostPrice.Text))
        Dim amount = Math.Round(price * qty, 2)
        ' The discount applies to the amount, and VAT to the amount after discount. Example: 50 ×
        ' 3 = 150, 10% discount = 15, 14% VAT on 135 = 18.90, so the line total is 153.90.
        Dim discount = Math.Round(amount * CDec(Val(txtDiscountPer.Text)) / 100D, 2)
        Dim vat = Math.Round((amount - discount) * CDec(Val(txtVAT.Text)) / 100D, 2)
        Dim row = dgw.Rows(dgw.Rows.Add())
        row.Cells("colPID").Value = productId
        row.Cells("colCode").Value = txtProductCode.Text
        row.Cells("colName").Value = txtProductName.Text
        row.Cells("colBarcode").Value = txtBarcode.Text
        row.Cells("colCost").Value = cost
        row.Cells("colPrice").Value = price
        ' Margin is taken after the discount: amount − discount − cost × qty.
        row.Cells("colMargin").Value = Math.Round(amount - discount - cost * qty, 2)
        row.Cells("colQty").Value = qty
        row.Cells("colAmount").Value = amount
        row.Cells("colDiscountPer").Value = CDec(Val(txtDiscountPer.Text))
        row.Cells("colDiscount").Value = discount
        row.Cells("colVATPer").Value = CDec(Val(txtVAT.Text))
        row.Cells("colVAT").Value = vat
        row.Cells("colTotal").Value = amount - discount + vat
        ClearEntry()
        UpdateTotals()
        txtProductCode.Focus()
    End Sub

    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        ' Delete removes the current part row and recomputes the totals. Handled stops the grid's
        ' own handling of the key.
        If e.KeyCode <> Keys.Delete OrElse dgw.CurrentRow Is Nothing Then Return
        e.Handled = True
        dgw.Rows.Remove(dgw.CurrentRow)
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Any change to repair charges, advance, tax percent or amount paid recomputes the totals.
    ''' </summary>
    Private Sub Charges_TextChanged(sender As Object, e As EventArgs) Handles txtRepairCharges.TextChanged, txtUpfront.TextChanged, txtServiceTaxPer.TextChanged, txtTotalPaid.TextChanged
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' Grand total = parts + repair charges + service tax on the repair charges; the balance is
    ''' what remains after the advance on the ticket and the amount paid now.
    ''' </summary>
    Private Sub UpdateTotals()
        ' Tax applies only to the repair charges, never to parts. Example: parts 153.90 plus
        ' repair 200 with 14% tax (28) gives 381.90. With 100 in advance and 200 paid, the balance
        ' is 81.90.
        Dim parts = dgw.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colTotal").Value)))
        Dim repair = CDec(Val(txtRepairCharges.Text))
        Dim tax = Math.Round(repair * CDec(Val(txtServiceTaxPer.Text)) / 100D, 2)
        Dim grand = parts + repair + tax
        txtProductCharges.Text = parts.ToString("0.00")
        txtServiceTax.Text = tax.ToString("0.00")
        txtGrandTotal.Text = grand.ToString("0.00")
        txtBalance.Text = (grand - CDec(Val(txtUpfront.Text)) - CDec(Val(txtTotalPaid.Text))).ToString("0.00")
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' A ticket must be loaded; Val of an empty id is 0.
        If Val(txtServiceID.Text) <= 0 Then
            MessageBox.Show("اختر الخدمة أولاً.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            PersistServiceBill(FinanceRuntimeContext.LoggedInUserId())
            ' Save stays disabled after success so the same bill is not written twice. Reset
            ' enables it again.
            btnSave.Enabled = False
            MessageBox.Show("تم حفظ فاتورة الخدمة رقم " & txtInvoiceNo.Text & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the bill, its parts and the payment, and takes each part out of the default sale
    ''' warehouse in small units. Returns the bill id.
    ''' </summary>
    Friend Function PersistServiceBill(actor As String) As Integer
        ' Recomputes the totals so the boxes written below match the grid.
        UpdateTotals()
        Dim warehouseId = WarehouseHelper.GetDefaultWarehouseId(cs, WarehouseHelper.WarehouseDefaultRoleSale)
        Dim warehouseName = WarehouseHelper.GetDefaultWarehouseName(cs, WarehouseHelper.WarehouseDefaultRoleSale)
        ' Small units per line and whether the product tracks expiry, read before the transaction.
        Dim stockOut = dgw.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(Val(r.Cells("colPID").Value))).Distinct().ToDictionary(
            Function(id) id, Function(id) Tuple.Create(ProductUnitHelper.GetFactorToSmall(ProductUnitHelper.LoadProductUnitInfo(id), 1), ProductUnitHelper.ProductRequiresExpiry(id)))
        Dim invoiceId As Integer
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                ' The next id is MAX+1, read under UPDLOCK and HOLDLOCK inside the transaction, so
                ' a concurrent save waits until the commit instead of taking the same id.
                Using cmd As New SqlCommand("SELECT ISNULL(MAX(Inv_ID),0)+1 FROM dbo.InvoiceInfo1 WITH(UPDLOCK,HOLDLOCK)", cn, tr)
                    invoiceId = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
                Dim invoiceNo = invoiceId.ToString()
                Dim paid = CDec(Val(txtTotalPaid.Text))
                ' The payment row is inserted in the same batch only when the amount paid is not
                ' zero.
                Using cmd As New SqlCommand("INSERT dbo.InvoiceInfo1(Inv_ID,InvoiceNo,InvoiceDate,ServiceID,RepairCharges,Upfront,ProductCharges,ServiceTaxPer,ServiceTax,GrandTotal,TotalPaid,Balance,Remarks)
VALUES(@ID,@No,@Date,@Service,@Repair,@Upfront,@Parts,@TaxPer,@Tax,@Total,@Paid,@Balance,@Remarks);
IF @Paid<>0 INSERT dbo.Invoice1_Payment(InvoiceID,PaymentDate,TotalPaid,PaymentMode) VALUES(@ID,@Date,@Paid,@Mode);", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", invoiceId)
                    cmd.Parameters.AddWithValue("@No", invoiceNo)
                    cmd.Parameters.AddWithValue("@Date", dtpInvoiceDate.Value)
                    cmd.Parameters.AddWithValue("@Service", CInt(Val(txtServiceID.Text)))
                    cmd.Parameters.AddWithValue("@Repair", CDec(Val(txtRepairCharges.Text)))
                    cmd.Parameters.AddWithValue("@Upfront", CDec(Val(txtUpfront.Text)))
                    cmd.Parameters.AddWithValue("@Parts", CDec(Val(txtProductCharges.Text)))
                    cmd.Parameters.AddWithValue("@TaxPer", CDec(Val(txtServiceTaxPer.Text)))
                    cmd.Parameters.AddWithValue("@Tax", CDec(Val(txtServiceTax.Text)))
                    cmd.Parameters.AddWithValue("@Total", CDec(Val(txtGrandTotal.Text)))
                    cmd.Parameters.AddWithValue("@Paid", paid)
                    cmd.Parameters.AddWithValue("@Balance", CDec(Val(txtBalance.Text)))
                    cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
                    ' The payment mode is the combo's text as shown.
                    cmd.Parameters.AddWithValue("@Mode", cmbPaymentMode.Text)
                    cmd.ExecuteNonQuery()
                End Using
                For Each row As DataGridViewRow In dgw.Rows
                    Dim productId = CInt(Val(row.Cells("colPID").Value)), qty = CInt(Val(row.Cells("colQty").Value))
                    Using cmd As New SqlCommand("INSERT dbo.Invoice1_Product(InvoiceID,ProductID,CostPrice,SellingPrice,Margin,Qty,Amount,DiscountPer,Discount,VATPer,VAT,TotalAmount,Barcode) VALUES(@ID,@Product,@Cost,@Price,@Margin,@Qty,@Amount,@DiscountPer,@Discount,@VATPer,@VAT,@Total,@Barcode)", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", invoiceId)
                        cmd.Parameters.AddWithValue("@Product", productId)
                        ' Each pair names a parameter and the grid column that fills it, and every
                        ' one of these columns is written as a decimal.
                        For Each pair In {({"@Cost", "colCost"}), ({"@Price", "colPrice"}), ({"@Margin", "colMargin"}), ({"@Amount", "colAmount"}), ({"@DiscountPer", "colDiscountPer"}), ({"@Discount", "colDiscount"}), ({"@VATPer", "colVATPer"}), ({"@VAT", "colVAT"}), ({"@Total", "colTotal"})}
                            cmd.Parameters.AddWithValue(pair(0), CDec(Val(row.Cells(pair(1)).Value)))
                        Next
                        cmd.Parameters.AddWithValue("@Qty", qty)
                        cmd.Parameters.AddWithValue("@Barcode", Convert.ToString(row.Cells("colBarcode").Value))
                        cmd.ExecuteNonQuery()
                    End Using
                    ' The quantity is converted to small units. For example, 2 parts with a factor
                    ' of 12 take 24 out of stock.
                    Dim baseQty = qty * stockOut(productId).Item1
                    Dim expiry As Object = Nothing
                    ' For expiry-tracked products, the whole quantity is taken from the first
                    ' balance returned that has an expiry date and a positive quantity. Otherwise
                    ' expiry stays Nothing.
                    If stockOut(productId).Item2 Then
                        expiry = StockMovementHelper.GetStockExpiryBalances(cs, productId, "", warehouseId, cn, tr).Where(Function(b) b.ExpiryDate IsNot DBNull.Value AndAlso b.Qty > 0D).Select(Function(b) b.ExpiryDate).FirstOrDefault()
                    End If
                    ' The stock decrease carries the reference "SB-" plus the bill number and runs
                    ' in the same transaction, so a failure here also undoes the bill.
                    StockMovementHelper.ApplyStockChange(cs, StockMovementHelper.UnifiedStockChangeType.StockSettlementDecrease, productId, baseQty, dtpInvoiceDate.Value, warehouseName,
                        Convert.ToString(row.Cells("colBarcode").Value), expiry, "", "فاتورة خدمة " & invoiceNo, "SB-" & invoiceNo, Nothing, warehouseId, actor, Nothing, cn, tr, True, False, False, True)
                Next
                tr.Commit()
            End Using
        End Using
        ' The bill number is shown only after the commit succeeds.
        txtInvoiceNo.Text = invoiceId.ToString()
        Return invoiceId
    End Function

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' The title row has no value, and rows labelled "-" act as separators between the header,
        ' the parts and the charges.
        Dim lines As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("فاتورة خدمة" & If(txtInvoiceNo.Text <> "", " رقم " & txtInvoiceNo.Text, ""), Nothing),
            New KeyValuePair(Of String, String)("العميل", txtCustomerName.Text),
            New KeyValuePair(Of String, String)("الجهاز", txtItemDescription.Text),
            New KeyValuePair(Of String, String)("-", "")}
        For Each row As DataGridViewRow In dgw.Rows
            lines.Add(New KeyValuePair(Of String, String)(Convert.ToString(row.Cells("colName").Value) & " × " & Convert.ToString(row.Cells("colQty").Value), CDec(Val(row.Cells("colTotal").Value)).ToString("0.00")))
        Next
        lines.Add(New KeyValuePair(Of String, String)("-", ""))
        For Each pair In {({"أجر الإصلاح", txtRepairCharges.Text}), ({"الضريبة", txtServiceTax.Text}), ({"الإجمالي", txtGrandTotal.Text}), ({"المقدم", txtUpfront.Text}), ({"المدفوع", txtTotalPaid.Text}), ({"الباقي", txtBalance.Text})}
            lines.Add(New KeyValuePair(Of String, String)(pair(0), pair(1)))
        Next
        Try
            ' Printing errors are shown in a message and do not affect the saved bill.
            frmPOS.PrintReceiptLines(Me, lines, Text, True, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub
End Class
