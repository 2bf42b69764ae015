Imports System.Data.SqlClient

''' <summary>
''' The customer requests: items customers asked for that were missing, by status (waiting,
''' arrived, notified, delivered, cancelled), customer, phone or product. From here a request is
''' registered or edited (frmCustomerRequestEntry), a deposit is taken, customers are told on
''' WhatsApp or marked as told by phone, requests are delivered, turned into a sales invoice or
''' cancelled, each request's history is shown, and the requests' settings are kept.
''' </summary>
Public Class frmCustomerRequests
    Inherits Form

    ''' <summary>
    ''' The user ID is passed to the entry form and to every helper call that records or performs an
    ''' action. It defaults to empty.
    ''' </summary>
    Public Property CurrentUserId As String = ""
    Friend ReadOnly cmbStatus As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 110}
    Friend ReadOnly txtSearch As New TextBox With {.Width = 170}
    Friend ReadOnly txtProduct As New TextBox With {.Width = 170, .ReadOnly = True}
    Friend ReadOnly btnProduct As New Button With {.Text = "صنف…"}
    Friend ReadOnly btnClearProduct As New Button With {.Text = "كل الأصناف"}
    Friend ReadOnly btnRefresh As New Button With {.Text = "تحديث"}
    Friend ReadOnly dgw As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .RowHeadersVisible = False,
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill, .BackgroundColor = Color.White}
    Friend ReadOnly btnNew As New Button With {.Text = "طلب جديد"}
    Friend ReadOnly btnEdit As New Button With {.Text = "تعديل"}
    ''' <summary>
    ''' The minimum stays at the NumericUpDown default of zero, so this box cannot give a negative
    ''' deposit.
    ''' </summary>
    Friend ReadOnly numDeposit As New NumericUpDown With {.Maximum = 1000000D, .DecimalPlaces = 2, .Width = 90}
    Friend ReadOnly btnDeposit As New Button With {.Text = "عربون"}
    Friend ReadOnly btnNotify As New Button With {.Text = "إبلاغ واتساب"}
    Friend ReadOnly btnNotified As New Button With {.Text = "تم الإبلاغ (تليفون)"}
    Friend ReadOnly btnDelivered As New Button With {.Text = "تم التسليم"}
    Friend ReadOnly btnInvoice As New Button With {.Text = "فاتورة بيع"}
    Friend ReadOnly btnCancel As New Button With {.Text = "إلغاء الطلب"}
    Friend ReadOnly btnHistory As New Button With {.Text = "سجل الطلب"}
    Friend ReadOnly btnSettings As New Button With {.Text = "إعدادات الطلبات"}
    Friend ReadOnly lblStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 26, .TextAlign = ContentAlignment.MiddleRight}
    ''' <summary>
    ''' Nothing means no product filter. SetSelectedLookupProduct sets it and the clear button
    ''' resets it.
    ''' </summary>
    Private _productId As Integer?

    Public Sub New()
        Text = "طلبات العملاء"
        StartPosition = FormStartPosition.CenterParent
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        Font = New Font("Tahoma", 10)
        ClientSize = New Size(1100, 600)
        ' The item index maps to the status stored in the database. Item 0 means the open statuses
        ' 0 to 2, items 1 to 5 mean status index minus one, and item 6 means no status filter.
        ' Setting SelectedIndex here runs before the handler is attached, so the constructor does
        ' not query.
        cmbStatus.Items.AddRange({"المفتوحة", "منتظر", "وصل", "تم الإبلاغ", "تم التسليم", "ملغي", "الكل"})
        cmbStatus.SelectedIndex = 0
        Dim filters As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 40, .Padding = New Padding(4)}
        filters.Controls.AddRange({New Label With {.Text = "الحالة", .AutoSize = True}, cmbStatus, New Label With {.Text = "بحث", .AutoSize = True}, txtSearch,
                                   New Label With {.Text = "الصنف", .AutoSize = True}, txtProduct, btnProduct, btnClearProduct, btnRefresh})
        Dim actions As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 44, .Padding = New Padding(4)}
        actions.Controls.AddRange({btnNew, btnEdit, numDeposit, btnDeposit, btnNotify, btnNotified, btnDelivered, btnInvoice, btnCancel, btnHistory, btnSettings})
        For Each b As Button In filters.Controls.OfType(Of Button)().Concat(actions.Controls.OfType(Of Button)())
            b.AutoSize = True
        Next
        ' The grid is added first, so it is docked last and fills what the filter bar, action bar
        ' and status label leave.
        Controls.AddRange({dgw, actions, lblStatus, filters})
        AddHandler cmbStatus.SelectedIndexChanged, Sub() LoadRequests()
        AddHandler txtSearch.KeyDown, Sub(s As Object, e As KeyEventArgs) If e.KeyCode = Keys.Enter Then LoadRequests()
        AddHandler btnRefresh.Click, Sub() LoadRequests()
        AddHandler btnProduct.Click, AddressOf btnProduct_Click
        AddHandler btnClearProduct.Click, Sub()
                                              _productId = Nothing
                                              txtProduct.Text = ""
                                              LoadRequests()
                                          End Sub
        AddHandler btnNew.Click, Sub() OpenEntry(0)
        ' Editing needs exactly one selected row. Several rows or none do nothing.
        AddHandler btnEdit.Click, Sub() If SelectedIds().Count = 1 Then OpenEntry(SelectedIds()(0))
        ' With no selected row, FirstOrDefault gives 0, which OpenEntry treats as a new request.
        AddHandler dgw.CellDoubleClick, Sub(s As Object, e As DataGridViewCellEventArgs) If e.RowIndex >= 0 Then OpenEntry(SelectedIds().FirstOrDefault())
        AddHandler btnDeposit.Click, AddressOf btnDeposit_Click
        AddHandler btnNotify.Click, AddressOf btnNotify_Click
        AddHandler btnNotified.Click, Sub() Act(Sub(ids) CustomerRequestHelper.MarkCustomerRequestsNotifiedManually(cs, ids, CurrentUserId))
        AddHandler btnDelivered.Click, Sub() Act(Sub(ids) CustomerRequestHelper.MarkCustomerRequestsDeliveredManually(cs, ids, CurrentUserId))
        AddHandler btnInvoice.Click, AddressOf btnInvoice_Click
        AddHandler btnCancel.Click, AddressOf btnCancel_Click
        AddHandler btnHistory.Click, AddressOf btnHistory_Click
        AddHandler btnSettings.Click, Sub() ShowSettings()
        ' Requests load only when EnsureCustomerRequestSchema returns True. Otherwise the form
        ' opens with an empty grid.
        AddHandler Load, Sub() If CustomerRequestHelper.EnsureCustomerRequestSchema(cs) Then LoadRequests()
    End Sub

    ''' <summary>The newest 1000 requests that pass the filters.</summary>
    Friend Sub LoadRequests()
        ' Each filter adds one condition, and all of them are joined with AND.
        Dim where As New List(Of String)
        Select Case cmbStatus.SelectedIndex
            Case 0 : where.Add("r.Status IN (0,1,2)")
            ' For example, SelectedIndex 3 gives "r.Status=2", the same status the open filter
            ' includes along with 0 and 1.
            Case 1 To 5 : where.Add("r.Status=" & (cmbStatus.SelectedIndex - 1).ToString())
        End Select
        ' The search matches the customer name, phone, customer code or product name, anywhere in
        ' the field.
        If txtSearch.Text.Trim() <> "" Then where.Add("(r.CustomerName LIKE @Like OR ISNULL(r.Phone,N'') LIKE @Like OR ISNULL(r.CustomerCode,N'') LIKE @Like OR r.ProductName LIKE @Like)")
        If _productId.HasValue Then where.Add("r.ProductID=@Product")
        Dim table As New DataTable()
        Using cn As New SqlConnection(cs)
            Using da As New SqlDataAdapter("SELECT TOP 1000 r.ID, ISNULL(r.OrderNo, r.ID) AS OrderNo, r.RequestDate, ISNULL(r.CustomerCode,N'') AS CustomerCode, r.CustomerName, ISNULL(r.Phone,N'') AS Phone, " &
                                           "r.ProductName, r.RequestedBaseQty, r.Status, r.DepositAmount, ISNULL(r.Notes,N'') AS Notes, ISNULL(r.CustomerReplyText,N'') AS CustomerReplyText " &
                                           "FROM dbo.CustomerRequest r" & If(where.Count = 0, "", " WHERE " & String.Join(" AND ", where)) & " ORDER BY r.ID DESC", cn)
                ' Both parameters are always added. When their condition is left out, the query
                ' simply does not reference them.
                da.SelectCommand.Parameters.AddWithValue("@Like", "%" & txtSearch.Text.Trim() & "%")
                da.SelectCommand.Parameters.AddWithValue("@Product", If(_productId, 0))
                da.Fill(table)
            End Using
        End Using
        ' The request number is computed on the client and placed right after the hidden ID
        ' column. The status text is added as the last column.
        table.Columns.Add("RequestNo", GetType(String)).SetOrdinal(1)
        table.Columns.Add("StatusText", GetType(String))
        For Each row As DataRow In table.Rows
            row("RequestNo") = CustomerRequestHelper.FormatRequestNo(CInt(row("ID")))
            row("StatusText") = CustomerRequestHelper.GetRequestStatusText(CInt(row("Status")))
        Next
        dgw.DataSource = table
        ' These columns are hidden but are still read by SelectedIds, by the deposit action and
        ' when the status is turned into text.
        For Each hidden In {"ID", "Status", "CustomerCode"}
            dgw.Columns(hidden).Visible = False
        Next
        For Each header In {Tuple.Create("RequestNo", "رقم الطلب"), Tuple.Create("OrderNo", "الأوردر"), Tuple.Create("RequestDate", "التاريخ"), Tuple.Create("CustomerName", "العميل"),
                            Tuple.Create("Phone", "الموبايل"), Tuple.Create("ProductName", "الصنف"), Tuple.Create("RequestedBaseQty", "الكمية"), Tuple.Create("StatusText", "الحالة"),
                            Tuple.Create("DepositAmount", "العربون"), Tuple.Create("Notes", "ملاحظات"), Tuple.Create("CustomerReplyText", "رد العميل")}
            dgw.Columns(header.Item1).HeaderText = header.Item2
        Next
        dgw.Columns("RequestDate").DefaultCellStyle.Format = "yyyy/MM/dd hh:mm tt"
        lblStatus.Text = "عدد الطلبات: " & table.Rows.Count.ToString()
    End Sub

    Friend Function SelectedIds() As List(Of Integer)
        ' IDs come from the hidden ID cell of every selected grid row, so the selection decides
        ' which requests each action touches.
        Return dgw.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("ID").Value)).ToList()
    End Function

    ''' <summary>Filters on the product picked in the product lookup.</summary>
    Public Sub SetSelectedLookupProduct(productCode As String, productName As String, barcode As String)
        ' A blank product code falls back to the barcode, and either one is trimmed.
        Dim code As String = If(If(productCode, "").Trim() = "", If(barcode, "").Trim(), productCode.Trim())
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' A match on the code or the barcode is accepted. With more than one match, TOP 1
            ' takes whichever row the server returns first.
            Using cmd As New SqlCommand("SELECT TOP 1 PID FROM dbo.Product WHERE RTRIM(ProductCode)=@Code OR RTRIM(ISNULL(Barcode,N''))=@Code", cn)
                cmd.Parameters.AddWithValue("@Code", code)
                Dim id As Object = cmd.ExecuteScalar()
                ' With no match, the filter is cleared and the product box emptied, so the reload
                ' shows requests for all products.
                _productId = If(id Is Nothing OrElse id Is DBNull.Value, CType(Nothing, Integer?), CInt(id))
            End Using
        End Using
        txtProduct.Text = If(_productId.HasValue, productName, "")
        LoadRequests()
    End Sub

    Private Sub btnProduct_Click(sender As Object, e As EventArgs)
        frmProductAuditLookup.SetWarehouseFilterContext(Nothing, "")
        frmProductAuditLookup.ResetLookup(False)
        frmProductAuditLookup.Tag = Me
        ' The lookup is shown modally, with this form in its Tag.
        frmProductAuditLookup.ShowDialog(Me)
    End Sub

    Private Sub OpenEntry(requestId As Integer)
        ' The entry form is disposed when this block ends. ID 0 opens it for a new request.
        Using entry As New frmCustomerRequestEntry With {.CurrentUserId = CurrentUserId}
            Try
                If requestId > 0 Then entry.LoadForEdit(requestId)
            Catch ex As InvalidOperationException
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try
            ' The list reloads only when the entry form returns OK.
            If entry.ShowDialog(Me) = DialogResult.OK Then LoadRequests()
        End Using
    End Sub

    ''' <summary>Runs an action on the selected requests, then reloads them.</summary>
    Private Sub Act(action As Action(Of List(Of Integer)))
        Dim ids = SelectedIds()
        If ids.Count = 0 Then
            MessageBox.Show("اختار طلب أو أكتر.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Try
            ' An error from the action is shown, but the list still reloads afterwards, so any
            ' changes made before the failure become visible.
            action(ids)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        LoadRequests()
    End Sub

    ''' <summary>Takes the deposit amount for the selected request's order into the POS drawer.</summary>
    Private Sub btnDeposit_Click(sender As Object, e As EventArgs)
        ' A deposit needs exactly one selected row.
        If dgw.SelectedRows.Count <> 1 Then Return
        Dim row As DataRow = CType(dgw.SelectedRows(0).DataBoundItem, DataRowView).Row
        Try
            ' The deposit is tied to the row's OrderNo, which is the request ID when the request
            ' has no order. CustomerCode is never DBNull because the query wraps it in ISNULL.
            Dim receiptNo = CustomerRequestDepositHelper.AddDeposit(cs, CInt(row("OrderNo")), CStr(row("CustomerCode")), CStr(row("CustomerName")), numDeposit.Value, CurrentUserId, CustomerRequestHelper.SourceRequestsScreen)
            MessageBox.Show("اتقبض العربون — توريد " & receiptNo, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The amount is reset only after success. After a failure it stays in the box for
            ' another try.
            numDeposit.Value = 0D
            LoadRequests()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "العربون", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Async Sub btnNotify_Click(sender As Object, e As EventArgs)
        Dim ids = SelectedIds()
        If ids.Count = 0 Then Return
        ' The button stays disabled while the sends are awaited, so a second click cannot send the
        ' same notices again. Finally enables it again even after an error.
        btnNotify.Enabled = False
        Try
            ' The callback writes each progress text to the status label. The counts of sent,
            ' failed, deferred and skipped notices come back in the result.
            Dim result = Await CustomerRequestHelper.SendArrivalNotificationsAsync(cs, ids, CurrentUserId, Sub(text) lblStatus.Text = text)
            MessageBox.Show("اتبعت: " & result.Sent & "   فشل: " & result.Failed & "   اتأجل: " & result.Deferred & "   مش واصل/محجوز: " & result.Skipped &
                            If(result.Errors.Count = 0, "", vbCrLf & String.Join(vbCrLf, result.Errors)), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnNotify.Enabled = True
        End Try
        ' The reload shows the statuses changed by sending, whether it worked or failed.
        LoadRequests()
    End Sub

    ''' <summary>A new sales invoice for the customer of the selected requests, with the items in stock.</summary>
    Private Sub btnInvoice_Click(sender As Object, e As EventArgs)
        Dim ids = SelectedIds()
        If ids.Count = 0 Then Return
        ' The draft collects the customer and the items to sell, plus a list of problems.
        Dim draft = CustomerRequestHelper.BuildRequestInvoiceDraft(cs, ids)
        Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault(Function(f) Not f.IsDisposed)
        ' An invoice opens only when the draft has items, a main menu form is open and the user
        ' has the POS screen permission. Otherwise only the problems are shown.
        If draft.Items.Count > 0 AndAlso menu IsNot Nothing AndAlso menu.HasScreenPermission("pos_sales", menu.POSToolStripMenuItem.Text) Then
            Dim sale = menu.OpenSalesInvoice()
            ' A customer is chosen on the invoice only when the draft has a code.
            If draft.CustomerCode <> "" Then sale.SelectCustomerByCode(draft.CustomerCode)
            Using cn As New SqlConnection(cs)
                cn.Open()
                For Each item In draft.Items
                    ' Each product's name, barcode, cost and selling price are read fresh for each
                    ' item on one shared connection. A product whose PID no longer exists is
                    ' skipped without notice.
                    Using cmd As New SqlCommand("SELECT RTRIM(ISNULL(ProductName,N'')), RTRIM(ISNULL(Barcode,N'')), ISNULL(CostPrice,0), ISNULL(SellingPrice,0) FROM dbo.Product WHERE PID=@ID", cn)
                        cmd.Parameters.AddWithValue("@ID", item.ProductID)
                        Using rd = cmd.ExecuteReader()
                            ' The quantity put on the invoice is the request's base quantity.
                            If rd.Read() Then sale.AddSelectedSaleProductToGrid(item.ProductID, item.ProductCode, rd.GetString(0), rd.GetString(1), rd.GetDecimal(2), rd.GetDecimal(3), 0D, "", item.BaseQty, 3, "")
                        End Using
                    End Using
                Next
            End Using
        End If
        ' Problems are shown whether or not an invoice was opened.
        If draft.Problems.Count > 0 Then MessageBox.Show(String.Join(vbCrLf, draft.Problems), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Cancels the selected requests with a reason. The deposit of an order left with no open
    ''' request goes back to the customer from the drawer, or stays on the customer's account.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs)
        Dim ids = SelectedIds()
        If ids.Count = 0 Then Return
        ' Order numbers are taken from the grid before the reason is asked and before cancelling,
        ' because the cancel step does not change the selection and the reload rebinds the grid.
        ' Distinct handles each order once, even when several of its requests are selected.
        Dim orders = dgw.SelectedRows.Cast(Of DataGridViewRow)().Select(Function(r) CInt(r.Cells("OrderNo").Value)).Distinct().ToList()
        Dim reason As String = AskText("سبب الإلغاء")
        ' Closing the dialog without OK gives Nothing and cancels nothing. An empty reason entered
        ' with OK is still used.
        If reason Is Nothing Then Return
        Try
            ' The requests are cancelled first, so OrderStillOpen below sees their new status.
            CustomerRequestHelper.CancelCustomerRequests(cs, ids, reason, CurrentUserId)
            For Each orderNo In orders
                ' An order gets the deposit question only if it holds a deposit and has no request
                ' left with status 0 to 2. For example, an order whose other request is still
                ' waiting is skipped.
                If CustomerRequestDepositHelper.GetHeldDepositsForOrder(cs, orderNo).Count = 0 OrElse OrderStillOpen(orderNo) Then Continue For
                ' Yes refunds the deposit from the drawer. No leaves it as a credit on the
                ' customer's account.
                Dim refund = MessageBox.Show("الأوردر " & CustomerRequestHelper.FormatRequestNo(orderNo) & " عليه عربون. نرده للعميل من الدرج؟" & vbCrLf & "لا: يفضل رصيد دائن على حساب العميل",
                                             "العربون", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                Dim closed = CustomerRequestDepositHelper.CloseDepositsForCancelledOrder(cs, orderNo, refund, CurrentUserId)
                MessageBox.Show(String.Join(vbCrLf, closed.Lines), "العربون", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        LoadRequests()
    End Sub

    Private Function OrderStillOpen(orderNo As Integer) As Boolean
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' This uses the same grouping as LoadRequests, ISNULL(OrderNo, ID), and the same open
            ' statuses, 0 to 2. Each call opens its own connection.
            Using cmd As New SqlCommand("SELECT COUNT(*) FROM dbo.CustomerRequest WHERE ISNULL(OrderNo, ID)=@Order AND Status IN (0,1,2)", cn)
                cmd.Parameters.AddWithValue("@Order", orderNo)
                Return CInt(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    ''' <summary>A line of text from the user; Nothing when cancelled.</summary>
    Private Function AskText(title As String) As String
        Using dialog As New Form With {.Text = title, .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True, .ClientSize = New Size(360, 80), .StartPosition = FormStartPosition.CenterParent,
                                       .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
            Dim box As New TextBox With {.Dock = DockStyle.Top}
            Dim ok As New Button With {.Text = "موافق", .DialogResult = DialogResult.OK, .Location = New Point(140, 40)}
            dialog.Controls.AddRange({ok, box})
            dialog.AcceptButton = ok
            ' The text is trimmed. Closing the window any way other than OK gives Nothing.
            Return If(dialog.ShowDialog(Me) = DialogResult.OK, box.Text.Trim(), Nothing)
        End Using
    End Function

    Private Sub btnHistory_Click(sender As Object, e As EventArgs)
        If dgw.SelectedRows.Count <> 1 Then Return
        Dim row As DataRow = CType(dgw.SelectedRows(0).DataBoundItem, DataRowView).Row
        Using history As New frmCustomerRequestHistory()
            ' The history is loaded for the row's request ID. The title joins the customer name
            ' and the product name.
            history.LoadHistory(CInt(row("ID")), CStr(row("CustomerName")) & " — " & CStr(row("ProductName")))
            history.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The requests' settings: the days before a reminder and before an arrived request lapses, the
    ''' shortage notebook, the arrival notice (shown here, sent by itself, its text and the words
    ''' that confirm it) and what a sale of a missing item offers.
    ''' </summary>
    Private Sub ShowSettings()
        ' One stored arrival mode is split into two checkboxes here, and ArrivalModeFromOptions
        ' joins them back when saving.
        Dim mode = CustomerRequestHelper.GetCustomerRequestArrivalMode(cs)
        ' Stored day counts above 365 are capped, because setting a NumericUpDown's Value above
        ' its Maximum throws.
        Dim reminder As New NumericUpDown With {.Maximum = 365D, .Value = Math.Min(365, CustomerRequestHelper.GetCustomerRequestReminderDays(cs))}
        Dim expire As New NumericUpDown With {.Maximum = 365D, .Value = Math.Min(365, CustomerRequestHelper.GetCustomerRequestExpireDays(cs))}
        Dim toShortage As New CheckBox With {.Text = "الصنف المطلوب يتضاف لكشكول النواقص", .AutoSize = True, .Checked = CustomerRequestHelper.GetCustomerRequestAddToShortage(cs)}
        Dim showMessage As New CheckBox With {.Text = "تنبيه عند وصول طلب", .AutoSize = True, .Checked = CustomerRequestHelper.ArrivalModeShowsMessage(mode)}
        Dim autoSend As New CheckBox With {.Text = "إبلاغ العميل بالوصول تلقائيًا", .AutoSize = True, .Checked = CustomerRequestHelper.ArrivalModeAutoSends(mode)}
        Dim shortage As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        shortage.Items.AddRange({"سؤال", "فتح الكشكول مباشرة", "مقفول"})
        ' The stored shortage mode is used directly as the item index, so the order of the three
        ' items must match the stored numbers.
        shortage.SelectedIndex = CustomerRequestHelper.GetCustomerRequestShortageMode(cs)
        Dim template As New TextBox With {.Multiline = True, .Height = 130, .Text = CustomerRequestHelper.GetCustomerRequestArrivalTemplate(cs)}
        Dim words As New TextBox With {.Text = CustomerRequestHelper.GetCustomerRequestConfirmWords(cs)}
        Using dialog As New Form With {.Text = btnSettings.Text, .RightToLeft = RightToLeft.Yes, .RightToLeftLayout = True, .StartPosition = FormStartPosition.CenterParent, .ClientSize = New Size(620, 430), .Font = Font}
            Dim fields As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
            ' Captions pair up with the boxes by index, filling two columns per row. The three
            ' checkboxes get blank captions because they carry their own text.
            Dim captions As String() = {"تذكير العميل بعد (يوم)", "إلغاء الطلب الواصل بعد (يوم)", "", "", "", "بيع صنف ناقص", "رسالة الوصول (" & CustomerRequestHelper.ArrivalTemplateVariables & ")", "كلمات التأكيد"}
            Dim boxes As Control() = {reminder, expire, toShortage, showMessage, autoSend, shortage, template, words}
            For i As Integer = 0 To boxes.Length - 1
                fields.Controls.Add(New Label With {.Text = captions(i), .AutoSize = True})
                boxes(i).Dock = DockStyle.Fill
                fields.Controls.Add(boxes(i))
            Next
            Dim ok As New Button With {.Text = "حفظ", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
            dialog.Controls.AddRange({fields, ok})
            dialog.AcceptButton = ok
            ' Cancel returns before anything is written. On OK, every setting is written, changed
            ' or not.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        ' Each setting is saved with its own helper call after the dialog closes. They are read
        ' from the controls built before the dialog.
        CustomerRequestHelper.SetCustomerRequestReminderDays(cs, CInt(reminder.Value))
        CustomerRequestHelper.SetCustomerRequestExpireDays(cs, CInt(expire.Value))
        CustomerRequestHelper.SetCustomerRequestAddToShortage(cs, toShortage.Checked)
        CustomerRequestHelper.SetCustomerRequestArrivalMode(cs, CustomerRequestHelper.ArrivalModeFromOptions(showMessage.Checked, autoSend.Checked))
        CustomerRequestHelper.SetCustomerRequestShortageMode(cs, shortage.SelectedIndex)
        CustomerRequestHelper.SetCustomerRequestArrivalTemplate(cs, template.Text)
        CustomerRequestHelper.SetCustomerRequestConfirmWords(cs, words.Text)
    End Sub

End Class
