Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The purchase invoice screen. Lines are entered in the chosen unit of each product; the stock
''' moves in small units. Line totals are net of the line discount and tax, and the invoice-level
''' discount, tax, charges and round-off apply on top of their sum (SubTotal).
''' </summary>
Partial Public Class frmPurchaseEntry
    ''' <summary>
    ''' The purchase type is found by comparing the combo's selected item with this text, so the
    ''' combo items must match it exactly; a cash invoice pays its own net in CalculateTotals.
    ''' </summary>
    Public Const PurchaseTypeCash As String = "كاش"
    Public Const PurchaseTypeCredit As String = "اجل"
    Public Const PurchaseInvoiceLedgerLabel As String = "فاتورة مشتريات"

    ''' <summary>Set while code writes rows or totals, so the change handlers do not recalculate.</summary>
    Private _updating As Boolean
    ''' <summary>Set once NewInvoice has run, so a late Load does not clear a prefilled invoice.</summary>
    Private _invoiceStarted As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The selling-price column's editability is read from the runtime setting on each load. A
    ''' caller that ran NewInvoice and filled the invoice before showing the form keeps its data,
    ''' because _invoiceStarted is then already set.
    ''' </summary>
    Private Sub frmPurchaseEntry_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PurchaseUnitPrice.ReadOnly = Not AppRuntimeSettings.IsPurchaseSellingPriceEditEnabled()
        If Not _invoiceStarted Then NewInvoice()
        txtBarcode.Focus()
    End Sub

