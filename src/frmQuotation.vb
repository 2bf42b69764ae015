Imports System.Data.SqlClient

''' <summary>
''' Price quotation for a customer (Quotation with its lines in Quotation_Join): products by code
''' or through the product lookup, quantities, discounts and VAT; the saved quotations are listed
''' on the second tab. A quotation moves no stock and no money.
''' </summary>
Partial Public Class frmQuotation

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The list is loaded only after Reset succeeds; an error from either step is shown in a
    ''' message box, and the form stays open.
    ''' </summary>
    Private Sub frmQuotation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Reset()
            LoadQuotationList()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Opens on the list of saved quotations (menu «قائمة عروض الأسعار»).</summary>
    Public Sub ShowList()
        ' The list is refreshed before the tab is switched, so it always shows the current saved
        ' quotations rather than those from when the form first loaded.
        LoadQuotationList()
        tabMain.SelectedTab = tabList
    End Sub

    ''' <summary>
    ''' This puts the entry tab back to a blank quotation with the cash customer. Delete is disabled
    ''' because no saved quotation is shown, and UpdateTotal over the empty grid writes "0.00".
    ''' </summary>
    Public Sub Reset()
        txtQuotationID.Text = ""
        txtQuotationNo.Text = ""
        dtpDate.Value = Date.Today
        txtRemarks.Text = ""
        txtProductCode.Text = ""
        txtQty.Text = "1"
        dgwItems.Rows.Clear()
        ApplyCustomer("ID=@V", CashCustomerHelper.GetCashCustomerRowId(cs))
        btnDelete.Enabled = False
        UpdateTotal()
    End Sub

    Private Function ApplyCustomer(condition As String, value As Object) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 ID, RTRIM(ISNULL(CustomerID,N'')), RTRIM(ISNULL(Name,N'')) FROM dbo.Customer WHERE " & condition & " ORDER BY ID", cn)
                cmd.Parameters.AddWithValue("@V", value)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return False
                    txtCID.Text = Convert.ToString(rd(0))
                    txtCustomerID.Text = CashCustomerHelper.GetCustomerDisplayCode(rd.GetString(1))
                    txtCustomerName.Text = rd.GetString(2)
                    Return True
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Enter in the code box looks up the code exactly. A value that IsCashCustomerCode accepts is
    ''' replaced by GetCashCustomerCode(cs) first. Enter in the name box tries the exact trimmed
    ''' name, and only when that fails a contains-match, because OrElse short-circuits.
    ''' </summary>
    Private Sub Customer_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCustomerID.KeyDown, txtCustomerName.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        ' SuppressKeyPress keeps the Enter key from reaching the text box itself.
        e.SuppressKeyPress = True
        Dim value = DirectCast(sender, TextBox).Text.Trim()
        Dim found = If(sender Is txtCustomerID, ApplyCustomer("RTRIM(CustomerID)=@V", If(CashCustomerHelper.IsCashCustomerCode(value), CashCustomerHelper.GetCashCustomerCode(cs), value)),
                       ApplyCustomer("RTRIM(Name)=@V", value) OrElse ApplyCustomer("Name LIKE @V", "%" & value & "%"))
        If Not found Then MessageBox.Show("لم يتم العثور على العميل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Enter in either the code or the quantity box adds the code currently in the product box. The
    ''' user can therefore type a quantity and press Enter.
    ''' </summary>
    Private Sub txtProductCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtProductCode.KeyDown, txtQty.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        e.SuppressKeyPress = True
        btnAdd.PerformClick()
    End Sub

    ''' <summary>
    ''' An empty code does nothing. A product matches by code, by barcode or by the
    ''' ProductBarcodeHelper condition, and only among rows that pass ProductUsableSql.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim code = txtProductCode.Text.Trim()
        If code = "" Then Return
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP 1 p.PID, RTRIM(p.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", ISNULL(p.SellingPrice,0), ISNULL(p.VAT,0) FROM dbo.Product p WHERE " & ProductDealingHelper.ProductUsableSql("p") &
                                        " AND (RTRIM(p.ProductCode)=@V OR RTRIM(p.Barcode)=@V OR " & ProductBarcodeHelper.ProductBarcodeEqualsSql("p", "@V") & ")", cn)
                cmd.Parameters.AddWithValue("@V", code)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then
                        ' It returns before the box is cleared, so the unknown code stays in place
                        ' for correction.
                        MessageBox.Show("الصنف غير موجود.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return
                    End If
                    ' A product added by code starts with a 0% discount and the product's own VAT
                    ' percent.
                    AddSelectedQuotationProduct(Convert.ToInt32(rd(0)), rd.GetString(1), Convert.ToString(rd(2)), Convert.ToDecimal(rd(3)), 0D, Convert.ToDecimal(rd(4)))
                End Using
            End Using
        End Using
        ' The box is cleared and refocused only after a successful add, ready for the next code.
        txtProductCode.Text = ""
        txtProductCode.Focus()
    End Sub

    Private Sub btnLookup_Click(sender As Object, e As EventArgs) Handles btnLookup.Click
        ' The lookup is modal and owned by this form; nothing is read back here after it closes.
        Using lookup As New frmProductAuditLookup()
            lookup.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Adds a product (from the code box or the product lookup) with the quantity typed; the same
    ''' product again raises its quantity.
    ''' </summary>
    Public Sub AddSelectedQuotationProduct(productId As Integer, productCode As String, productName As String, sellingPrice As Decimal, discountPer As Decimal, vatPer As Decimal)
        ' Val reads the leading number and CInt rounds halves to even, so "2.5" gives 2. Anything
        ' below 1, including blank or non-numeric text, becomes 1.
        Dim qty = Math.Max(1, CInt(Val(txtQty.Text)))
        ' Rows are matched on colPID. When the product is already listed, only its quantity grows;
        ' the row keeps its existing price, discount and VAT, and the values passed in are
        ' ignored.
        Dim row = dgwItems.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(r) CInt(Val(r.Cells("colPID").Value)) = productId)
        If row Is Nothing Then
            row = dgwItems.Rows(dgwItems.Rows.Add())
            row.Cells("colPID").Value = productId
            row.Cells("colCode").Value = productCode
            row.Cells("colName").Value = productName
            row.Cells("colPrice").Value = sellingPrice
            row.Cells("colQty").Value = qty
            row.Cells("colDiscountPer").Value = discountPer
            row.Cells("colVATPer").Value = vatPer
        Else
            row.Cells("colQty").Value = CInt(Val(row.Cells("colQty").Value)) + qty
        End If
        ' txtQty returns to 1 after each add. LoadQuotation therefore sets it again before every
        ' line it adds.
        RecalculateRow(row)
        txtQty.Text = "1"
        UpdateTotal()
    End Sub

    ''' <summary>
    ''' The amount is price × quantity. The discount is taken on the amount, and VAT on the amount
    ''' less the discount, each rounded to 2 places (halves to even). For example, price 12.50 and
    ''' qty 3 give 37.50. A 10% discount gives 3.75. VAT 15% on 33.75 gives 5.06, for a total of
    ''' 38.81.
    ''' </summary>
    Private Shared Sub RecalculateRow(row As DataGridViewRow)
        Dim amount = Math.Round(CDec(Val(row.Cells("colPrice").Value)) * CInt(Val(row.Cells("colQty").Value)), 2)
        Dim discount = Math.Round(amount * CDec(Val(row.Cells("colDiscountPer").Value)) / 100D, 2)
        Dim vat = Math.Round((amount - discount) * CDec(Val(row.Cells("colVATPer").Value)) / 100D, 2)
        row.Cells("colAmount").Value = amount
        row.Cells("colDiscount").Value = discount
        row.Cells("colVAT").Value = vat
        row.Cells("colTotal").Value = amount - discount + vat
    End Sub

    ''' <summary>
    ''' After any cell edit, a quantity of 0 or less becomes 1, and a discount percent outside 0 to
    ''' 100 becomes 0. The row and the grand total are then recomputed.
    ''' </summary>
    Private Sub dgwItems_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgwItems.CellEndEdit
        Dim row = dgwItems.Rows(e.RowIndex)
        If CInt(Val(row.Cells("colQty").Value)) <= 0 Then row.Cells("colQty").Value = 1
        If CDec(Val(row.Cells("colDiscountPer").Value)) < 0D OrElse CDec(Val(row.Cells("colDiscountPer").Value)) > 100D Then row.Cells("colDiscountPer").Value = 0D
        RecalculateRow(row)
        UpdateTotal()
    End Sub

    Private Sub dgwItems_KeyDown(sender As Object, e As KeyEventArgs) Handles dgwItems.KeyDown
        If e.KeyCode <> Keys.Delete OrElse dgwItems.CurrentRow Is Nothing Then Return
        ' Handled stops the grid from processing the Delete key itself once the row has been
        ' removed here.
        e.Handled = True
        dgwItems.Rows.Remove(dgwItems.CurrentRow)
        UpdateTotal()
    End Sub

    Private Sub UpdateTotal()
        ' This sum is what the save writes as GrandTotal, read back through Val from this text.
        txtGrandTotal.Text = dgwItems.Rows.Cast(Of DataGridViewRow)().Sum(Function(r) CDec(Val(r.Cells("colTotal").Value))).ToString("0.00")
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' EndEdit commits a cell still being edited, so CellEndEdit recalculates the row before
        ' the checks and the save.
        dgwItems.EndEdit()
        ' Saving needs at least one line and a customer row ID above 0.
        If dgwItems.Rows.Count = 0 OrElse Val(txtCID.Text) <= 0 Then
            MessageBox.Show("اختر العميل وأضف صنفًا واحدًا على الأقل.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Try
            PersistQuotation()
            LoadQuotationList()
            ' The number shown is the one assigned by PersistQuotation for a new quotation.
            MessageBox.Show("تم حفظ عرض السعر رقم " & txtQuotationNo.Text & ".", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>Inserts a new quotation (next Q_ID, numbered the same) or replaces the lines of the one shown.</summary>
    Friend Function PersistQuotation() As Integer
        ' The total is refreshed so the header's GrandTotal matches the grid lines being saved.
        UpdateTotal()
        Dim quotationId = CInt(Val(txtQuotationID.Text))
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using tr = cn.BeginTransaction()
                If quotationId <= 0 Then
                    ' A blank or zero ID means a new quotation. It takes MAX(Q_ID)+1 under UPDLOCK
                    ' and HOLDLOCK inside the transaction, so two simultaneous saves block each
                    ' other instead of taking the same ID. The quotation number is set equal to
                    ' that ID.
                    Using cmd As New SqlCommand("SELECT ISNULL(MAX(Q_ID),0)+1 FROM dbo.Quotation WITH(UPDLOCK,HOLDLOCK)", cn, tr)
                        quotationId = Convert.ToInt32(cmd.ExecuteScalar())
                    End Using
                    txtQuotationNo.Text = quotationId.ToString()
                End If
                ' All existing lines are deleted, and the header is updated or inserted. The grid
                ' lines are then written again below, so saving always replaces the whole set of
                ' lines. An update leaves QuotationNo unchanged.
                Using cmd As New SqlCommand("DELETE dbo.Quotation_Join WHERE QuotationID=@ID;
IF EXISTS(SELECT 1 FROM dbo.Quotation WHERE Q_ID=@ID)
 UPDATE dbo.Quotation SET [Date]=@Date,CustomerID=@Customer,GrandTotal=@Total,Remarks=@Remarks WHERE Q_ID=@ID
ELSE
 INSERT dbo.Quotation(Q_ID,QuotationNo,[Date],CustomerID,GrandTotal,Remarks) VALUES(@ID,@No,@Date,@Customer,@Total,@Remarks);", cn, tr)
                    cmd.Parameters.AddWithValue("@ID", quotationId)
                    cmd.Parameters.AddWithValue("@No", txtQuotationNo.Text)
                    cmd.Parameters.AddWithValue("@Date", dtpDate.Value.Date)
                    cmd.Parameters.AddWithValue("@Customer", CInt(Val(txtCID.Text)))
                    cmd.Parameters.AddWithValue("@Total", CDec(Val(txtGrandTotal.Text)))
                    cmd.Parameters.AddWithValue("@Remarks", txtRemarks.Text.Trim())
                    cmd.ExecuteNonQuery()
                End Using
                ' Each grid row becomes one insert in the same transaction. If any statement
                ' throws, the transaction is disposed without Commit and rolled back, and the
                ' error reaches btnSave_Click.
                For Each row As DataGridViewRow In dgwItems.Rows
                    Using cmd As New SqlCommand("INSERT dbo.Quotation_Join(QuotationID,ProductID,Cost,Qty,Amount,DiscountPer,Discount,VATPer,VAT,TotalAmount) VALUES(@ID,@Product,@Price,@Qty,@Amount,@DiscountPer,@Discount,@VATPer,@VAT,@Total)", cn, tr)
                        cmd.Parameters.AddWithValue("@ID", quotationId)
                        cmd.Parameters.AddWithValue("@Product", CInt(Val(row.Cells("colPID").Value)))
                        cmd.Parameters.AddWithValue("@Price", CDec(Val(row.Cells("colPrice").Value)))
                        ' The quantity is stored as an integer, matching the CInt used in
                        ' RecalculateRow.
                        cmd.Parameters.AddWithValue("@Qty", CInt(Val(row.Cells("colQty").Value)))
                        cmd.Parameters.AddWithValue("@Amount", CDec(Val(row.Cells("colAmount").Value)))
                        cmd.Parameters.AddWithValue("@DiscountPer", CDec(Val(row.Cells("colDiscountPer").Value)))
                        cmd.Parameters.AddWithValue("@Discount", CDec(Val(row.Cells("colDiscount").Value)))
                        cmd.Parameters.AddWithValue("@VATPer", CDec(Val(row.Cells("colVATPer").Value)))
                        cmd.Parameters.AddWithValue("@VAT", CDec(Val(row.Cells("colVAT").Value)))
                        cmd.Parameters.AddWithValue("@Total", CDec(Val(row.Cells("colTotal").Value)))
                        cmd.ExecuteNonQuery()
                    End Using
                Next
                tr.Commit()
            End Using
        End Using
        ' Once the ID is set, the next save updates this quotation instead of inserting another.
        txtQuotationID.Text = quotationId.ToString()
        btnDelete.Enabled = True
        Return quotationId
    End Function

    Private Sub LoadQuotationList()
        Dim table As New DataTable()
        ' Quotations are listed newest ID first, with the Arabic aliases as column headers. Q_ID
        ' is kept but hidden, because the double-click handler reads it.
        Using adapter As New SqlDataAdapter("SELECT q.Q_ID, RTRIM(q.QuotationNo) AS [رقم العرض], q.[Date] AS [التاريخ], RTRIM(ISNULL(c.Name,N'')) AS [العميل], q.GrandTotal AS [الإجمالي], q.Remarks AS [ملاحظات] FROM dbo.Quotation q LEFT JOIN dbo.Customer c ON c.ID=q.CustomerID ORDER BY q.Q_ID DESC", cs)
            adapter.Fill(table)
        End Using
        dgwList.DataSource = table
        dgwList.Columns("Q_ID").Visible = False
    End Sub

    Private Sub dgwList_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgwList.CellDoubleClick
        ' A double-click on the header row has index -1 and is ignored.
        If e.RowIndex < 0 Then Return
        LoadQuotation(Convert.ToInt32(dgwList.Rows(e.RowIndex).Cells("Q_ID").Value))
        tabMain.SelectedTab = tabEntry
    End Sub

    Friend Sub LoadQuotation(quotationId As Integer)
        ' Reset runs first, so an ID with no header row leaves a blank quotation.
        Reset()
        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim customerId As Integer
            Using cmd As New SqlCommand("SELECT RTRIM(QuotationNo), [Date], CustomerID, ISNULL(Remarks,N'') FROM dbo.Quotation WHERE Q_ID=@ID", cn)
                cmd.Parameters.AddWithValue("@ID", quotationId)
                Using rd = cmd.ExecuteReader()
                    If Not rd.Read() Then Return
                    txtQuotationID.Text = quotationId.ToString()
                    txtQuotationNo.Text = rd.GetString(0)
                    dtpDate.Value = Convert.ToDateTime(rd(1))
                    customerId = Convert.ToInt32(rd(2))
                    txtRemarks.Text = rd.GetString(3)
                End Using
            End Using
            ' If the stored customer no longer exists, ApplyCustomer finds nothing and the cash
            ' customer set by Reset remains.
            ApplyCustomer("ID=@V", customerId)
            Using cmd As New SqlCommand("SELECT j.ProductID, RTRIM(ISNULL(p.ProductCode,N'')), " & AppRuntimeSettings.ProductDisplayNameSql("p") & ", j.Cost, j.Qty, j.DiscountPer, j.VATPer FROM dbo.Quotation_Join j LEFT JOIN dbo.Product p ON p.PID=j.ProductID WHERE j.QuotationID=@ID ORDER BY j.QJ_ID", cn)
                cmd.Parameters.AddWithValue("@ID", quotationId)
                Using rd = cmd.ExecuteReader()
                    ' Lines are rebuilt through AddSelectedQuotationProduct with the stored cost,
                    ' quantity, discount and VAT percents. Amounts, discounts and VAT are
                    ' therefore recalculated rather than read from the stored columns, and lines
                    ' for the same product merge into one row.
                    While rd.Read()
                        txtQty.Text = Convert.ToString(rd(4))
                        AddSelectedQuotationProduct(Convert.ToInt32(rd(0)), rd.GetString(1), Convert.ToString(rd(2)), Convert.ToDecimal(rd(3)), Convert.ToDecimal(rd(5)), Convert.ToDecimal(rd(6)))
                    End While
                End Using
            End Using
        End Using
        btnDelete.Enabled = True
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim quotationId = CInt(Val(txtQuotationID.Text))
        ' Deletion needs a saved ID and an explicit Yes; the default button is No.
        If quotationId <= 0 OrElse MessageBox.Show("حذف عرض السعر رقم " & txtQuotationNo.Text & "؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The lines are deleted before the header, in one batch.
            Using cmd As New SqlCommand("DELETE dbo.Quotation_Join WHERE QuotationID=@ID; DELETE dbo.Quotation WHERE Q_ID=@ID;", cn)
                cmd.Parameters.AddWithValue("@ID", quotationId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' After the deletion the entry tab is blanked and the list refreshed.
        Reset()
        LoadQuotationList()
    End Sub

    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        Reset()
    End Sub

    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        ' An empty grid prints nothing.
        If dgwItems.Rows.Count = 0 Then Return
        ' The title includes the number only when one is shown. The "-" entries are separators,
        ' and each item line reads "name × qty" with its line total.
        Dim lines As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("عرض سعر" & If(txtQuotationNo.Text <> "", " رقم " & txtQuotationNo.Text, ""), Nothing),
            New KeyValuePair(Of String, String)("التاريخ", dtpDate.Value.ToString("dd/MM/yyyy")),
            New KeyValuePair(Of String, String)("العميل", txtCustomerName.Text),
            New KeyValuePair(Of String, String)("-", "")}
        For Each row As DataGridViewRow In dgwItems.Rows
            lines.Add(New KeyValuePair(Of String, String)(Convert.ToString(row.Cells("colName").Value) & " × " & Convert.ToString(row.Cells("colQty").Value), CDec(Val(row.Cells("colTotal").Value)).ToString("0.00")))
        Next
        lines.Add(New KeyValuePair(Of String, String)("-", ""))
        lines.Add(New KeyValuePair(Of String, String)("الإجمالي", txtGrandTotal.Text))
        Try
            frmPOS.PrintReceiptLines(Me, lines, Text, True, 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
