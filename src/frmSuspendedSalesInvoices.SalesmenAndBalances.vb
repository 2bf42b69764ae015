' Lets the user reassign a suspended invoice's salesman or delivery salesman through a searchable
' picker, and works out the expiry choices and stock balances shown for each item row. Each change
' handler follows the same path: it reads the invoice's current value, loads the lookup options,
' shows the picker with the current value preselected, asks for confirmation, writes
' InvoiceInfo.SalesmanID, and then reloads and reselects the invoice. Both handlers write the same
' SalesmanID column; for delivery salesmen that value is the salesman link id. Expiry text is
' normalized to MM/yyyy and turned into a first-of-month date for stock queries. Balances come
' from StockMovementHelper for the selected warehouse filter, and the quantities held by the
' grid's own rows are added back when _selectedInvoiceStockApplied is set.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    ''' <summary>
    ''' Reads every salesman ordered by name and then SM_ID, so duplicate names keep a stable order.
    ''' On any error it shows the message and returns whatever rows were read so far, which may be
    ''' none. It never returns Nothing, so callers can pass the result straight to the picker.
    ''' </summary>
    Private Function LoadSalesmanLookupOptions() As List(Of InvoiceLookupOption)
        Dim options As New List(Of InvoiceLookupOption)()

        Try
            Using con As New System.Data.SqlClient.SqlConnection(cs)
                con.Open()
                ' RTRIM(ISNULL(...)) turns NULL codes and names into empty strings, so
                ' Convert.ToString never meets DBNull and the display text stays free of trailing
                ' padding.
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT SM_ID, RTRIM(ISNULL(Salesman_ID,'')) AS SalesmanCode, RTRIM(ISNULL([Name],'')) AS SalesmanName FROM dbo.Salesman ORDER BY [Name], SM_ID", con)
                    Using reader As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader()
                        Do While reader.Read()
                            ' Val reads only the leading number, so an id that is not numeric
                            ' becomes 0.
                            options.Add(New InvoiceLookupOption() With {
                                .Id = CInt(Val(reader("SM_ID"))),
                                .Code = Convert.ToString(reader("SalesmanCode")).Trim(),
                                .Name = Convert.ToString(reader("SalesmanName")).Trim()
                            })
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As System.Exception
            ' The error is reported here and the method still returns the partial list, so the
            ' caller goes on to the picker. That picker shows its own "no items" message if the
            ' list is empty.
            System.Windows.Forms.MessageBox.Show(ex.Message, "خطأ", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        Return options
    End Function

    ''' <summary>
    ''' Builds delivery choices from the employee helper's table. Id holds SalesmanLinkID, the value
    ''' later written to SalesmanID, and EmployeeId holds the employee. This lets the delivery
    ''' handler compare against either form of the current value. Like the salesman loader, it
    ''' reports errors itself and returns the rows gathered so far.
    ''' </summary>
    Private Function LoadDeliverySalesmanLookupOptions() As List(Of InvoiceLookupOption)
        Dim options As New List(Of InvoiceLookupOption)()

        Try
            Dim deliveryRows As DataTable = EmployeeHelper.GetDeliveryEmployeeSalesmanSelectionTable(cs, False)
            For Each row As DataRow In deliveryRows.Rows
                Dim employeeId As Integer = CInt(Val(row("EmployeeID")))
                Dim salesmanLinkId As Integer = CInt(Val(row("SalesmanLinkID")))
                ' Rows without both a positive employee id and a positive link id are dropped. For
                ' example, employee 12 with link 0 has nothing that could be saved, so it is never
                ' offered.
                If employeeId <= 0 OrElse salesmanLinkId <= 0 Then
                    Continue For
                End If

                options.Add(New InvoiceLookupOption() With {
                    .Id = salesmanLinkId,
                    .EmployeeId = employeeId,
                    .Code = Convert.ToString(row("EmployeeCode")).Trim(),
                    .Name = Convert.ToString(row("FullName")).Trim()
                })
            Next
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "خطأ", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        End Try

        Return options
    End Function

    ''' <summary>
    ''' Builds a modal picker in code and returns the chosen option, or Nothing on cancel or when
    ''' there is nothing to choose. preferredMatch only decides which row is selected first; it
    ''' never filters the list.
    ''' </summary>
    Private Function PromptForLookupSelection(
        ByVal title As String,
        ByVal prompt As String,
        ByVal options As IEnumerable(Of InvoiceLookupOption),
        Optional ByVal preferredMatch As Func(Of InvoiceLookupOption, Boolean) = Nothing) As InvoiceLookupOption

        Dim safeTitle As String = title
        ' Null entries are removed and the source is copied once. The search closure below then
        ' re-filters this fixed list on every keystroke instead of enumerating the caller's
        ' sequence again.
        Dim filteredOptions As New List(Of InvoiceLookupOption)()
        If options IsNot Nothing Then
            For Each [option] In options
                If [option] Is Nothing Then Continue For
                filteredOptions.Add([option])
            Next
        End If

        ' With nothing to choose, the user gets a message and no dialog is built.
        If filteredOptions.Count = 0 Then
            System.Windows.Forms.MessageBox.Show("لا توجد عناصر متاحة للاختيار.", safeTitle, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return Nothing
        End If

        ' These controls are disposed when the Using block ends. The label is outside the block,
        ' but it is added to dialog.Controls, and disposing a form disposes its child controls.
        Using dialog As New System.Windows.Forms.Form(),
              searchBox As New System.Windows.Forms.TextBox(),
              optionsList As New System.Windows.Forms.ListBox(),
              okButton As New System.Windows.Forms.Button(),
              dialogCancelButton As New System.Windows.Forms.Button()

            Dim label As New System.Windows.Forms.Label()

            dialog.Text = safeTitle
            dialog.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            dialog.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            dialog.MinimizeBox = False
            dialog.MaximizeBox = False
            dialog.ShowInTaskbar = False
            ' Locations below are written in left-to-right coordinates; RightToLeftLayout mirrors
            ' them when the form is shown.
            dialog.RightToLeft = System.Windows.Forms.RightToLeft.Yes
            dialog.RightToLeftLayout = True
            dialog.ClientSize = New System.Drawing.Size(560, 450)
            dialog.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))

            label.AutoSize = False
            label.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            label.Text = prompt
            label.Location = New System.Drawing.Point(16, 14)
            label.Size = New System.Drawing.Size(528, 24)
            label.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)

            searchBox.Location = New System.Drawing.Point(16, 46)
            searchBox.Size = New System.Drawing.Size(528, 27)
            searchBox.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right

            optionsList.Location = New System.Drawing.Point(16, 82)
            optionsList.Size = New System.Drawing.Size(528, 300)
            optionsList.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            optionsList.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
            optionsList.SelectionMode = System.Windows.Forms.SelectionMode.One

            okButton.Text = "حفظ"
            okButton.BackColor = System.Drawing.Color.SeaGreen
            okButton.ForeColor = System.Drawing.Color.White
            okButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            okButton.Location = New System.Drawing.Point(372, 394)
            okButton.Size = New System.Drawing.Size(80, 32)
            okButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right

            dialogCancelButton.Text = "إلغاء"
            dialogCancelButton.BackColor = System.Drawing.Color.DimGray
            dialogCancelButton.ForeColor = System.Drawing.Color.White
            dialogCancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            dialogCancelButton.Location = New System.Drawing.Point(460, 394)
            dialogCancelButton.Size = New System.Drawing.Size(84, 32)
            dialogCancelButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right

            ' Rebuilds the list from filteredOptions, keeping entries whose DisplayText contains
            ' the search text, ignoring case. Selection priority is: the previously selected Id if
            ' it is still visible, then the first preferredMatch hit, then the first row. For
            ' example, if Id 7 was selected and the new text hides it, the preferred option is
            ' selected, or row 0 if that is hidden too.
            Dim populateOptions As System.Action =
                Sub()
                    Dim selectedOption = TryCast(optionsList.SelectedItem, InvoiceLookupOption)
                    ' 0 serves as "nothing selected", so an option whose Id is 0 or negative is
                    ' never restored by the reselect rule.
                    Dim selectedId As Integer = If(selectedOption IsNot Nothing, selectedOption.Id, 0)
                    Dim searchText As String = If(searchBox.Text, "").Trim()
                    ' BeginUpdate and EndUpdate stop repainting while the items are cleared and
                    ' re-added.
                    optionsList.BeginUpdate()
                    optionsList.Items.Clear()
                    Dim reselectedIndex As Integer = -1
                    For Each [option] As InvoiceLookupOption In filteredOptions
                        If searchText <> "" AndAlso
                           [option].DisplayText.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 Then
                            Continue For
                        End If
                        Dim itemIndex As Integer = optionsList.Items.Add([option])
                        If selectedId > 0 AndAlso [option].Id = selectedId Then
                            reselectedIndex = itemIndex
                        End If
                    Next
                    optionsList.EndUpdate()
                    ' When no item matches, the selection stays at -1, and OK and double-click
                    ' then do nothing until the search changes.
                    If optionsList.Items.Count > 0 Then
                        If reselectedIndex >= 0 Then
                            optionsList.SelectedIndex = reselectedIndex
                        ElseIf preferredMatch IsNot Nothing Then
                            For i As Integer = 0 To optionsList.Items.Count - 1
                                Dim [option] = TryCast(optionsList.Items(i), InvoiceLookupOption)
                                If [option] IsNot Nothing AndAlso preferredMatch([option]) Then
                                    optionsList.SelectedIndex = i
                                    Exit For
                                End If
                            Next
                        End If
                        If optionsList.SelectedIndex < 0 Then
                            optionsList.SelectedIndex = 0
                        End If
                    End If
                End Sub

            ' Each keystroke reruns the filter and keeps the current choice if it still matches.
            AddHandler searchBox.TextChanged, Sub()
                                                  populateOptions()
                                              End Sub
            ' Double-click confirms only when an item is selected, the same rule the OK button
            ' follows.
            AddHandler optionsList.DoubleClick, Sub()
                                                    If optionsList.SelectedItem IsNot Nothing Then
                                                        dialog.DialogResult = System.Windows.Forms.DialogResult.OK
                                                        dialog.Close()
                                                    End If
                                                End Sub
            ' The OK button has no DialogResult of its own, so this handler sets it. With no
            ' selection it simply returns and the dialog stays open. AcceptButton routes Enter
            ' here too.
            AddHandler okButton.Click, Sub()
                                           If optionsList.SelectedItem Is Nothing Then Return
                                           dialog.DialogResult = System.Windows.Forms.DialogResult.OK
                                           dialog.Close()
                                       End Sub
            ' CancelButton makes Escape run this same handler.
            AddHandler dialogCancelButton.Click, Sub()
                                                     dialog.DialogResult = System.Windows.Forms.DialogResult.Cancel
                                                     dialog.Close()
                                                 End Sub

            dialog.Controls.Add(label)
            dialog.Controls.Add(searchBox)
            dialog.Controls.Add(optionsList)
            dialog.Controls.Add(okButton)
            dialog.Controls.Add(dialogCancelButton)
            dialog.AcceptButton = okButton
            dialog.CancelButton = dialogCancelButton
            ' The list is filled before ShowDialog so the preselected row is visible at once.
            populateOptions()
            searchBox.Focus()

            ' Any result other than OK, including closing with the title-bar button, counts as no
            ' choice.
            If dialog.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                Return Nothing
            End If

            ' The selection is read after ShowDialog returns but before the Using block disposes
            ' the list.
            Return TryCast(optionsList.SelectedItem, InvoiceLookupOption)
        End Using
    End Function

    ''' <summary>
    ''' Returns False without touching the database when the id is not positive or the SalesmanID
    ''' column is absent. The SET clause includes the audit columns only if they exist. The result
    ''' is True only when a row with that Inv_ID was updated; errors are shown and give False.
    ''' </summary>
    Private Function UpdateInvoiceSalesmanValue(ByVal invoiceId As Integer, ByVal salesmanId As Integer) As Boolean
        If invoiceId <= 0 OrElse Not TableHasColumn("InvoiceInfo", "SalesmanID") Then Return False

        Try
            Using con As New System.Data.SqlClient.SqlConnection(cs)
                con.Open()

                ' With both audit columns present, the SQL becomes "UPDATE dbo.InvoiceInfo SET
                ' SalesmanID=@SalesmanID, UpdatedAt=GETDATE(),
                ' UpdatedByEmployeeId=@UpdatedByEmployeeId WHERE Inv_ID=@InvID".
                Dim assignments As New List(Of String)()
                assignments.Add("SalesmanID=@SalesmanID")
                If TableHasColumn("InvoiceInfo", "UpdatedAt") Then assignments.Add("UpdatedAt=GETDATE()")
                If TableHasColumn("InvoiceInfo", "UpdatedByEmployeeId") Then assignments.Add("UpdatedByEmployeeId=@UpdatedByEmployeeId")

                Dim sql As String = "UPDATE dbo.InvoiceInfo SET " & String.Join(", ", assignments.ToArray()) & " WHERE Inv_ID=@InvID"
                Using cmd As New System.Data.SqlClient.SqlCommand(sql, con)
                    cmd.Parameters.AddWithValue("@InvID", invoiceId)
                    cmd.Parameters.AddWithValue("@SalesmanID", salesmanId)
                    ' This parameter is added under the same column check that added its
                    ' placeholder above. The two checks must stay in step, or the command will
                    ' have a missing or unused parameter.
                    If TableHasColumn("InvoiceInfo", "UpdatedByEmployeeId") Then
                        cmd.Parameters.AddWithValue("@UpdatedByEmployeeId", DBNull.Value)
                    End If
                    Return cmd.ExecuteNonQuery() > 0
                End Using
            End Using
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "خطأ", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The reload replaces the grid rows, so reselecting by id has to come after it.
    ''' </summary>
    Private Sub RefreshInvoiceListAfterLookupChange(ByVal invoiceId As Integer)
        LoadSuspendedInvoices()
        If invoiceId > 0 Then SelectInvoiceRow(invoiceId)
    End Sub

    ''' <summary>
    ''' Finds the invoice number in the visible grid for use in prompts. If the row is missing or
    ''' its number is blank, it falls back to the id text; for example, id 57 with no matching row
    ''' gives "57".
    ''' </summary>
    Private Function GetInvoiceNumberForConfirmation(ByVal invoiceId As Integer) As String
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If row.IsNewRow Then Continue For
            If CInt(Val(row.Cells("colInvID").Value)) <> invoiceId Then Continue For

            Dim invoiceNo As String = Convert.ToString(row.Cells("colInvoiceNo").Value).Trim()
            If invoiceNo <> "" Then Return invoiceNo
        Next

        Return invoiceId.ToString()
    End Function

    ''' <summary>
    ''' Event handler for changing the ordinary salesman. It needs a selected invoice, shows the
    ''' picker with the current salesman preselected, confirms, and then writes and refreshes.
    ''' </summary>
    Private Sub ChangeSelectedInvoiceSalesman(ByVal sender As Object, ByVal e As EventArgs)
        Dim selectedInvoiceId As Integer = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            System.Windows.Forms.MessageBox.Show("الرجاء اختيار فاتورة أولاً.", "تنبيه", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If

        Dim invoiceNo As String = GetInvoiceNumberForConfirmation(selectedInvoiceId)
        Dim currentValue As Integer = 0
        Dim ignoredCode As String = ""
        Dim ignoredName As String = ""
        ' Only the current id is used; the code and name out-values are read and ignored.
        LoadInvoiceSalesmanInfo(selectedInvoiceId, currentValue, ignoredCode, ignoredName)

        Dim selectedOption As InvoiceLookupOption = PromptForLookupSelection(
            "تغيير المندوب",
            "اختر المندوب الجديد للفاتورة رقم " & invoiceNo & ":",
            LoadSalesmanLookupOptions(),
            Function(candidate As InvoiceLookupOption) candidate.Id = currentValue)
        ' Cancelling, or choosing the salesman already set, ends here without a confirmation or a
        ' write.
        If selectedOption Is Nothing OrElse selectedOption.Id = currentValue Then Return

        ' The database is changed only after an explicit Yes.
        If System.Windows.Forms.MessageBox.Show(
            "هل تريد تغيير مندوب الفاتورة رقم " & invoiceNo & " إلى:" & ControlChars.CrLf & selectedOption.DisplayText & " ؟",
            "تأكيد",
            System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then Return

        ' The list is refreshed only on success. Failures were already reported inside the update,
        ' or else no row or column matched.
        If UpdateInvoiceSalesmanValue(selectedInvoiceId, selectedOption.Id) Then
            RefreshInvoiceListAfterLookupChange(selectedInvoiceId)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the salesman handler, but the choices are delivery employees and the saved
    ''' value is their salesman link id.
    ''' </summary>
    Private Sub ChangeSelectedInvoiceDeliverySalesman(ByVal sender As Object, ByVal e As EventArgs)
        Dim selectedInvoiceId As Integer = GetSelectedInvoiceId()
        If selectedInvoiceId <= 0 Then
            System.Windows.Forms.MessageBox.Show("الرجاء اختيار فاتورة أولاً.", "تنبيه", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return
        End If

        Dim invoiceNo As String = GetInvoiceNumberForConfirmation(selectedInvoiceId)
        Dim currentValue As Integer = 0
        Dim ignoredCode As String = ""
        Dim ignoredName As String = ""
        LoadInvoiceDeliverySalesmanInfo(selectedInvoiceId, currentValue, ignoredCode, ignoredName)

        Dim selectedOption As InvoiceLookupOption = PromptForLookupSelection(
            "تغيير مندوب التوصيل",
            "اختر مندوب التوصيل الجديد للفاتورة رقم " & invoiceNo & ":",
            LoadDeliverySalesmanLookupOptions(),
            Function(candidate As InvoiceLookupOption) candidate.Id = currentValue)
        ' A choice whose link id already equals the current value needs no write.
        If selectedOption Is Nothing OrElse selectedOption.Id = currentValue Then Return
        ' A negative current value is compared as a negated employee id. For example, a current
        ' value of -12 and a chosen option with EmployeeId 12 name the same person, so nothing is
        ' saved.
        If currentValue < 0 AndAlso selectedOption.EmployeeId = Math.Abs(currentValue) Then Return

        If System.Windows.Forms.MessageBox.Show(
            "هل تريد تغيير مندوب التوصيل للفاتورة رقم " & invoiceNo & " إلى:" & ControlChars.CrLf & selectedOption.DisplayText & " ؟",
            "تأكيد",
            System.Windows.Forms.MessageBoxButtons.YesNo,
            System.Windows.Forms.MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then Return

        ' The link id goes into SalesmanID, the same column the ordinary salesman change writes.
        If UpdateInvoiceSalesmanValue(selectedInvoiceId, selectedOption.Id) Then
            RefreshInvoiceListAfterLookupChange(selectedInvoiceId)
        End If
    End Sub

    ''' <summary>
    ''' Trims the value and tries exact month/year forms with "/" or "-" first, then a general
    ''' parse, and returns MM/yyyy. Text that cannot be parsed is returned trimmed and unchanged.
    ''' For example, "3-2025" gives "03/2025", and "abc" gives "abc".
    ''' </summary>
    Private Function NormalizeExpiryText(ByVal value As Object) As String
        Dim rawValue As String = ""
        If value IsNot Nothing Then rawValue = value.ToString().Trim()
        If rawValue = "" Then Return ""

        Dim parsed As DateTime
        If DateTime.TryParseExact(rawValue,
                                  New String() {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy"},
                                  CultureInfo.InvariantCulture,
                                  DateTimeStyles.None,
                                  parsed) Then
            Return parsed.ToString("MM/yyyy", CultureInfo.InvariantCulture)
        End If

        ' This fallback uses the current culture, so how an ambiguous string is read depends on
        ' the machine's settings.
        If DateTime.TryParse(rawValue, parsed) Then
            Return parsed.ToString("MM/yyyy", CultureInfo.InvariantCulture)
        End If

        Return rawValue
    End Function

    ''' <summary>
    ''' Converts expiry text to the first day of its month for database use, such as "03/2025" to 1
    ''' March 2025. Empty or unparseable text becomes DBNull.
    ''' </summary>
    Private Function ExpiryTextToDbValue(ByVal value As Object) As Object
        Dim normalized As String = NormalizeExpiryText(value)
        If normalized = "" Then Return DBNull.Value
        Dim parsed As DateTime
        If DateTime.TryParseExact(normalized,
                                  New String() {"MM/yyyy", "M/yyyy"},
                                  CultureInfo.InvariantCulture,
                                  DateTimeStyles.None,
                                  parsed) Then
            Return New DateTime(parsed.Year, parsed.Month, 1)
        End If

        If DateTime.TryParse(normalized, parsed) Then
            Return New DateTime(parsed.Year, parsed.Month, 1)
        End If

        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Returns False for an id that is not positive, when the flag column is missing, or on any
    ''' error. A caller-supplied connection is opened if needed and left open for the caller;
    ''' otherwise a private connection is opened and closed in Finally.
    ''' </summary>
    Private Function IsServiceProduct(ByVal productId As Integer, Optional ByVal connection As System.Data.SqlClient.SqlConnection = Nothing, Optional ByVal transaction As System.Data.SqlClient.SqlTransaction = Nothing) As Boolean
        If productId <= 0 OrElse Not TableHasColumn("Product", "IsServiceProduct") Then
            Return False
        End If

        Dim ownedConnection As System.Data.SqlClient.SqlConnection = Nothing
        Try
            If connection Is Nothing Then
                ownedConnection = New System.Data.SqlClient.SqlConnection(cs)
                ownedConnection.Open()
                connection = ownedConnection
            ElseIf connection.State <> ConnectionState.Open Then
                connection.Open()
            End If

            Using cmd As New System.Data.SqlClient.SqlCommand("SELECT ISNULL(IsServiceProduct,0) FROM dbo.Product WHERE PID=@ProductID", connection)
                ' The command must be attached to the caller's transaction, because SqlClient
                ' refuses to run a command without one on a connection that has a pending
                ' transaction.
                If transaction IsNot Nothing Then cmd.Transaction = transaction
                cmd.Parameters.AddWithValue("@ProductID", productId)
                ' ISNULL makes a NULL flag read as 0. A missing product also ends as False, either
                ' through Val or through the Catch.
                Return CInt(Val(cmd.ExecuteScalar())) <> 0
            End Using
        Catch
            Return False
        Finally
            If ownedConnection IsNot Nothing Then ownedConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Sets the posted flag to 1 or 0 using the caller's connection and optional transaction. It
    ''' does not open the connection, so the caller must pass an open one. It does nothing when the
    ''' id is not positive, the connection is Nothing, or the column is absent.
    ''' </summary>
    Private Sub SetInvoiceStockPosted(ByVal invoiceId As Integer, ByVal isPosted As Boolean, ByVal connection As System.Data.SqlClient.SqlConnection, ByVal transaction As System.Data.SqlClient.SqlTransaction)
        If invoiceId <= 0 OrElse connection Is Nothing OrElse Not TableHasColumn("InvoiceInfo", StockPostedColumnName) Then Exit Sub
        Using cmd As New System.Data.SqlClient.SqlCommand("UPDATE dbo.InvoiceInfo SET StockPosted=@IsPosted WHERE Inv_ID=@InvID", connection)
            If transaction IsNot Nothing Then cmd.Transaction = transaction
            cmd.Parameters.AddWithValue("@InvID", invoiceId)
            cmd.Parameters.AddWithValue("@IsPosted", If(isPosted, 1, 0))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the warehouse balance in base units for the selected warehouse filter. Service
    ''' products and ids that are not positive report 0 without a query.
    ''' </summary>
    Private Function GetSuspendedWarehouseBalanceQty(ByVal productId As Integer, Optional ByVal expiryDb As Object = Nothing) As Decimal
        If productId <= 0 OrElse IsServiceProduct(productId) Then Return 0D
        Return StockMovementHelper.GetStockBalance(cs, productId, expiryDb, GetSelectedWarehouseIdFilter(), Nothing, Nothing, False)
    End Function

    ''' <summary>
    ''' Lists the distinct MM/yyyy expiries that have positive stock, with the row's current expiry
    ''' first even if it has no stock left. For example, balances of 05/2025 qty 3 and 01/2025 qty 0
    ''' with current 02/2025 give ["02/2025","05/2025"]. Service products get only the current
    ''' value. Query errors are swallowed, so the list may hold just the current value.
    ''' </summary>
    Private Function GetSuspendedExpiryOptions(ByVal productId As Integer, ByVal currentExpiryText As String) As List(Of String)
        Dim options As New List(Of String)
        If productId <= 0 OrElse IsServiceProduct(productId) Then
            If NormalizeExpiryText(currentExpiryText) <> "" Then options.Add(NormalizeExpiryText(currentExpiryText))
            Return options
        End If

        Try
            Dim rows As List(Of StockMovementHelper.StockExpiryBalanceRow) = StockMovementHelper.GetStockExpiryBalances(cs, productId, "", GetSelectedWarehouseIdFilter(), Nothing, Nothing, False, False)
            For Each row As StockMovementHelper.StockExpiryBalanceRow In rows
                If row Is Nothing OrElse row.Qty <= 0D Then Continue For
                Dim expiryText As String = ""
                ' Balance rows without an expiry date produce empty text, which the check below
                ' skips.
                If row.ExpiryDate IsNot Nothing AndAlso row.ExpiryDate IsNot DBNull.Value Then
                    expiryText = Convert.ToDateTime(row.ExpiryDate).ToString("MM/yyyy", CultureInfo.InvariantCulture)
                End If
                expiryText = NormalizeExpiryText(expiryText)
                If expiryText <> "" AndAlso Not options.Contains(expiryText) Then options.Add(expiryText)
            Next
        Catch
        End Try

        Dim currentText As String = NormalizeExpiryText(currentExpiryText)
        ' The stored value must stay among the combo items, because a DataGridViewComboBoxCell
        ' raises a DataError for a value not in its Items.
        If currentText <> "" AndAlso Not options.Contains(currentText) Then options.Insert(0, currentText)
        ' A single blank entry keeps the combo usable when there is neither a stored expiry nor
        ' any stock.
        If currentText = "" AndAlso options.Count = 0 Then options.Add("")
        Return options
    End Function

    ''' <summary>
    ''' Refills one row's expiry combo from its stored expiry and the current stock. The DataSource
    ''' is cleared first because Items cannot be changed while the cell is data-bound.
    ''' </summary>
    Private Sub BindExpiryOptionsForRow(ByVal row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow OrElse Not dgwItems.Columns.Contains("colExpiry") Then Exit Sub
        Dim productId As Integer = CInt(Val(row.Cells(ItemProductIdColumnName).Value))
        Dim currentExpiryText As String = NormalizeExpiryText(row.Cells(ItemStoredExpiryColumnName).Value)
        Dim options As List(Of String) = GetSuspendedExpiryOptions(productId, currentExpiryText)
        Dim expiryCell As DataGridViewComboBoxCell = TryCast(row.Cells("colExpiry"), DataGridViewComboBoxCell)
        If expiryCell Is Nothing Then Exit Sub
        expiryCell.DataSource = Nothing
        expiryCell.Items.Clear()
        For Each [option] As String In options
            expiryCell.Items.Add([option])
        Next
        If expiryCell.Items.Count = 0 Then expiryCell.Items.Add("")
    End Sub

    ''' <summary>
    ''' Sums the base quantity of every grid row for the product, but only when the invoice's stock
    ''' is applied; otherwise it returns 0. With an expiry, only rows whose stored expiry matches
    ''' are counted. For example, rows holding 2 at 03/2025 and 3 at 04/2025 give 5 overall and 2
    ''' for "03/2025".
    ''' </summary>
    Private Function GetReservedInvoiceBaseQty(ByVal productId As Integer, Optional ByVal expiryText As String = "") As Decimal
        If Not _selectedInvoiceStockApplied OrElse dgwItems Is Nothing OrElse productId <= 0 Then Return 0D
        Dim normalized As String = NormalizeExpiryText(expiryText)
        Dim total As Decimal = 0D
        For Each r As DataGridViewRow In dgwItems.Rows
            If r Is Nothing OrElse r.IsNewRow Then Continue For
            If CInt(Val(r.Cells(ItemProductIdColumnName).Value)) <> productId Then Continue For
            If normalized <> "" AndAlso NormalizeExpiryText(r.Cells(ItemStoredExpiryColumnName).Value) <> normalized Then Continue For
            total += CDec(Val(r.Cells(ItemBaseQtyColumnName).Value))
        Next
        Return total
    End Function

    ''' <summary>
    ''' Fills the batch and total balance cells for one row. Balances are fetched in base units, the
    ''' invoice's own rows are added back when its stock is applied, and the totals are divided by
    ''' the unit factor. A row without a product shows "0.00".
    ''' </summary>
    Private Sub RefreshItemRowBalances(ByVal row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub
        Dim productId As Integer = CInt(Val(row.Cells(ItemProductIdColumnName).Value))
        If productId <= 0 Then
            row.Cells(ItemBatchBalanceColumnName).Value = "0.00"
            row.Cells(ItemTotalBalanceColumnName).Value = "0.00"
            Exit Sub
        End If

        ' A unit factor that is missing, zero or negative is treated as 1, which avoids dividing
        ' by zero.
        Dim unitFactor As Decimal = CDec(Val(row.Cells(ItemUnitFactorColumnName).Value))
        If unitFactor <= 0D Then unitFactor = 1D

        Dim expiryText As String = NormalizeExpiryText(row.Cells("colExpiry").Value)
        Dim totalBaseBalance As Decimal = GetSuspendedWarehouseBalanceQty(productId)
        Dim batchBaseBalance As Decimal
        ' With no expiry chosen, the batch balance is the same as the product total.
        If expiryText = "" Then
            batchBaseBalance = totalBaseBalance
        Else
            batchBaseBalance = GetSuspendedWarehouseBalanceQty(productId, ExpiryTextToDbValue(expiryText))
        End If

        ' The shown balances then include the quantities this invoice's own rows hold. For
        ' example, a warehouse total of 24 with 6 reserved and a factor of 12 shows 30 / 12 =
        ' "2.5".
        If _selectedInvoiceStockApplied Then
            totalBaseBalance += GetReservedInvoiceBaseQty(productId)
            If expiryText = "" Then
                batchBaseBalance = totalBaseBalance
            Else
                batchBaseBalance += GetReservedInvoiceBaseQty(productId, expiryText)
            End If
        End If

        ' Rounding to four places and formatting with "0.##" shows at most two decimals, so 1.3333
        ' becomes "1.33" and 2 becomes "2".
        row.Cells(ItemBatchBalanceColumnName).Value = Math.Round(batchBaseBalance / unitFactor, 4).ToString("0.##")
        row.Cells(ItemTotalBalanceColumnName).Value = Math.Round(totalBaseBalance / unitFactor, 4).ToString("0.##")
    End Sub

    ''' <summary>
    ''' Rows for the same product share warehouse and reserved totals, so after a change every row
    ''' of that product is recalculated, not just the edited one.
    ''' </summary>
    Private Sub RefreshBalancesForProduct(ByVal productId As Integer)
        If dgwItems Is Nothing OrElse productId <= 0 Then Exit Sub
        For Each row As DataGridViewRow In dgwItems.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            If CInt(Val(row.Cells(ItemProductIdColumnName).Value)) <> productId Then Continue For
            RefreshItemRowBalances(row)
        Next
    End Sub

End Class