#Region "Invoice state"
    ''' <summary>Clears the screen to a new cash invoice in the default purchase warehouse.</summary>
    Public Sub NewInvoice()
        ' While set, each text change below skips its own recalculation; totals are computed once
        ' at the end.
        _updating = True
        Try
            ' Schema steps run before the next number is read, so the Stock columns exist; if one
            ' throws, the message is shown, the remaining resets are skipped, and the invoice is
            ' still marked started.
            PreparePurchaseSchema()
            ' With auto-fill off the number is left blank.
            txtInvoiceNo.Text = If(AppRuntimeSettings.GetPurchaseAutoFillInvoiceNo(), NextPurchaseId().ToString(CultureInfo.InvariantCulture), "")
            dtpDate.Value = Date.Now
            ' Setting cash while _updating is set keeps the type-change handler from resetting the
            ' payment and from recalculating.
            cmbPurchaseType.SelectedItem = PurchaseTypeCash
            txtSup_ID.Text = ""
            txtSupplierID.Text = ""
            txtSupplierName.Text = ""
            txtAddress.Text = ""
            txtContactNo.Text = ""
            txtPreviousDue.Text = "0.00"
            DataGridView1.Rows.Clear()
            txtDiscountPer.Text = "0"
            txtVATPer.Text = "0"
            txtFreightCharges.Text = "0"
            txtOtherCharges.Text = "0"
            txtRoundOff.Text = "0"
            txtTotalPayment.Text = "0"
            txtRemarks.Text = ""
            ' Runs after the grid is cleared, so with no lines the default purchase warehouse is
            ' selected.
            RefreshWarehouseSelectionFromDefaults()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _updating = False
        End Try
        ' RecalculateTotals runs only here, after _updating is cleared, so the total boxes are
        ' filled from the reset inputs in one pass.
        _invoiceStarted = True
        RecalculateTotals()
    End Sub

    ''' <summary>
    ''' Only WarmUpRuntimeSchema keeps its own flag here; the other helpers are called on every new
    ''' invoice.
    ''' </summary>
    Private Shared Sub PreparePurchaseSchema()
        WarmUpRuntimeSchema()
        WarehouseHelper.EnsureWarehouseSchema(cs)
        StockMovementHelper.EnsureStockMovementSchema(cs)
        PosShiftHelper.EnsurePosShiftSchema(cs)
        PurchaseReturnStatusHelper.EnsurePurchaseReturnStatusSchema(cs)
        ProductUnitHelper.EnsureProductUnitSchema()
    End Sub

    ''' <summary>
    ''' Returns one more than the highest ST_ID, or 1 when Stock is empty. Without a connection it
    ''' opens its own and calls itself with no transaction.
    ''' </summary>
    Private Shared Function NextPurchaseId(Optional cn As SqlConnection = Nothing, Optional tr As SqlTransaction = Nothing) As Integer
        If cn Is Nothing Then
            Using own As New SqlConnection(cs)
                own.Open()
                Return NextPurchaseId(own, Nothing)
            End Using
        End If
        ' The range lock keeps a second save from taking the same number before this one commits.
        Using cmd As New SqlCommand("SELECT ISNULL(MAX(ST_ID),0)+1 FROM dbo.Stock WITH (UPDLOCK, HOLDLOCK)", cn, tr)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Reloads the warehouse list. The current warehouse is kept while the invoice has lines;
    ''' otherwise the default purchase warehouse is selected.
    ''' </summary>
    Public Sub RefreshWarehouseSelectionFromDefaults()
        ' The current name is read before the reload so the reload can keep it selected.
        Try
            Dim current As String = WarehouseHelper.GetSelectedWarehouseName(cmbstore)
            WarehouseHelper.LoadWarehousesIntoCombo(cmbstore, cs, current, forceRefresh:=True)
            ' An empty invoice, or no warehouse selected, switches to the default purchase
            ' warehouse; with lines and a selection, the reloaded list keeps the existing one.
            If DataGridView1.Rows.Count = 0 OrElse current = "" Then
                WarehouseHelper.SelectDefaultWarehouseInCombo(cmbstore, cs, WarehouseHelper.WarehouseDefaultRolePurchase)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Puts the supplier on the invoice and shows its current balance as the previous due.</summary>
    Public Sub ApplySelectedSupplier(supplierDbId As String, supplierCode As String, supplierName As String, address As String, contactNo As String)
        ' Null arguments become blank text.
        txtSup_ID.Text = If(supplierDbId, "").Trim()
        txtSupplierID.Text = If(supplierCode, "").Trim()
        txtSupplierName.Text = If(supplierName, "").Trim()
        txtAddress.Text = If(address, "").Trim()
        txtContactNo.Text = If(contactNo, "").Trim()
        Try
            ' The balance is looked up by the supplier code in txtSupplierID, not by the database
            ' id. If the lookup throws, the previous due shows 0.00 and the error is shown.
            txtPreviousDue.Text = PurchaseEntryManager.SupplierLedgerBalance(cs, txtSupplierID.Text).ToString("0.00")
        Catch ex As Exception
            txtPreviousDue.Text = "0.00"
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Previous due feeds GrandTotal and PaymentDue, so the totals are refreshed.
        RecalculateTotals()
    End Sub

    ''' <summary>
    ''' The expiry a new line of the product starts with: the latest expiry it was bought with,
    ''' else the current month when that option is on, else blank.
    ''' </summary>
    Public Function GetDefaultPurchaseExpiryTextForLookup(productId As Integer) As String
        ' A non-positive id skips both the query and the current-month option and gives blank.
        If productId <= 0 Then Return ""
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The row with the highest SP_ID that has an expiry wins, so the most recent
                ' purchase line decides, not the latest expiry date.
                Using cmd As New SqlCommand("SELECT TOP 1 sp.ExpiryDate FROM dbo.Stock_Product sp WHERE sp.ProductID=@P AND sp.ExpiryDate IS NOT NULL ORDER BY sp.SP_ID DESC", cn)
                    cmd.Parameters.AddWithValue("@P", productId)
                    Dim value = cmd.ExecuteScalar()
                    If value IsNot Nothing AndAlso value IsNot DBNull.Value Then Return CDate(value).ToString("MM/yyyy", CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch
        End Try
        ' A failed query is ignored and falls through to this option.
        If AppRuntimeSettings.GetPurchaseCurrentExpiryModeEnabled() Then Return Date.Today.ToString("MM/yyyy", CultureInfo.InvariantCulture)
        Return ""
    End Function
#End Region

#Region "Lines"
    ''' <summary>
    ''' Adds a line in the unit of the given level (1 large, 2 medium, 3 small). costPrice is the
    ''' product card's cost in its default purchase unit; sellingPrice, discountPer and vatPer of -1
    ''' are read from the card; selectedPrice, when positive, is the selling price of the chosen
    ''' unit. A line of the same product, unit and expiry takes the quantities instead.
    ''' </summary>
    Public Sub AddProductRow(productId As String, productCode As String, productName As String, barcode As String,
                             costPrice As Double, sellingPrice As Decimal, discountPer As Decimal, vatPer As Decimal,
                             qty As Decimal, unitLevel As Integer, expiryText As String, bonusQty As Decimal, selectedPrice As Decimal)
        ' Val turns non-numeric text into 0, which ends here without adding a line.
        Dim pid As Integer = CInt(Val(productId))
        If pid <= 0 Then Exit Sub
        Dim info = ProductUnitHelper.LoadProductUnitInfo(pid)
        ' Any level outside 1 to 3, such as the 0 that AddProductByCode passes, becomes the
        ' product's default purchase unit.
        If unitLevel < 1 OrElse unitLevel > 3 Then unitLevel = ProductUnitHelper.LevelStringToInt(info.DefaultPurchaseUnit)
        ' The card is read only when at least one -1 sentinel is present, and only those values
        ' are replaced; when the card is missing, the negatives stay and are clamped to 0 below.
        If sellingPrice < 0D OrElse discountPer < 0D OrElse vatPer < 0D Then
            Dim card = ReadProductCard(pid)
            If card IsNot Nothing Then
                If sellingPrice < 0D Then sellingPrice = CDec(card("SellingPrice"))
                If discountPer < 0D Then discountPer = CDec(card("Discount"))
                If vatPer < 0D Then vatPer = CDec(card("VAT"))
            End If
        End If
        ' A negative cost is treated as 0 before the helper converts it from the default purchase
        ' unit to the chosen level.
        Dim unitCost As Decimal = ProductUnitHelper.ConvertCostPriceFromDefaultPurchaseUnitByLevel(info, CDec(Math.Max(costPrice, 0)), unitLevel)
        ' A positive selectedPrice is taken as is for the chosen unit; otherwise the card's
        ' selling price is passed to the helper as a Large-unit price and converted to the level.
        Dim unitSelling As Decimal = If(selectedPrice > 0D, selectedPrice, ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(info, Math.Max(sellingPrice, 0D), "Large", unitLevel))
        ' Normalizing first lets FindLine match a line whose expiry was typed in another accepted
        ' form.
        Dim expiry As String = NormalizeExpiryText(expiryText)
        qty = Math.Max(qty, 0D)
        bonusQty = Math.Max(bonusQty, 0D)

        _updating = True
        Try
            ' A match adds the new quantity and bonus to the existing line and keeps that line's
            ' cost, discount, tax and selling price; the values passed in are then unused.
            Dim row As DataGridViewRow = FindLine(pid, unitLevel, expiry)
            If row IsNot Nothing Then
                row.Cells(Column4.Index).Value = FormatQty(CellDecimal(row, Column4) + qty)
                row.Cells(PurchaseBonusQty.Index).Value = FormatQty(CellDecimal(row, PurchaseBonusQty) + bonusQty)
            Else
                Dim index = DataGridView1.Rows.Add()
                row = DataGridView1.Rows(index)
                row.Cells(Column1.Index).Value = pid.ToString(CultureInfo.InvariantCulture)
                row.Cells(Column2.Index).Value = If(productCode, "").Trim()
                row.Cells(Column3.Index).Value = If(productName, "").Trim()
                row.Cells(Column7.Index).Value = If(barcode, "").Trim()
                row.Cells(Column8.Index).Value = expiry
                row.Cells(Column4.Index).Value = FormatQty(qty)
                row.Cells(PurchaseBonusQty.Index).Value = FormatQty(bonusQty)
                row.Cells(PurchaseUnitName.Index).Value = ProductUnitHelper.GetUnitNameByLevel(info, unitLevel)
                row.Cells(Column5.Index).Value = FormatPrice(unitCost)
                row.Cells(PurchaseDiscountPer.Index).Value = FormatPrice(Math.Max(discountPer, 0D))
                row.Cells(PurchaseVATPer.Index).Value = FormatPrice(Math.Max(vatPer, 0D))
                row.Cells(PurchaseUnitPrice.Index).Value = FormatPrice(unitSelling)
                ' New lines are ticked for label printing by default.
                row.Cells(PurchasePrintBarcode.Index).Value = True
                ' The level and its factor to small units are stored on the row; ReadLine reads
                ' the factor back for BaseQty.
                row.Cells(PurchaseUnitLevel.Index).Value = unitLevel
                row.Cells(PurchaseUnitQty.Index).Value = ProductUnitHelper.GetFactorToSmall(info, unitLevel)
            End If
            ' Runs on both paths, so a merged line's total reflects the added quantity.
            RecalculateLine(row)
            ' Focus moves to the quantity cell so the next keystrokes can adjust it.
            DataGridView1.CurrentCell = row.Cells(Column4.Index)
        Finally
            _updating = False
        End Try
        ' Totals run once, after _updating is cleared.
        RecalculateTotals()
    End Sub

    ''' <summary>Sets the purchase price of the product's last line to the platform's unit price.</summary>
    Public Sub ApplyPlatformPurchasePrice(productId As Integer, unitPrice As Decimal)
        ' Zero or negative prices leave the lines unchanged.
        If unitPrice <= 0D Then Exit Sub
        ' Scanning from the bottom picks the product's last line; only that line changes, even
        ' when the product appears in several units or expiries.
        For i As Integer = DataGridView1.Rows.Count - 1 To 0 Step -1
            Dim row = DataGridView1.Rows(i)
            If CInt(Val(row.Cells(Column1.Index).Value)) = productId Then
                _updating = True
                Try
                    row.Cells(Column5.Index).Value = FormatPrice(unitPrice)
                    RecalculateLine(row)
                Finally
                    _updating = False
                End Try
                RecalculateTotals()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lines match on product id, unit level and trimmed expiry text; the first match in grid order
    ''' is returned.
    ''' </summary>
    Private Function FindLine(productId As Integer, unitLevel As Integer, expiry As String) As DataGridViewRow
        For Each row As DataGridViewRow In DataGridView1.Rows
            If CInt(Val(row.Cells(Column1.Index).Value)) = productId AndAlso
               CInt(Val(row.Cells(PurchaseUnitLevel.Index).Value)) = unitLevel AndAlso
               Convert.ToString(row.Cells(Column8.Index).Value).Trim() = expiry Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when no product has the id; ISNULL gives 0 or blank for missing card values,
    ''' so callers' conversions never meet DBNull.
    ''' </summary>
    Private Shared Function ReadProductCard(productId As Integer) As DataRow
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using da As New SqlDataAdapter("SELECT PID, RTRIM(ProductCode) AS ProductCode, RTRIM(ProductName) AS ProductName, RTRIM(ISNULL(product_name_ar,'')) AS ProductNameAr, RTRIM(ISNULL(Barcode,'')) AS Barcode, ISNULL(CostPrice,0) AS CostPrice, ISNULL(SellingPrice,0) AS SellingPrice, ISNULL(Discount,0) AS Discount, ISNULL(VAT,0) AS VAT FROM dbo.Product WHERE PID=@P", cn)
                da.SelectCommand.Parameters.AddWithValue("@P", productId)
                Dim dt As New DataTable()
                da.Fill(dt)
                Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
            End Using
        End Using
    End Function

    ''' <summary>Base = qty × price; the discount comes off the base and the tax is on what is left.</summary>
    Private Sub RecalculateLine(row As DataGridViewRow)
        ' The figures come from ReadLine, so the shown line total and CalculateTotals use the same
        ' rounding.
        Dim line = ReadLine(row)
        row.Cells(Column6.Index).Value = line.TotalAmount.ToString("0.00", CultureInfo.InvariantCulture)
    End Sub

    ''' <summary>
    ''' One grid row with its cleaned values and the derived amounts that ReadLine fills in.
    ''' </summary>
    Friend Class PurchaseLine
        Public ProductId As Integer
        Public ProductCode As String = ""
        Public Barcode As String = ""
        Public ExpiryText As String = ""
        Public Qty As Decimal
        Public BonusQty As Decimal
        Public UnitName As String = ""
        Public UnitLevel As Integer
        ''' <summary>
        ''' Small units per chosen unit; ReadLine never lets it go below 1.
        ''' </summary>
        Public UnitFactor As Decimal
        Public Price As Decimal
        Public DiscountPer As Decimal
        Public DiscountAmount As Decimal
        Public VATPer As Decimal
        Public VATAmount As Decimal
        Public TotalAmount As Decimal
        Public SellingPrice As Decimal

        ''' <summary>Received small units, bonus included.</summary>
        Public ReadOnly Property BaseQty As Decimal
            Get
                ' Bonus counts here but is not priced in ReadLine. Example: qty 2 and bonus 1 of a
                ' unit with factor 12 give 36 small units, kept to 4 decimals.
                Return Math.Round((Qty + BonusQty) * UnitFactor, 4)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Negative quantities, prices and percents read as 0, the discount is capped at 100, and the
    ''' factor is at least 1; the tax percent has no upper cap.
    ''' </summary>
    Friend Function ReadLine(row As DataGridViewRow) As PurchaseLine
        Dim line As New PurchaseLine With {
            .ProductId = CInt(Val(row.Cells(Column1.Index).Value)),
            .ProductCode = Convert.ToString(row.Cells(Column2.Index).Value).Trim(),
            .Barcode = Convert.ToString(row.Cells(Column7.Index).Value).Trim(),
            .ExpiryText = Convert.ToString(row.Cells(Column8.Index).Value).Trim(),
            .Qty = Math.Max(CellDecimal(row, Column4), 0D),
            .BonusQty = Math.Max(CellDecimal(row, PurchaseBonusQty), 0D),
            .UnitName = Convert.ToString(row.Cells(PurchaseUnitName.Index).Value).Trim(),
            .UnitLevel = CInt(Val(row.Cells(PurchaseUnitLevel.Index).Value)),
            .UnitFactor = Math.Max(CellDecimal(row, PurchaseUnitQty), 1D),
            .Price = Math.Max(CellDecimal(row, Column5), 0D),
            .DiscountPer = Math.Min(Math.Max(CellDecimal(row, PurchaseDiscountPer), 0D), 100D),
            .VATPer = Math.Max(CellDecimal(row, PurchaseVATPer), 0D),
            .SellingPrice = Math.Max(CellDecimal(row, PurchaseUnitPrice), 0D)}
        ' Only Qty is priced. Example: 3 at 10.00 with a 10% discount and 15% tax gives base
        ' 30.00, discount 3.00, tax 4.05 on the remaining 27.00, and total 31.05.
        Dim baseAmount As Decimal = Math.Round(line.Qty * line.Price, 2)
        line.DiscountAmount = Math.Round(baseAmount * line.DiscountPer / 100D, 2)
        ' Each step is rounded to 2 places before the next, so the total equals the sum of the
        ' parts as shown.
        line.VATAmount = Math.Round((baseAmount - line.DiscountAmount) * line.VATPer / 100D, 2)
        line.TotalAmount = baseAmount - line.DiscountAmount + line.VATAmount
        Return line
    End Function

    Private Shared Function CellDecimal(row As DataGridViewRow, column As DataGridViewColumn) As Decimal
        Return ParseAmount(Convert.ToString(row.Cells(column.Index).Value))
    End Function

    Friend Shared Function ParseAmount(text As String) As Decimal
        Dim value As Decimal
        ' Invariant culture with NumberStyles.Number accepts a dot decimal and comma thousands, so
        ' "1,234.5" gives 1234.5. Text that fails, such as "12abc", falls back to Val, which reads
        ' the leading 12; blank gives 0.
        If Decimal.TryParse(If(text, "").Trim(), NumberStyles.Number, CultureInfo.InvariantCulture, value) Then Return value
        Return CDec(Val(If(text, "")))
    End Function

    Private Shared Function FormatQty(value As Decimal) As String
        ' Up to four decimals with trailing zeros dropped, so 2.50 shows as "2.5".
        Return value.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FormatPrice(value As Decimal) As String
        ' Prices keep up to four decimals in the grid, while totals show two.
        Return value.ToString("0.####", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>MM/yyyy, or "" for blank or unreadable text.</summary>
    Friend Shared Function NormalizeExpiryText(text As String) As String
        ' Every accepted form comes back with a two-digit month and a four-digit year, so the same
        ' month always compares equal in FindLine.
        Dim expiry = ParseExpiry(text)
        Return If(expiry.HasValue, expiry.Value.ToString("MM/yyyy", CultureInfo.InvariantCulture), "")
    End Function

    ''' <summary>A month and year give day 1 of that month, as the stock ledger stores them.</summary>
    Friend Shared Function ParseExpiry(text As String) As Date?
        Dim raw = If(text, "").Trim()
        If raw = "" Then Return Nothing
        Dim parsed As Date
        ' The month/year forms are tried first; failing them, a full invariant date is accepted.
        If Date.TryParseExact(raw, {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy", "MM/yy", "M/yy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) OrElse
           Date.TryParse(raw, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            ' Day 1 of the parsed month, whatever day was typed.
            Return New Date(parsed.Year, parsed.Month, 1)
        End If
        Return Nothing
    End Function

    Private Sub DataGridView1_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        ' Edits made by code, and header cells, are ignored.
        If _updating OrElse e.RowIndex < 0 Then Exit Sub
        Dim row = DataGridView1.Rows(e.RowIndex)
        If e.ColumnIndex = Column8.Index Then
            Dim typed = Convert.ToString(row.Cells(Column8.Index).Value)
            Dim normalized = NormalizeExpiryText(typed)
            ' Unreadable text shows the format hint and the cell is cleared to blank; blank text
            ' is accepted without a message.
            If typed.Trim() <> "" AndAlso normalized = "" Then
                MessageBox.Show("الصلاحية تكتب بالشكل MM/yyyy.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            row.Cells(Column8.Index).Value = normalized
        End If
        ' Set while the line total is written, so the totals are computed once, below.
        _updating = True
        Try
            RecalculateLine(row)
        Finally
            _updating = False
        End Try
        RecalculateTotals()
    End Sub

    Private Sub RemoveCurrentLine()
        If DataGridView1.CurrentRow Is Nothing Then Exit Sub
        ' Removing a line changes SubTotal and the item count, so the totals follow.
        DataGridView1.Rows.Remove(DataGridView1.CurrentRow)
        RecalculateTotals()
    End Sub

    Private Sub btnRemoveRow_Click(sender As Object, e As EventArgs) Handles btnRemoveRow.Click
        RemoveCurrentLine()
    End Sub

    Private Sub DataGridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles DataGridView1.KeyDown
        ' This acts only outside edit mode, so Delete inside a cell editor still deletes text; the
        ' key press is suppressed so the grid does not also act on it.
        If e.KeyCode = Keys.Delete AndAlso Not DataGridView1.IsCurrentCellInEditMode Then
            e.SuppressKeyPress = True
            RemoveCurrentLine()
        End If
    End Sub
#End Region

#Region "Totals"
    ''' <summary>
    ''' Holds each figure that CalculateTotals derives, in the order it computes them.
    ''' </summary>
    Friend Class PurchaseTotals
        Public SubTotal As Decimal
        Public DiscountPer As Decimal
        Public Discount As Decimal
        Public VATPer As Decimal
        Public VATAmount As Decimal
        Public FreightCharges As Decimal
        Public OtherCharges As Decimal
        Public Total As Decimal
        Public RoundOff As Decimal
        Public PreviousDue As Decimal
        Public GrandTotal As Decimal
        Public TotalPayment As Decimal
        Public PaymentDue As Decimal

        ''' <summary>What this invoice adds to the supplier's account.</summary>
        Public ReadOnly Property NetTotal As Decimal
            Get
                ' Example: GrandTotal 127.00 with a previous due of 20.00 gives 107.00.
                Return GrandTotal - PreviousDue
            End Get
        End Property
    End Class

    ''' <summary>
    ''' SubTotal is the sum of the line totals. Total = SubTotal - discount + tax + freight + other
    ''' charges; GrandTotal adds the round-off and the supplier's previous due. A cash invoice pays
    ''' its own net (Total + round-off); PaymentDue is what stays on the supplier's account.
    ''' </summary>
    Friend Function CalculateTotals() As PurchaseTotals
        ' Example: SubTotal 100.00 with a 5% discount gives 5.00; 10% tax on 95.00 gives 9.50;
        ' freight 2 and other 1 make Total 107.50; a round-off of -0.50 and a previous due of
        ' 20.00 make GrandTotal 127.00; a cash invoice pays 107.00, leaving PaymentDue 20.00.
        Dim t As New PurchaseTotals
        For Each row As DataGridViewRow In DataGridView1.Rows
            t.SubTotal += ReadLine(row).TotalAmount
        Next
        ' The discount is clamped to 0 through 100 percent and the tax to at least 0; invoice tax
        ' is charged on the discounted SubTotal.
        t.DiscountPer = Math.Min(Math.Max(ParseAmount(txtDiscountPer.Text), 0D), 100D)
        t.Discount = Math.Round(t.SubTotal * t.DiscountPer / 100D, 2)
        t.VATPer = Math.Max(ParseAmount(txtVATPer.Text), 0D)
        t.VATAmount = Math.Round((t.SubTotal - t.Discount) * t.VATPer / 100D, 2)
        t.FreightCharges = Math.Max(ParseAmount(txtFreightCharges.Text), 0D)
        t.OtherCharges = Math.Max(ParseAmount(txtOtherCharges.Text), 0D)
        t.Total = t.SubTotal - t.Discount + t.VATAmount + t.FreightCharges + t.OtherCharges
        ' Round-off and previous due are not clamped, so either may be negative.
        t.RoundOff = ParseAmount(txtRoundOff.Text)
        t.PreviousDue = ParseAmount(txtPreviousDue.Text)
        t.GrandTotal = t.Total + t.RoundOff + t.PreviousDue
        ' A credit invoice takes the typed payment, at least 0; a cash invoice ignores the box.
        t.TotalPayment = If(IsCashPurchase(), t.Total + t.RoundOff, Math.Max(ParseAmount(txtTotalPayment.Text), 0D))
        t.PaymentDue = t.GrandTotal - t.TotalPayment
        Return t
    End Function

    Private Function IsCashPurchase() As Boolean
        ' An empty selection converts to blank text and so counts as credit.
        Return Convert.ToString(cmbPurchaseType.SelectedItem) = PurchaseTypeCash
    End Function

    Private Sub RecalculateTotals()
        ' Skipped while code is writing, so the boxes written below do not come back here through
        ' TextChanged.
        If _updating Then Exit Sub
        Dim t = CalculateTotals()
        _updating = True
        Try
            txtSubTotal.Text = t.SubTotal.ToString("0.00")
            txtDiscount.Text = t.Discount.ToString("0.00")
            txtVATAmt.Text = t.VATAmount.ToString("0.00")
            txtTotal.Text = t.Total.ToString("0.00")
            txtGrandTotal.Text = t.GrandTotal.ToString("0.00")
            ' Only a cash invoice overwrites the payment box, and the box is read-only then; a
            ' credit invoice keeps what was typed.
            If IsCashPurchase() Then txtTotalPayment.Text = t.TotalPayment.ToString("0.00")
            txtTotalPayment.ReadOnly = IsCashPurchase()
            txtPaymentDue.Text = t.PaymentDue.ToString("0.00")
            ' Counts grid rows, so a product held in two units or expiries counts twice.
            lblItemsCount.Text = "عدد الأصناف: " & DataGridView1.Rows.Count.ToString("N0")
        Finally
            _updating = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles every typed input the totals read except previous due; txtTotalPayment is among
    ''' them, which is why RecalculateTotals guards with _updating.
    ''' </summary>
    Private Sub TotalsInput_TextChanged(sender As Object, e As EventArgs) Handles txtDiscountPer.TextChanged, txtVATPer.TextChanged, txtFreightCharges.TextChanged, txtOtherCharges.TextChanged, txtRoundOff.TextChanged, txtTotalPayment.TextChanged
        RecalculateTotals()
    End Sub

    Private Sub cmbPurchaseType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPurchaseType.SelectedIndexChanged
        ' Switching to credit by hand clears the payment to 0; switching to cash needs no reset
        ' because the payment is then computed.
        If Not _updating AndAlso Not IsCashPurchase() Then txtTotalPayment.Text = "0"
        RecalculateTotals()
    End Sub
#End Region

#Region "Product and supplier pickers"
    Private Sub OpenProductLookup(Optional searchText As String = "")
        ' The lookup is modal, owned by this form, and filtered to the selected warehouse.
        Using lookup As New frmProductPurchaseLookup()
            lookup.Owner = Me
            lookup.SetWarehouseFilterContext(WarehouseHelper.GetSelectedWarehouseId(cmbstore), WarehouseHelper.GetSelectedWarehouseName(cmbstore))
            ' A non-empty search text is placed in the lookup's search box before it opens.
            If searchText <> "" Then lookup.txtSearch.Text = searchText
            lookup.ShowDialog(Me)
        End Using
        txtBarcode.Focus()
    End Sub

    Private Sub btnAddProduct_Click(sender As Object, e As EventArgs) Handles btnAddProduct.Click
        OpenProductLookup()
    End Sub

    ''' <summary>
    ''' A scanned barcode or typed code adds one unit of the product's default purchase unit. Text
    ''' that matches no product opens the lookup searching by name when that option is on.
    ''' </summary>
    Private Sub txtBarcode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBarcode.KeyDown
        ' Only Enter acts, and it is suppressed so the text box does not process it further.
        If e.KeyCode <> Keys.Enter Then Exit Sub
        e.SuppressKeyPress = True
        Dim code = txtBarcode.Text.Trim()
        ' Enter on an empty box opens the lookup instead.
        If code = "" Then
            OpenProductLookup()
            Exit Sub
        End If
        Try
            ' A match clears the box for the next scan; a miss either opens the lookup with the
            ' text as its search or warns and selects the text for retyping.
            If AddProductByCode(code) Then
                txtBarcode.Clear()
            ElseIf AppRuntimeSettings.IsPurchaseGridNameSearchEnabled() Then
                txtBarcode.Clear()
                OpenProductLookup(code)
            Else
                MessageBox.Show("لا يوجد صنف بهذا الكود أو الباركود.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtBarcode.SelectAll()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Finds a usable product by barcode, extra barcode or code and adds it. False when none matches.</summary>
    Friend Function AddProductByCode(code As String) As Boolean
        Dim productId As Integer = 0
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Only products passing the usable filter match; the barcode, the code and the extra
            ' barcode are compared with the same parameter, and among several matches the lowest
            ' PID wins.
            Using cmd As New SqlCommand("SELECT TOP 1 p.PID FROM dbo.Product p WHERE " & ProductDealingHelper.ProductUsableSql("p") &
                                        " AND (RTRIM(ISNULL(p.Barcode,''))=@Code OR RTRIM(p.ProductCode)=@Code OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("p", "@Code") & ") ORDER BY p.PID", cn)
                cmd.Parameters.AddWithValue("@Code", code)
                ' No row gives Nothing, which becomes blank text and then 0, so the method returns
                ' False.
                productId = CInt(Val(Convert.ToString(cmd.ExecuteScalar())))
            End Using
        End Using
        If productId <= 0 Then Return False
        Dim card = ReadProductCard(productId)
        Dim barcode = Convert.ToString(card("Barcode"))
        ' A product found by code or extra barcode that has no main barcode keeps the scanned text
        ' as the line's barcode.
        If barcode = "" Then barcode = code
        ' Adds 1 unit at level 0, which AddProductRow turns into the default purchase unit, with
        ' no bonus and the default expiry; a selectedPrice of -1 makes the selling price come from
        ' the card.
        AddProductRow(productId.ToString(CultureInfo.InvariantCulture), Convert.ToString(card("ProductCode")),
                      AppRuntimeSettings.PickProductDisplayName(Convert.ToString(card("ProductName")), Convert.ToString(card("ProductNameAr"))),
                      barcode, CDbl(card("CostPrice")), CDec(card("SellingPrice")), CDec(card("Discount")), CDec(card("VAT")),
                      1D, 0, GetDefaultPurchaseExpiryTextForLookup(productId), 0D, -1D)
        Return True
    End Function

    Private Sub btnSelectSupplier_Click(sender As Object, e As EventArgs) Handles btnSelectSupplier.Click
        Using supplierList As New frmSupplierRecord()
            supplierList.lblSet.Text = "Purchase"
            supplierList.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnPrintBarcode_Click(sender As Object, e As EventArgs) Handles btnPrintBarcode.Click
        frmBarcodeLabelPrinting.PrintPurchaseBarcodeLabels(Me, DataGridView1)
    End Sub
#End Region

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        NewInvoice()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveInvoice()
    End Sub

    ''' <summary>
    ''' F2 opens the product lookup and F10 saves; each suppresses its key.
    ''' </summary>
    Private Sub frmPurchaseEntry_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F2
                e.SuppressKeyPress = True
                OpenProductLookup()
            Case Keys.F10
                e.SuppressKeyPress = True
                SaveInvoice()
        End Select
    End Sub
End Class
