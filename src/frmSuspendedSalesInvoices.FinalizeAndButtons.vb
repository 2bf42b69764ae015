' Drives the suspended sales invoices screen: it picks invoices for bulk finalization, finalizes
' one or many suspended invoices through a hidden frmPOS, opens one for editing in a docked
' frmPOS, deletes it, and prints its receipt. Both finalize paths build the same user context from
' the main menu labels and the POS serial. They then pass payment parts and delivery salesman
' details to frmPOS.FinalizeSuspendedInvoiceDirectly. Editing reads the invoice header, lines and
' payment method from the database into the POS form's controls. The SQL adapts to whichever
' optional columns TableHasColumn reports. After bulk finalization or deletion,
' LoadSuspendedInvoices reloads the grid.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Windows.Forms
Imports WeifenLuo.WinFormsUI.Docking

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    ''' <summary>
    ''' Toggles the selection checkbox on every listed row, but only once a specific delivery
    ''' employee is chosen in the filter, so the toggle applies to the rows listed under that
    ''' filter.
    ''' </summary>
    Private Sub btnSelectAll_Click(sender As Object, e As EventArgs)
        ' When the grid has no selection column, the click does nothing and shows no message.
        If Not dgwInvoices.Columns.Contains(InvoiceSelectedColumnName) Then Return

        Dim selectedDeliveryEmployeeFilter As DeliveryEmployeeFilterOption = GetSelectedDeliveryEmployeeFilterOption()
        ' A missing option, an option without an id, or an id of zero or less all block the toggle
        ' with a warning.
        If selectedDeliveryEmployeeFilter Is Nothing OrElse Not selectedDeliveryEmployeeFilter.EmployeeId.HasValue OrElse selectedDeliveryEmployeeFilter.EmployeeId.Value <= 0 Then
            MessageBox.Show("اختر مندوب توصيل محددًا أولًا، ثم استخدم تحديد الكل لفواتيره فقط.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' shouldSelect is True if any real row is unchecked; a null cell counts as unchecked
        ' through If(...,False). For example, with 3 rows and 2 checked, all 3 become checked;
        ' only when all are already checked does a click clear them.
        Dim shouldSelect As Boolean = (From row As DataGridViewRow In dgwInvoices.Rows
                  Where Not row.IsNewRow AndAlso Not Convert.ToBoolean(If(row.Cells(InvoiceSelectedColumnName).Value, False))).Any()

        For Each row As DataGridViewRow In dgwInvoices.Rows
            If Not row.IsNewRow Then
                row.Cells(InvoiceSelectedColumnName).Value = shouldSelect
            End If
        Next

        ' The caption now names the opposite action, matching the state just applied.
        btnSelectAll.Text = If(shouldSelect, "إلغاء الكل", "تحديد الكل")
    End Sub

    ''' <summary>
    ''' Commits the checkbox edit as soon as it is clicked, so the cell Value changes at once rather
    ''' than when the cell loses focus; without this, code reading the column would see the old
    ''' state.
    ''' </summary>
    Private Sub dgwInvoices_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgwInvoices.CellContentClick
        ' Header clicks report negative indexes and are ignored.
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If dgwInvoices.Columns(e.ColumnIndex).Name <> InvoiceSelectedColumnName Then Return
        If dgwInvoices.IsCurrentCellDirty Then
            dgwInvoices.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Finalizes the given invoice ids one by one and counts saved and skipped invoices. An
    ''' exception inside the loop is caught and counted as a skip, so one failing invoice does not
    ''' stop the rest.
    ''' </summary>
    Private Sub FinalizeSelectedSuspendedInvoices(invoiceIds As List(Of Integer))
        Dim mainMenuForm As frmMainMenu = GetOpenMainMenu()
        ' Without an open main menu, the user name and type fall back to empty strings.
        Dim activeUserName As String = If(mainMenuForm IsNot Nothing, mainMenuForm.lblUser.Text, "")
        Dim activeUserType As String = If(mainMenuForm IsNot Nothing, mainMenuForm.lblUserType.Text, "")
        Dim activeUserSerial As String = GetCurrentUserSerial()
        Dim savedCount As Integer = 0
        Dim skippedCount As Integer = 0
        Dim skippedMissingDeliverySalesmanInvoiceNos As New List(Of String)()

        Try
            Me.Cursor = Cursors.WaitCursor

            For Each invoiceId As Integer In invoiceIds
                Try
                    Dim grandTotal As Decimal
                    Dim paidTotal As Decimal
                    Dim paymentMethodCode As Integer

                    ' An invoice whose total, paid amount and method code can't be read is skipped
                    ' before anything else is loaded for it.
                    If Not TryGetInvoicePaymentContext(invoiceId, grandTotal, paidTotal, paymentMethodCode) Then
                        skippedCount += 1
                        Continue For
                    End If

                    Dim paymentParts As List(Of InvoicePaymentPartInfo) = LoadStoredInvoicePaymentParts(invoiceId)
                    ' With no stored payment parts, one part is built from the grand total and the
                    ' stored method code, so finalization always has at least that to work with.
                    If paymentParts.Count = 0 Then
                        paymentParts = BuildFallbackSinglePaymentParts(grandTotal, paymentMethodCode)
                    End If
                    For Each part As InvoicePaymentPartInfo In paymentParts
                        ' Each part is given a default finance account before the method code is
                        ' derived from the parts.
                        EnsureDefaultFinanceAccount(part)
                    Next
                    ' The stored method code is passed in as the fallback when the parts alone
                    ' don't settle the code.
                    Dim resolvedPaymentMethodCode As Integer = ResolvePaymentMethodCodeFromParts(paymentParts, paymentMethodCode)

                    Dim deliverySalesmanId As Integer = 0
                    Dim deliverySalesmanCode As String = ""
                    Dim deliverySalesmanName As String = ""
                    LoadInvoiceDeliverySalesmanInfo(invoiceId, deliverySalesmanId, deliverySalesmanCode, deliverySalesmanName)

                    ' Home-delivery invoices need both a nonzero salesman id and a non-blank name.
                    ' Otherwise the invoice is skipped and its number is kept for the summary
                    ' message.
                    If resolvedPaymentMethodCode = PaymentMethodHomeDelivery AndAlso (deliverySalesmanId = 0 OrElse String.IsNullOrWhiteSpace(deliverySalesmanName)) Then
                        skippedCount += 1
                        ' Finds the grid row whose colInvID matches, to report the invoice number
                        ' the user sees; if no row matches, the numeric id is reported instead.
                        Dim invoiceRow As DataGridViewRow = (From row As DataGridViewRow In dgwInvoices.Rows
                                                              Where Not row.IsNewRow AndAlso row.Cells("colInvID").Value IsNot Nothing _
                                                                                              AndAlso Convert.ToInt32(row.Cells("colInvID").Value) = invoiceId).FirstOrDefault()
                        skippedMissingDeliverySalesmanInvoiceNos.Add(If(invoiceRow Is Nothing, invoiceId.ToString(), Convert.ToString(invoiceRow.Cells("colInvoiceNo").Value)))
                        Continue For
                    End If

                    ' A new frmPOS is created for each invoice and disposed after the call. The
                    ' last two flags here are False and True, while the single-invoice path passes
                    ' allowEditedInvoiceSave and False.
                    Using saveForm As New frmPOS()
                        If saveForm.FinalizeSuspendedInvoiceDirectly(invoiceId, Me, activeUserName, activeUserType, activeUserSerial, paymentParts, resolvedPaymentMethodCode, deliverySalesmanId, deliverySalesmanCode, deliverySalesmanName, False, True) Then
                            savedCount += 1
                        Else
                            skippedCount += 1
                        End If
                    End Using
                Catch
                    skippedCount += 1
                End Try
            Next
        Finally
            ' The cursor is restored even if an exception escapes the loop.
            Me.Cursor = Cursors.Default
        End Try

        ' The grid is reloaded before the summary so the list reflects what was just saved.
        LoadSuspendedInvoices()
        ' The saved count always appears. The skipped count and the numbers of invoices missing a
        ' salesman are added only when there are any, and the icon becomes Warning whenever
        ' skippedCount is above zero. Example: 5 ids, 3 saved, 2 skipped (one missing a salesman)
        ' gives a warning with all three lines.
        MessageBox.Show("تم حفظ " & savedCount & " فاتورة." & If(skippedCount > 0, Environment.NewLine & "تعذر حفظ " & skippedCount & " فاتورة.", "") _
                        & If(skippedMissingDeliverySalesmanInvoiceNos.Count > 0, Environment.NewLine & "فواتير تحتاج تحديد مندوب توصيل: " & String.Join("، ", skippedMissingDeliverySalesmanInvoiceNos), ""),
                        "نتيجة الحفظ",
                        MessageBoxButtons.OK,
                        CType(If(skippedCount > 0, MessageBoxIcon.Warning, MessageBoxIcon.Information), MessageBoxIcon))
    End Sub
    Private Sub dgwInvoices_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgwInvoices.CellDoubleClick
        ' Double-clicks on the header row (RowIndex -1) don't open anything.
        If e.RowIndex >= 0 Then OpenSelectedDraftInvoice()
    End Sub

    ''' <summary>
    ''' Prefers the trimmed user label of the open main menu; otherwise it uses the POS serial,
    ''' which itself falls back to "0".
    ''' </summary>
    Private Function GetInvoiceAuditUser() As String
        Dim mainMenuForm As frmMainMenu = GetOpenMainMenu()
        If mainMenuForm IsNot Nothing AndAlso mainMenuForm.lblUser IsNot Nothing Then
            Return mainMenuForm.lblUser.Text.Trim()
        End If

        Return GetCurrentUserSerial()
    End Function

    ''' <summary>
    ''' Reads the serial from frmPOS.lblUser1 through the class name, that is, VB's default form
    ''' instance. Any exception or blank text gives "0".
    ''' </summary>
    Private Function GetCurrentUserSerial() As String
        Try
            Dim serialText As String = Convert.ToString(frmPOS.lblUser1.Text).Trim()
            If serialText <> "" Then Return serialText
        Catch
        End Try

        Return "0"
    End Function

    ''' <summary>
    ''' Returns True only when the StockPosted column exists and the stored value is 1. A
    ''' non-positive id, a null connection or a missing column returns False without querying.
    ''' </summary>
    Private Function IsInvoiceStockPosted(invoiceId As Integer, connection As SqlConnection) As Boolean
        If invoiceId <= 0 OrElse connection Is Nothing OrElse Not TableHasColumn("InvoiceInfo", StockPostedColumnName) Then
            Return False
        End If

        Using command As New SqlCommand("SELECT TOP 1 ISNULL(StockPosted,0) FROM dbo.InvoiceInfo WHERE Inv_ID=@InvID", connection)
            command.Parameters.AddWithValue("@InvID", invoiceId)
            ' When no invoice row is found, ExecuteScalar gives Nothing, Val turns that into 0,
            ' and the result is False.
            Return CInt(Val(command.ExecuteScalar())) = 1
        End Using
    End Function

    ''' <summary>
    ''' Checks for StockMovement rows of MovementType 1 that reference the invoice; it uses the
    ''' caller's open connection and does not close it.
    ''' </summary>
    Private Function HasInvoiceSaleStockMovement(invoiceId As Integer, connection As SqlConnection) As Boolean
        If invoiceId <= 0 OrElse connection Is Nothing Then
            Return False
        End If

        Using command As New SqlCommand("SELECT COUNT(1) FROM dbo.StockMovement WHERE ReferenceID=@InvID AND MovementType=@MovementType", connection)
            command.Parameters.AddWithValue("@InvID", invoiceId)
            command.Parameters.AddWithValue("@MovementType", 1)
            Return CInt(Val(command.ExecuteScalar())) > 0
        End Using
    End Function

    Private Function IsInvoiceStockAlreadyApplied(invoiceId As Integer, connection As SqlConnection) As Boolean
        ' OrElse skips the movement query when the posted flag is already set.
        Return IsInvoiceStockPosted(invoiceId, connection) OrElse HasInvoiceSaleStockMovement(invoiceId, connection)
    End Function
    ''' <summary>
    ''' Finalizes the single selected invoice. It first commits pending item-grid edits, then lets
    ''' the user confirm payment parts and delivery salesman in a prompt, then finalizes through a
    ''' hidden frmPOS.
    ''' </summary>
    Private Sub FinalizeSelectedSuspendedInvoice()
        Dim selectedInvoiceId As Integer

        If dgwItems IsNot Nothing Then
            ' Ends any in-progress cell edit so the typed value is committed before the invoice is
            ' read.
            dgwItems.EndEdit()
        End If

        selectedInvoiceId = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة معلقة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Dim mainMenuForm As frmMainMenu = GetOpenMainMenu()
            Dim activeUserName As String = If(mainMenuForm IsNot Nothing, mainMenuForm.lblUser.Text, "")
            Dim activeUserType As String = If(mainMenuForm IsNot Nothing, mainMenuForm.lblUserType.Text, "")
            Dim activeUserSerial As String = GetCurrentUserSerial()
            Dim paymentParts As List(Of InvoicePaymentPartInfo) = Nothing
            Dim paymentMethodCode As Integer = 1
            Dim deliverySalesmanId As Integer = 0
            Dim deliverySalesmanCode As String = ""
            Dim deliverySalesmanName As String = ""
            Dim allowEditedInvoiceSave As Boolean = False


            ' If the prompt returns False, the method exits before the cursor changes or anything
            ' is saved; the defaults above apply only if the prompt leaves them unchanged.
            If Not PromptForFinalizePaymentParts(selectedInvoiceId, paymentParts, paymentMethodCode, deliverySalesmanId, deliverySalesmanName, deliverySalesmanCode, allowEditedInvoiceSave) Then
                Return
            End If

            Me.Cursor = Cursors.WaitCursor
            Using saveForm As New frmPOS()
                ' The Boolean result is not checked here, and the grid is not reloaded as it is in
                ' the bulk path.
                saveForm.FinalizeSuspendedInvoiceDirectly(selectedInvoiceId, Me, activeUserName, activeUserType, activeUserSerial, paymentParts, paymentMethodCode, deliverySalesmanId, deliverySalesmanName, deliverySalesmanCode, allowEditedInvoiceSave, False)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected suspended invoice in a visible frmPOS for editing, after the edit policy
    ''' allows it. It fills the form's header fields, item lines and payment method straight from
    ''' the database, then refreshes payment state and totals.
    ''' </summary>
    Private Sub OpenSelectedDraftInvoice()
        Dim selectedInvoiceId As Integer

        selectedInvoiceId = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة معلقة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not SalesSuspendPolicy.EnsureCanEditSuspendedSale(cs) Then
            Return
        End If

        Try
            ' This form is not disposed here, because it stays open as a document for the user.
            Dim saveForm As New frmPOS()
            Dim mainMenuForm As frmMainMenu = GetOpenMainMenu()

            ' These flags and the source form are set before the form is shown, then adjusted just
            ' after, and set again once loading ends.
            saveForm.FinalizeDeliverySuspendedOnSave = True
            saveForm.PromptForSuspendedPaymentChangeOnSave = True
            saveForm.SuspendedSourceForm = Me
            If mainMenuForm IsNot Nothing Then
                saveForm.lblUser.Text = mainMenuForm.lblUser.Text
                saveForm.lblUserType.Text = mainMenuForm.lblUserType.Text
            End If

            Try
                ' Copying the serial label is wrapped in Try, so a failure leaves the new form's
                ' label unchanged.
                saveForm.lblUser1.Text = frmPOS.lblUser1.Text
            Catch
            End Try

            If mainMenuForm IsNot Nothing AndAlso mainMenuForm.DockPanel1 IsNot Nothing Then
                ' The form docks as a document in the main menu's DockPanel when one exists;
                ' otherwise it opens as a plain window.
                DockingHelper.ShowDockContent(saveForm, mainMenuForm.DockPanel1, DockState.Document)
            Else
                saveForm.Show()
            End If
            saveForm.ReturnEditedInvoiceToSuspended = True
            saveForm.FinalizeDeliverySuspendedOnSave = False


            Using cn As New SqlConnection(cs)
                cn.Open()


                ' Each optional InvoiceInfo column is replaced by a literal 0 or empty string when
                ' it is absent, so the same query works on schemas without it.
                Dim discountPercentSql = If(TableHasColumn("InvoiceInfo", "InvoiceDiscountPer"), "ISNULL(InvoiceDiscountPer,0)", "0")
                Dim discountAmountSql = If(TableHasColumn("InvoiceInfo", "InvoiceDiscountAmount"), "ISNULL(InvoiceDiscountAmount,0)", "0")
                Dim extraChargesSql = If(TableHasColumn("InvoiceInfo", "ExtraCharges"), "ISNULL(ExtraCharges,0)", "0")
                Dim itemsCountSql = If(TableHasColumn("InvoiceInfo", "ItemsCount"), "ISNULL(ItemsCount,0)", "0")
                Dim invoiceNotesSql = If(TableHasColumn("InvoiceInfo", "InvoiceNotes"), "RTRIM(ISNULL(InvoiceInfo.InvoiceNotes,''))", "N''")

                Dim salesmanIdSql = GetInvoiceSalesmanIdSqlExpression()
                Dim salesmanCodeSql = GetInvoiceSalesmanCodeSqlExpression()
                Dim salesmanNameSql = GetInvoiceSalesmanNameSqlExpression()
                Dim salesmanJoinSql = GetInvoiceSalesmanJoinClause("InvoiceInfo")
                ' The reader indexes 0 to 19 below follow this SELECT order, so a column added or
                ' moved here must be matched in the assignments.
                Using cmd As New SqlCommand("SELECT InvoiceInfo.Inv_ID, RTRIM(ISNULL(InvoiceInfo.InvoiceNo,'')), InvoiceInfo.InvoiceDate, " & salesmanIdSql & ", " & salesmanCodeSql & ", " & salesmanNameSql & ", ISNULL(Customer.ID,0), RTRIM(ISNULL(Customer.CustomerID,'')), RTRIM(ISNULL(Customer.Name,'')), RTRIM(ISNULL(Customer.ContactNo,'')), ISNULL(InvoiceInfo.GrandTotal,0), ISNULL(InvoiceInfo.TotalPaid,0), ISNULL(InvoiceInfo.Balance,0), RTRIM(ISNULL(InvoiceInfo.Remarks,'')), " & invoiceNotesSql & ", " & discountPercentSql & ", " & discountAmountSql & ", " & extraChargesSql & ", " & itemsCountSql & ", RTRIM(ISNULL(Customer.CustomerType,'')) AS CustomerType FROM dbo.InvoiceInfo LEFT OUTER JOIN dbo.Customer ON Customer.ID = InvoiceInfo.CustomerID " & salesmanJoinSql & "WHERE InvoiceInfo.Inv_ID=@InvID", cn)
                    cmd.Parameters.AddWithValue("@InvID", selectedInvoiceId)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' If the invoice no longer exists, a warning appears and the method
                        ' returns. The form already shown stays open, and the Using blocks close
                        ' the reader and connection.
                        If Not reader.Read() Then
                            MessageBox.Show("لم يتم العثور على الفاتورة المعلقة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If

                        saveForm.txtID.Text = reader(0).ToString()
                        ' The edit revision is captured right after the id is set, before the
                        ' other fields are filled.
                        saveForm.CaptureInvoiceEditRevision(selectedInvoiceId)
                        saveForm.txtInvoiceNo.Text = reader(1).ToString()
                        CType(saveForm, Form).Text = "فاتورة بيع معلقة - " & reader(1).ToString()
                        saveForm.TabText = CType(saveForm, Form).Text
                        saveForm.dtpInvoiceDate.Value = Convert.ToDateTime(reader(2))
                        saveForm.txtSM_ID.Text = reader(3).ToString()
                        saveForm.txtSalesmanID.Text = reader(4).ToString()
                        saveForm.txtSalesman.Text = reader(5).ToString()
                        saveForm.txtCID.Text = reader(6).ToString()
                        saveForm.txtCustomerID.Text = reader(7).ToString()
                        saveForm.txtCustomerName.Text = reader(8).ToString()
                        saveForm.txtContactNo.Text = reader(9).ToString()
                        saveForm.txtGrandTotal.Text = reader(10).ToString()
                        saveForm.txtTotalPayment.Text = reader(11).ToString()
                        saveForm.txtPaymentDue.Text = reader(12).ToString()
                        saveForm.txtRemarks.Text = reader(13).ToString()
                        saveForm.TxtNotes.Text = reader(14).ToString()
                        saveForm.txtInvoiceDiscountPer.Text = reader(15).ToString()
                        saveForm.txtInvoiceDiscountAmount.Text = reader(16).ToString()
                        saveForm.txtExtraCharges.Text = reader(17).ToString()
                        saveForm.txtItemsCount.Text = reader(18).ToString()
                        saveForm.txtCustomerType.Text = reader(19).ToString()
                        ' The net total starts as the grand total (index 10) until
                        ' RefreshInvoiceTotals recalculates it after loading.
                        saveForm.txtNetTotal.Text = reader(10).ToString()
                    End Using
                End Using

                saveForm.LoadCurrentInvoiceStore()

                ' A draft status enables save, Button2 and delete and disables Button3, update and
                ' print; any other status reverses these. Add stays enabled, and the customer name
                ' and contact become read-only.
                Dim invoiceStatusCode As Integer = GetInvoiceStatusCode(selectedInvoiceId)
                Dim isDraftCode As Boolean = (invoiceStatusCode = InvoiceStatusDraft)

                saveForm.btnSave.Enabled = isDraftCode
                saveForm.Button2.Enabled = isDraftCode
                saveForm.Button3.Enabled = Not isDraftCode
                saveForm.btnUpdate.Enabled = Not isDraftCode
                saveForm.btnPrint.Enabled = Not isDraftCode
                saveForm.btnDelete.Enabled = isDraftCode
                saveForm.lblSet.Text = If(isDraftCode, "Allowed", "Not Allowed")
                saveForm.btnAdd.Enabled = True
                saveForm.txtCustomerName.ReadOnly = True
                saveForm.txtContactNo.ReadOnly = True

                Dim invoiceItemOrderBySql As String = GetInvoiceProductOrderByExpression()
                ' DisplayQty divides the stored Qty by UnitQty when UnitQty is positive, so Qty 24
                ' with UnitQty 12 shows 2; otherwise the raw Qty is shown. Without a UnitLevel
                ' column, SavedUnitLevel is 0.
                Using itemCmd As New SqlCommand("SELECT RTRIM(Product.ProductCode), " & AppRuntimeSettings.ProductDisplayNameSql("Product") & ", RTRIM(Invoice_Product.Barcode), Invoice_Product.CostPrice, Invoice_Product.SellingPrice, Invoice_Product.Margin, CASE WHEN ISNULL(Invoice_Product.UnitQty, 0) > 0 THEN Invoice_Product.Qty / Invoice_Product.UnitQty ELSE Invoice_Product.Qty END AS DisplayQty, Invoice_Product.Amount, Invoice_Product.DiscountPer, Invoice_Product.Discount, Invoice_Product.VATPer, Invoice_Product.VAT, Invoice_Product.TotalAmount, Product.PID, Invoice_Product.ExpiryDate, ISNULL(Invoice_Product.UnitName, ''), ISNULL(Invoice_Product.UnitQty, 1), Invoice_Product.SaleBasePrice, " & If(TableHasColumn("Invoice_Product", "UnitLevel"), "ISNULL(Invoice_Product.UnitLevel,0)", "0") & " AS SavedUnitLevel FROM dbo.Invoice_Product INNER JOIN dbo.Product ON Product.PID = Invoice_Product.ProductID WHERE Invoice_Product.InvoiceID=@InvID ORDER BY " & invoiceItemOrderBySql, cn)
                    itemCmd.Parameters.AddWithValue("@InvID", selectedInvoiceId)
                    Using itemReader As SqlDataReader = itemCmd.ExecuteReader()
                        ' The grid is cleared so loaded lines replace any existing rows instead of
                        ' adding to them.
                        saveForm.DataGridView1.Rows.Clear()
                        While itemReader.Read()
                            Dim expiryDateText As String = ""
                            ' A null expiry stays an empty string; otherwise it is shown as month
                            ' and year only.
                            If Not itemReader.IsDBNull(14) Then
                                expiryDateText = CDate(itemReader(14)).ToString("MM/yyyy")
                            End If

                            ' A null unit name becomes an empty string, a null unit quantity
                            ' becomes 1, and a null sale base price becomes Nothing. The numeric
                            ' fields go through Val before CDec.
                            saveForm.LoadSavedSalesInvoiceLine(
                                itemReader(0).ToString(),
                                itemReader(1).ToString(),
                                itemReader(2).ToString(),
                                CDec(Val(itemReader(3))),
                                CDec(Val(itemReader(4))),
                                CDec(Val(itemReader(5))),
                                CDec(Val(itemReader(6))),
                                CDec(Val(itemReader(7))),
                                CDec(Val(itemReader(8))),
                                CDec(Val(itemReader(9))),
                                CDec(Val(itemReader(10))),
                                CDec(Val(itemReader(11))),
                                CDec(Val(itemReader(12))),
                                CInt(Val(itemReader(13))),
                                expiryDateText,
                                If(itemReader.IsDBNull(15), "", itemReader(15).ToString()),
                                If(itemReader.IsDBNull(16), CDec(1), CDec(Val(itemReader(16)))),
                                If(itemReader.IsDBNull(17), CType(Nothing, Decimal?), CType(CDec(itemReader(17)), Decimal?)),
                                CInt(itemReader(18)))
                        End While
                    End Using
                End Using

                ' When InvoiceInfo has a PaymentMethodCode column, it is used, with null read as
                ' 1. Otherwise the PaymentMode name of the first Invoice_Payment row is used, in
                ' the order given by GetInvoicePaymentOrderByExpression, and only if that name is
                ' not blank.
                If TableHasColumn("InvoiceInfo", "PaymentMethodCode") Then
                    Using paymentMethodCmd As New SqlCommand("SELECT TOP 1 ISNULL(PaymentMethodCode,1) FROM dbo.InvoiceInfo WHERE Inv_ID=@InvID", cn)
                        paymentMethodCmd.Parameters.AddWithValue("@InvID", selectedInvoiceId)
                        saveForm.SetSelectedPaymentMethodCode(CInt(Val(paymentMethodCmd.ExecuteScalar())))
                    End Using
                Else
                    Using paymentMethodCmd As New SqlCommand("SELECT TOP 1 RTRIM(ISNULL(PaymentMode,N'')) FROM dbo.Invoice_Payment WHERE InvoiceID=@InvID ORDER BY " & GetInvoicePaymentOrderByExpression(), cn)
                        paymentMethodCmd.Parameters.AddWithValue("@InvID", selectedInvoiceId)
                        Dim paymentMethodName As String = Convert.ToString(paymentMethodCmd.ExecuteScalar()).Trim()
                        If paymentMethodName <> "" Then
                            saveForm.ApplyPaymentMethodSelectionFromName(paymentMethodName)
                        End If
                    End Using
                End If
            End Using
            ' Payment state and totals are loaded after the connection closes and after the lines
            ' and method are set, so the totals include them.
            saveForm.LoadInvoicePaymentState(selectedInvoiceId)
            saveForm.RefreshInvoiceTotals()
            ' Sets the final flag values again after loading, so edits return to suspended and
            ' saving does not finalize delivery.
            saveForm.FinalizeDeliverySuspendedOnSave = False
            saveForm.PromptForSuspendedPaymentChangeOnSave = False
            saveForm.ReturnEditedInvoiceToSuspended = True
            saveForm.SuspendedSourceForm = Me
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected suspended invoice. It checks, in order, that an invoice is selected,
    ''' that the delete policy allows it, that the user confirms, and that the warehouse is
    ''' unlocked; a failed check ends the method.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Dim selectedInvoiceId As Integer = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة معلقة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        If Not SalesSuspendPolicy.EnsureCanDeleteSuspendedSale(cs) Then
            Return
        End If

        If MessageBox.Show("هل تريد حذف الفاتورة المعلقة رقم " & GetInvoiceNumberForConfirmation(selectedInvoiceId) & "؟", "تأكيد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If
        If Not WarehouseLockHelper.EnsureSalesInvoiceWarehouseUnlocked(Me, selectedInvoiceId, Nothing) Then Return

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                ' The audit user and the revision held in _selectedInvoiceRevision go with the
                ' delete, and the grid reloads only if the delete succeeds.
                InvoiceLifecycle.DeletePendingInvoice(cn, selectedInvoiceId, GetInvoiceAuditUser(), _selectedInvoiceRevision)
            End Using

            LoadSuspendedInvoices()
        Catch ex As Exception
            ' A failed delete is recorded with the same user and revision plus the exception
            ' message, before the error is shown.
            InvoiceTracking.RecordInvoiceFailure(cs, selectedInvoiceId, GetInvoiceAuditUser(), "رفض حذف معلقة", _selectedInvoiceRevision, ex.Message)
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Close()
    End Sub


    ''' <summary>
    ''' Prints the receipt for the selected invoice. Its number, customer text and salesman name are
    ''' loaded first, and if they can't be read the user is warned and nothing prints.
    ''' </summary>
    Private Sub btnPrintRecipt_Click(sender As Object, e As EventArgs) Handles btnPrintRecipt.Click
        Dim selectedInvoiceId As Integer = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            MessageBox.Show("الرجاء اختيار فاتورة أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim invoiceNo As String = ""
        Dim selectedCustomerText As String = ""
        Dim selectedSalesmanName As String = ""

        If Not TryGetSelectedInvoiceReceiptInfo(selectedInvoiceId, invoiceNo, selectedCustomerText, selectedSalesmanName) Then
            MessageBox.Show("تعذر تحميل بيانات الريست للفاتورة المحددة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Try
            Me.Cursor = Cursors.WaitCursor
            Using printForm As New frmPOS()
                ' A hidden frmPOS runs the configured sales print for this invoice and is disposed
                ' afterwards; the wait cursor is reset in Finally either way.
                printForm.ExecuteConfiguredSalesPrintForInvoice(invoiceNo, selectedCustomerText, selectedSalesmanName, True, False, 0)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Opens fleet management through the main menu when it is open; otherwise it opens a separate
    ''' frmFleetManagement window that is not docked.
    ''' </summary>
    Private Sub btnFleet_Click(sender As Object, e As EventArgs)
        Dim mainMenuForm As frmMainMenu = GetOpenMainMenu()
        If mainMenuForm IsNot Nothing Then
            mainMenuForm.OpenFleetManagementScreen()
        Else
            ' fallback: open as independent form
            Dim fleetForm As New frmFleetManagement()
            fleetForm.Show()
        End If
    End Sub

End Class
