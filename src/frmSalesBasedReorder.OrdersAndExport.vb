' Handlers on the reorder grid turn its checked rows into purchase orders, shortage-notebook
' entries or an Excel workbook. Every handler walks dgvReorder.Rows, skips the new-row placeholder
' and reads colSelect as a Boolean to decide which rows count. Two buttons build lines like "*(qty
' unit)* product", total quantity × purchase price, and record the order through
' PurchaseOrderHistory.BeginWhatsAppOrder. Button3 only records the order, while Button2 also
' sends it and then calls CompleteWhatsAppOrder. The online-order button opens a menu whose
' entries share LoadSelectedOnlineOrderProducts, and the export writes every data row and visible
' column through Excel interop.
Imports ClosedXML.Excel
Imports System.IO

Partial Public Class frmSalesBasedReorder
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    ''' <summary>
    ''' Records an order for a fixed supplier name without sending anything. The Enabled check and
    ''' the Finally block together stop a second click from starting an overlapping run.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If Not Button3.Enabled Then Return
        Button3.Enabled = False
        Try
            ' Commits a pending checkbox edit so the last click in colSelect is counted.
            dgvReorder.EndEdit()

            Dim orderItems As New List(Of String)()
            Dim estimatedTotal As Decimal = 0

            For Each r As DataGridViewRow In dgvReorder.Rows
                If r.IsNewRow Then Continue For

                Dim selected As Boolean
                ' A Nothing or DBNull cell converts to an empty string, which fails TryParse, so
                ' the row is treated as unselected.
                If Not Boolean.TryParse(Convert.ToString(r.Cells("colSelect").Value), selected) OrElse Not selected Then
                    Continue For
                End If

                Dim qty As Decimal
                ' One selected row with a missing, non-numeric, zero or negative quantity stops
                ' the whole order before anything is recorded; the Finally block still re-enables
                ' the button.
                If Not Decimal.TryParse(Convert.ToString(r.Cells("colRequiredQty").Value), qty) OrElse qty <= 0 Then
                    MessageBox.Show("ألغِ تحديد الأصناف التي ليس لها كمية مطلوبة موجبة.", _
                                    "طلب ابن سينا", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' Decimal.Parse throws on an empty or non-numeric price. The outer Catch shows the
                ' error, and no order exists yet because recording happens after the loop.
                Dim unitPrice As Decimal = Decimal.Parse(Convert.ToString(r.Cells("colPurchasePrice").Value))
                ' Example: a quantity of 2.5 at a price of 40 adds 100 to the total.
                estimatedTotal += qty * unitPrice

                Dim unitName As String = Convert.ToString(r.Cells("colUnitName").Value).Trim()
                Dim productName As String = Convert.ToString(r.Cells("colProductName").Value).Trim()
                ' Example: quantity 3 with unit "box" gives "*(3.00 box)* " followed by the
                ' product name.
                orderItems.Add($"*({qty:0.00} {unitName})* {productName}")
            Next

            ' Reached only when no row is checked, because any invalid checked row has already
            ' returned.
            If orderItems.Count = 0 Then
                MessageBox.Show("حدد الأصناف أولاً من علامة الاختيار.", _
                                "طلب ابن سينا", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The mobile number is empty and the status marks the order as registered but not
            ' sent. The total is rounded to two places with Decimal's default to-even rule, so
            ' 12.345 is stored as 12.34.
            Dim newOrderId As Integer = PurchaseOrderHistory.BeginWhatsAppOrder( _
                "ابن سينا", "", orderItems.Count, _
                WhatsAppHelper.BuildSupplierOrderMessage("ابن سينا", orderItems, orderItems.Count), _
                Math.Round(estimatedTotal, 2), "ابن سينا", "مسجل - لم يتم الإرسال", CaptureOrderItems())

            MessageBox.Show($"تم تسجيل طلب ابن سينا رقم IS-{newOrderId}" & vbCrLf & _
                            $"القيمة التقديرية: {estimatedTotal:N2}" & vbCrLf & _
                            "يمكنك عرضه وتصدير أصنافه من طلبات الشراء.", "طلب ابن سينا", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            ' Any failure, including a price that cannot be parsed, ends here and no order has
            ' been recorded.
            MessageBox.Show(ex.Message, "طلب ابن سينا", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Button3.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' A new menu is built on every click, so each menu must be disposed after it closes.
    ''' </summary>
    Private Sub btnOnlineOrder_Click(sender As Object, e As EventArgs) Handles btnOnlineOrder.Click

        ' ✅ قائمة منسدلة بخصائص RTL
        Dim ctxOrder As New ContextMenuStrip()
        ctxOrder.RightToLeft = RightToLeft.Yes
        ctxOrder.Items.Add("نواقص أوميت (من البرنامج)", Nothing, AddressOf SendToAumetNative)
        ctxOrder.Items.Add("أداة نواقص أوميت (المتصفح - احتياطي)", Nothing, AddressOf SendToAumetTool)
        ctxOrder.Items.Add("Bulk Order (الطريقة الحالية)", Nothing, AddressOf OpenAumetBulkOrder)
        ' BeginInvoke defers disposal until the Closed event has finished, so the menu is not
        ' destroyed while it is still raising its own event.
        AddHandler ctxOrder.Closed, Sub(s, a) Me.BeginInvoke(New Action(AddressOf ctxOrder.Dispose))
        ' Opens the menu at the button's lower-left corner.
        ctxOrder.Show(btnOnlineOrder, New Point(0, btnOnlineOrder.Height))
    End Sub
    ''' <summary>
    ''' Publishes the selected products and then opens the external tool, so the tool starts only
    ''' after the list is available.
    ''' </summary>
    Private Sub SendToAumetTool(sender As Object, e As EventArgs)
        Try

            Dim Actualitems As List(Of AumetBulkOrderProductInfo) = LoadSelectedOnlineOrderProducts()

            ' An empty list stops here before earlier results are cleared.
            If Actualitems.Count = 0 Then
                MessageBox.Show("حدد أصنافًا أولاً من علامة الاختيار قبل الإرسال لأداة أوميت.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ClearAumetResults()
            FenvizoAumetOrders.Publish(Actualitems, Nothing)
            FenvizoAumetBridge.OpenTool()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the selected products in a modal order dialog together with the quantity-rounding
    ''' choice from ShouldRoundOnlineOrderQtyUp.
    ''' </summary>
    Private Sub OpenAumetBulkOrder(sender As Object, e As EventArgs)
        Try
            Dim items As List(Of AumetBulkOrderProductInfo) = LoadSelectedOnlineOrderProducts()

            If items.Count = 0 Then
                MessageBox.Show("حدد أصنافًا أولاً من علامة الاختيار قبل فتح الطلب الأون لاين.",
                                "تنبيه",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Using disposes the dialog once ShowDialog returns, whatever the result.
            Using frm As New frmAumetOnlineOrder(items, ShouldRoundOnlineOrderQtyUp())
                frm.ShowDialog(Me)
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Adds each checked row's product to the shortage notebook for the currently selected
    ''' warehouse.
    ''' </summary>
    Private Sub btnAddToShortage_Click(sender As Object, e As EventArgs) Handles btnAddToShortage.Click
        Try
            ' If the schema check fails, the handler returns without any message.
            If Not ShortageNotebookHelper.EnsureShortageNotebookSchema(ModCS.cs) Then Return

            Dim selectedWarehouseId As Integer? = GetSelectedWarehouseId()
            Dim selectedWarehouseName As String = GetSelectedWarehouseNameForSave()
            Dim addedCount As Integer = 0

            For Each r As DataGridViewRow In dgvReorder.Rows
                If r.IsNewRow Then Continue For
                Dim selected As Boolean = False
                If r.Cells("colSelect").Value IsNot Nothing Then Boolean.TryParse(r.Cells("colSelect").Value.ToString(), selected)
                If Not selected Then Continue For
                ' Val reads the leading number, so "12abc" gives 12 and "abc" gives 0, which the
                ' next line skips. A Nothing cell throws on ToString and is caught below.
                Dim productId As Integer = CInt(Val(r.Cells("colProductID").Value.ToString()))
                If productId <= 0 Then Continue For
                Dim result As Integer = ShortageNotebookHelper.AddProductToShortageNotebook(ModCS.cs, productId, selectedWarehouseId, selectedWarehouseName, ShortageNotebookHelper.GetShortageNotebookCurrentUserName(), Me.Text, "", "")
                ' Only positive results are counted. If every checked row is rejected, the same
                ' "select items first" message appears as when nothing is checked.
                If result > 0 Then addedCount += 1
            Next

            If addedCount = 0 Then
                MessageBox.Show("حدد أصنافًا أولاً من علامة الاختيار.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("تمت إضافة " & addedCount.ToString() & " صنف إلى كشكول النواقص.", "تم", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Exports all non-new rows, checked or not, including hidden rows, because row visibility is
    ''' not tested here.
    ''' </summary>
    Private Sub btnExsl_Click(sender As Object, e As EventArgs) Handles btnExsl.Click
        Dim dataRows As New List(Of DataGridViewRow)
        For Each row As DataGridViewRow In dgvReorder.Rows
            If row.IsNewRow Then Continue For
            dataRows.Add(row)
        Next

        If dataRows.Count = 0 Then
            MessageBox.Show("لا توجد بيانات في الجريد لتصديرها.", "تصدير للأكسل",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim exportedColumns As New List(Of DataGridViewColumn)
        For Each col As DataGridViewColumn In dgvReorder.Columns
            ' Columns are taken in collection order (their Index), not in their on-screen display
            ' order.
            If col.Visible Then exportedColumns.Add(col)
        Next

        If exportedColumns.Count = 0 Then
            MessageBox.Show("لا توجد أعمدة ظاهرة في الجريد لتصديرها.", "تصدير للأكسل",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim selectedPath As String = ""
        Using dialog As New SaveFileDialog()
            dialog.Title = "حفظ ملف الأكسل"
            dialog.Filter = "Excel Workbook (*.xlsx)|*.xlsx"
            dialog.FileName = "SalesBasedReorder_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".xlsx"
            dialog.RestoreDirectory = True
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            selectedPath = dialog.FileName
        End Using

        ' Adds .xlsx only when there is no extension at all: "report" becomes "report.xlsx", but
        ' "report.xls" is kept and still saved in xlsx format.
        If selectedPath.Trim() = "" Then Exit Sub
        If String.Equals(Path.GetExtension(selectedPath), "", StringComparison.OrdinalIgnoreCase) Then
            selectedPath &= ".xlsx"
        End If

        ' Each COM object is held in a variable so the Finally block can release it.
        Dim excelApp As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing
        Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim headerRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim dataRange As Microsoft.Office.Interop.Excel.Range = Nothing

        ' The button and cursor are restored in the Finally block on both success and failure.
        btnExsl.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try
            excelApp = New Microsoft.Office.Interop.Excel.Application()
            ' With alerts off, SaveAs replaces an existing file without asking.
            excelApp.DisplayAlerts = False
            excelApp.Visible = False

            workbook = excelApp.Workbooks.Add()
            sheet = DirectCast(workbook.Worksheets(1), Microsoft.Office.Interop.Excel.Worksheet)

            For i As Integer = 0 To exportedColumns.Count - 1
                sheet.Cells(1, i + 1) = exportedColumns(i).HeaderText
            Next

            ' A 2D array lets all data cells be written in one interop call. Example: 3 rows and 4
            ' columns give values(2,3), written to A2:D4.
            Dim values(dataRows.Count - 1, exportedColumns.Count - 1) As Object
            For rowIndex As Integer = 0 To dataRows.Count - 1
                For colIndex As Integer = 0 To exportedColumns.Count - 1
                    Dim cellValue As Object = dataRows(rowIndex).Cells(exportedColumns(colIndex).Index).Value
                    ' Null and DBNull become empty strings so the assigned array holds no DBNull
                    ' objects.
                    values(rowIndex, colIndex) = If(cellValue Is Nothing OrElse cellValue Is DBNull.Value, "", cellValue)
                Next
            Next

            ' The header range covers row 1 from column 1 to the last exported column.
            headerRange = sheet.Range(sheet.Cells(1, 1), sheet.Cells(1, exportedColumns.Count))
            headerRange.Font.Bold = True
            headerRange.Font.Size = 12

            ' The data starts at row 2, under the headers, and ends at row count + 1.
            dataRange = sheet.Range(sheet.Cells(2, 1), sheet.Cells(dataRows.Count + 1, exportedColumns.Count))
            dataRange.Value2 = values

            sheet.Columns.AutoFit()
            workbook.SaveAs(selectedPath, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook)

            MessageBox.Show("تم تصدير " & dataRows.Count.ToString() & " صف إلى:" & vbCrLf & selectedPath,
                            "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "تصدير للأكسل", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Close(False) discards unsaved changes. After a successful SaveAs the file is already
            ' written; after a failure nothing is saved.
            If workbook IsNot Nothing Then workbook.Close(False)
            If excelApp IsNot Nothing Then excelApp.Quit()
            ' Each held COM reference is released so the hidden Excel process can exit; objects
            ' that are not COM wrappers are left to the GC.
            If dataRange IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(dataRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(dataRange)
            If headerRange IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(headerRange) Then Runtime.InteropServices.Marshal.ReleaseComObject(headerRange)
            If sheet IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(sheet) Then Runtime.InteropServices.Marshal.ReleaseComObject(sheet)
            If workbook IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(workbook) Then Runtime.InteropServices.Marshal.ReleaseComObject(workbook)
            If excelApp IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(excelApp) Then Runtime.InteropServices.Marshal.ReleaseComObject(excelApp)
            btnExsl.Enabled = True
            Me.Cursor = Cursors.Default
            ' Collecting twice lets wrappers that were never stored, such as those from Cells,
            ' Columns and Worksheets, be finalized so the hidden Excel process can end.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try

    End Sub

    ''' <summary>
    ''' Toggles colSelect on visible rows: checks them all unless every visible row is already
    ''' checked, in which case it clears them all.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            dgvReorder.EndEdit()

            ' Check if ALL rows are checked
            Dim allChecked As Boolean = True
            For Each row As DataGridViewRow In dgvReorder.Rows
                ' Hidden rows are skipped in both passes, so rows filtered out of view keep their
                ' state.
                If row.IsNewRow OrElse Not row.Visible Then Continue For
                Dim isChecked As Boolean = False
                If row.Cells("colSelect").Value IsNot Nothing Then
                    Boolean.TryParse(row.Cells("colSelect").Value.ToString(), isChecked)
                End If
                ' Example: with 5 visible rows and 4 checked, all 5 become checked; with all 5
                ' checked, all are cleared. With no visible rows, nothing changes.
                If Not isChecked Then
                    allChecked = False
                    Exit For
                End If
            Next

            ' If all checked, uncheck all. Otherwise, check all.
            For Each row As DataGridViewRow In dgvReorder.Rows
                If row.IsNewRow OrElse Not row.Visible Then Continue For
                row.Cells("colSelect").Value = Not allChecked
            Next

            dgvReorder.Refresh()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same item lines as Button3, asks for a supplier, records the order, awaits the
    ''' send and then updates the order's status.
    ''' </summary>
    Private Async Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Await hands control back to the UI thread, so keeping the button disabled until Finally
        ' stops a second click from sending a second order.
        If Not Button2.Enabled Then Return
        Button2.Enabled = False
        Try
            dgvReorder.EndEdit()

            Dim orderItems As New List(Of String)()
            Dim estimatedTotal As Decimal = 0

            For Each r As DataGridViewRow In dgvReorder.Rows
                If r.IsNewRow Then Continue For

                Dim selected As Boolean
                If Not Boolean.TryParse(Convert.ToString(r.Cells("colSelect").Value), selected) OrElse Not selected Then
                    Continue For
                End If

                Dim qty As Decimal
                If Not Decimal.TryParse(Convert.ToString(r.Cells("colRequiredQty").Value), qty) OrElse qty <= 0 Then
                    ' The warning names the product, so the user knows which row to uncheck.
                    MessageBox.Show("الصنف «" & Convert.ToString(r.Cells("colProductName").Value) &
                                    "» ليس له كمية مطلوبة موجبة. ألغِ تحديده قبل الإرسال.",
                                    "طلب واتس اب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                End If

                ' The later Trim removes the trailing space when the unit name is empty: "3.00 "
                ' becomes "3.00".
                Dim qtyPart As String = qty.ToString("0.00") & " " & Convert.ToString(r.Cells("colUnitName").Value).Trim()

                orderItems.Add($"*({qtyPart.Trim()})* " & Convert.ToString(r.Cells("colProductName").Value).Trim())
                ' A price that cannot be parsed throws here, after the item line has been added
                ' but before anything is recorded.
                Dim unitPrice As Decimal = Decimal.Parse(Convert.ToString(r.Cells("colPurchasePrice").Value))
                estimatedTotal += qty * unitPrice
            Next

            If orderItems.Count = 0 Then
                MessageBox.Show("حدد الأصناف من علامة الاختيار أولاً قبل طلب واتس اب.",
                                "طلب واتس اب", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim supplierDlg As New frmSupplierRecord()
            Dim selectedSupplierName As String
            Dim selectedSupplierMobile As String
            Try
                supplierDlg.SelectForWhatsAppOrder = True
                supplierDlg.Text = "اختر المورد لإرسال طلب واتس اب — دبل كليك أو Enter"
                ' Cancelling returns with nothing recorded. The Finally block still disposes the
                ' dialog.
                If supplierDlg.ShowDialog(Me) <> DialogResult.OK Then Return
                selectedSupplierName = supplierDlg.SelectedOrderSupplierName
                selectedSupplierMobile = supplierDlg.SelectedOrderSupplierMobile
            Finally
                If supplierDlg IsNot Nothing Then supplierDlg.Dispose()
            End Try

            Dim whatsappMessage As String = WhatsAppHelper.BuildSupplierOrderMessage(selectedSupplierName, orderItems, orderItems.Count)
            Dim whatsAppSettings As WhatsAppHelper.WhatsAppSettings = WhatsAppHelper.LoadWhatsAppSettingsFromIni()
            ' The order is recorded with an "unconfirmed" status before sending, so a record
            ' exists even if the send fails or throws.
            Dim newOrderId As Integer = PurchaseOrderHistory.BeginWhatsAppOrder(selectedSupplierName, selectedSupplierMobile, orderItems.Count, whatsappMessage, Math.Round(estimatedTotal, 2), "واتس اب", "بدأ الإرسال - النتيجة غير مؤكدة", CaptureOrderItems())

            Dim sent As Boolean = Await WhatsAppHelper.SendCustomMessageAsync(selectedSupplierMobile, whatsappMessage, "يدوي")
            Dim resultText As String = If(sent, "تم الإرسال", "لم يكتمل الإرسال")
            ' For the DirectLink method, a successful result only means WhatsApp was opened, so
            ' the status asks the user to confirm the send.
            If sent AndAlso WhatsAppHelper.GetConfiguredSendMethod(whatsAppSettings) = WhatsAppHelper.WhatsAppSendMethod.DirectLink Then
                resultText = "تم فتح واتس اب - راجع تأكيد الإرسال"
            End If

            ' If the status update fails, the message may already have gone out. The warning tells
            ' the user to check WhatsApp before sending again.
            Try
                PurchaseOrderHistory.CompleteWhatsAppOrder(newOrderId, resultText)
            Catch ex As Exception
                MessageBox.Show("نتيجة الإرسال: " & resultText & vbCrLf &
                                "تعذر تحديث حالة الطلب المسجل. راجع واتس اب قبل إعادة الإرسال." & vbCrLf & ex.Message,
                                "طلبات الشراء", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End Try

            If Not sent Then
                MessageBox.Show("لم يكتمل إرسال الطلب إلى المورد. راجع اتصال وإعدادات الواتس اب.",
                                "طلب واتس اب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            ' An exception thrown by the send itself leaves the recorded order with its initial
            ' unconfirmed status.
            MessageBox.Show("تعذر إرسال طلب واتس اب: " & ex.Message, "طلب واتس اب", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Button2.Enabled = True
        End Try
    End Sub


End Class
