' Lists suspended sales invoices (WorkflowState 3) in dgwInvoices and resolves the salesman shown
' for a single invoice. LoadSuspendedInvoices builds one SQL query whose columns and joins depend
' on which InvoiceInfo and fleet columns exist (TableHasColumn), adds only the filters that are
' set on the form's controls, refills the grid, and then refreshes the summary labels, the item
' grid and the delivery log. Changing a filter, ticking the auto-search box or a timer tick
' reloads through TriggerAutoSearch, which waits until the settings are loaded and the box is
' checked. The timer tick also puts back checked rows and the current row after the reload. The
' _loadingInvoices flag stops a load from starting while another is running. The two salesman
' lookups read InvoiceInfo.SalesmanID, where a negative value can stand for an Employee row, and
' fill a blank code or name from the delivery-employee table.
Imports System.Data.SqlClient

Partial Public Class frmSuspendedSalesInvoices
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    ''' <summary>
    ''' Returns the invoice's salesman id, code and name through ByRef outputs. An invoice id of
    ''' zero or less, a missing invoice row or any exception leaves the outputs as they are at that
    ''' point, because the Catch block is empty.
    ''' </summary>
    Private Sub LoadInvoiceDeliverySalesmanInfo(invoiceId As Integer,
                                                ByRef deliverySalesmanId As Integer,
                                                ByRef deliverySalesmanCode As String,
                                                ByRef deliverySalesmanName As String)
        ' The outputs are reset first, so the early exit and a failure give 0 and empty strings
        ' rather than the caller's old values.
        deliverySalesmanId = 0
        deliverySalesmanCode = ""
        deliverySalesmanName = ""
        If invoiceId <= 0 Then Exit Sub

        Try
            Using conn As New SqlConnection(cs)
                conn.Open()

                ' By default SalesmanID is read as a Salesman.SM_ID, with NULLs turned into 0 or
                ' an empty string.
                Dim salesmanIdExpression As String = "ISNULL(ii.SalesmanID,0) AS SalesmanID"
                Dim salesmanCodeExpression As String = "RTRIM(ISNULL(sm.Salesman_ID, N'')) AS SalesmanCode"
                Dim salesmanNameExpression As String = "RTRIM(ISNULL(sm.[Name], N'')) AS SalesmanName"
                Dim joinClause As String = " LEFT OUTER JOIN dbo.Salesman sm ON sm.SM_ID = ii.SalesmanID "
                ' When Employee has all three columns, the sign of SalesmanID picks the source.
                ' For example, -7 joins Employee 7 and 12 joins Salesman SM_ID 12. A value of 0
                ' matches neither join, so the code and name stay empty.
                If TableHasColumn("Employee", "EmployeeID") AndAlso
                   TableHasColumn("Employee", "EmployeeCode") AndAlso
                   TableHasColumn("Employee", "FullName") Then
                    salesmanCodeExpression = "CASE WHEN ISNULL(ii.SalesmanID,0) < 0 THEN RTRIM(ISNULL(emp.EmployeeCode, N'')) ELSE RTRIM(ISNULL(sm.Salesman_ID, N'')) END AS SalesmanCode"
                    salesmanNameExpression = "CASE WHEN ISNULL(ii.SalesmanID,0) < 0 THEN RTRIM(ISNULL(emp.FullName, N'')) ELSE RTRIM(ISNULL(sm.[Name], N'')) END AS SalesmanName"
                    ' The sign test sits inside each join condition, so a row matches at most one
                    ' of the two joins.
                    joinClause = " LEFT OUTER JOIN dbo.Employee emp ON ii.SalesmanID < 0 AND emp.EmployeeID = ABS(ii.SalesmanID) " &
                                 " LEFT OUTER JOIN dbo.Salesman sm ON ii.SalesmanID > 0 AND sm.SM_ID = ii.SalesmanID "
                End If

                Dim commandText As String =
                    "SELECT TOP 1 " & salesmanIdExpression & ", " & salesmanCodeExpression & ", " & salesmanNameExpression &
                    " FROM dbo.InvoiceInfo ii " & joinClause &
                    "WHERE ii.Inv_ID=@InvID"

                Using cmd As New SqlCommand(commandText, conn)
                    cmd.Parameters.AddWithValue("@InvID", invoiceId)
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        If rd.Read() Then
                            deliverySalesmanId = CInt(Val(rd("SalesmanID")))
                            deliverySalesmanCode = Convert.ToString(rd("SalesmanCode")).Trim()
                            deliverySalesmanName = Convert.ToString(rd("SalesmanName")).Trim()
                        End If
                    End Using
                End Using
            End Using

            ' Fallback for a nonzero id whose code or name is still blank, for example a negative
            ' id when the Employee columns are missing. Only the blank values are filled, and the
            ' loop stops at the first matching employee.
            If deliverySalesmanId <> 0 AndAlso
               (deliverySalesmanCode = "" OrElse deliverySalesmanName = "") Then
                Dim deliveryEmployees As DataTable = EmployeeHelper.GetDeliveryEmployeeSelectionTable(cs, False, False)
                For Each row As DataRow In deliveryEmployees.Rows
                    ' EmployeeID is negated before the compare, so employee 7 matches the stored
                    ' id -7.
                    If -CInt(Val(row("EmployeeID"))) <> deliverySalesmanId Then Continue For

                    If deliverySalesmanCode = "" Then
                        deliverySalesmanCode = Convert.ToString(row("EmployeeCode")).Trim()
                    End If

                    If deliverySalesmanName = "" Then
                        deliverySalesmanName = Convert.ToString(row("FullName")).Trim()
                    End If

                    Exit For
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ignored until the settings are loaded and while filters are loading, so a value set by code
    ''' at startup is neither saved nor searched. A failed save only shows a warning. The timer
    ''' still follows the box, and the search still runs.
    ''' </summary>
    Private Sub AutoSearchCheckedChanged(sender As Object, e As EventArgs) Handles chkAutoSearch.CheckedChanged
        If Not _autoSearchSettingsLoaded OrElse _isFilterLoading Then Exit Sub

        _autoSearchTimer.Enabled = chkAutoSearch.Checked
        Try
            AppRuntimeSettings.SetSuspendedInvoicesAutoSearchEnabled(chkAutoSearch.Checked)
        Catch ex As Exception
            MessageBox.Show("تعذر حفظ إعداد البحث التلقائي:" & vbCrLf & ex.Message, "الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
        TriggerAutoSearch()
    End Sub

    ''' <summary>
    ''' Skips the tick while the form can't be used, a load is running, an item edit is in progress
    ''' or a grid cell is being edited, because a reload clears every invoice row and would throw
    ''' the edit away.
    ''' </summary>
    Private Sub AutoSearchTimerTick(sender As Object, e As EventArgs) Handles _autoSearchTimer.Tick
        If IsDisposed OrElse Disposing OrElse Not Visible OrElse Not Enabled OrElse _loadingInvoices Then Exit Sub
        If _itemEditInProgress Then Exit Sub
        If dgwInvoices.IsCurrentCellInEditMode OrElse dgwItems.IsCurrentCellInEditMode Then Exit Sub

        ' Checked invoice ids and the current invoice id are captured before the reload, because
        ' LoadSuspendedInvoices adds every row unchecked.
        Dim selectedInvoiceIds As New HashSet(Of Integer)
        Dim currentInvoiceId As Integer = 0
        If dgwInvoices.CurrentRow IsNot Nothing Then
            currentInvoiceId = CInt(Val(dgwInvoices.CurrentRow.Cells("colInvID").Value))
        End If
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If row.IsNewRow Then Continue For
            If Convert.ToBoolean(row.Cells(InvoiceSelectedColumnName).Value) Then
                selectedInvoiceIds.Add(CInt(Val(row.Cells("colInvID").Value)))
            End If
        Next

        TriggerAutoSearch()

        ' Matches rows by invoice id after the reload. An invoice that is no longer listed is
        ' dropped, and if the current invoice is gone the current cell stays where the load put
        ' it.
        For Each row As DataGridViewRow In dgwInvoices.Rows
            If row.IsNewRow Then Continue For
            Dim invoiceId As Integer = CInt(Val(row.Cells("colInvID").Value))
            row.Cells(InvoiceSelectedColumnName).Value = selectedInvoiceIds.Contains(invoiceId)
            If invoiceId = currentInvoiceId Then
                dgwInvoices.CurrentCell = row.Cells("colInvoiceNo")
            End If
        Next
    End Sub

    ''' <summary>
    ''' All auto-search paths pass through this gate. The Search button and
    ''' RefreshSuspendedInvoicesList call LoadSuspendedInvoices directly and skip it.
    ''' </summary>
    Private Sub TriggerAutoSearch()
        If Not _autoSearchSettingsLoaded OrElse _isFilterLoading Then Exit Sub
        If Not chkAutoSearch.Checked Then Exit Sub
        LoadSuspendedInvoices()
    End Sub

    ''' <summary>
    ''' Any change to these filters reloads the list at once while auto-search is on.
    ''' </summary>
    Private Sub FilterValueChanged(sender As Object, e As EventArgs) _
        Handles cmbPaymentMethodFilter.SelectedIndexChanged,
                cmbWarehouseFilter.SelectedIndexChanged,
                dtpDateFrom.ValueChanged,
                dtpDateTo.ValueChanged
        TriggerAutoSearch()
    End Sub

    ''' <summary>
    ''' Runs on every keystroke, so each character typed reloads the list while auto-search is on.
    ''' </summary>
    Private Sub FilterTextChanged(sender As Object, e As EventArgs) _
        Handles txtInvoiceNoFilter.TextChanged, txtCustomerNameFilter.TextChanged
        TriggerAutoSearch()
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        LoadSuspendedInvoices()
    End Sub

    Private Sub btnReset_Click(sender As Object, e As EventArgs) Handles btnReset.Click
        ResetForm()
    End Sub

    ''' <summary>
    ''' Public entry point for other code that needs the list reloaded, for example after an invoice
    ''' changes.
    ''' </summary>
    Public Sub RefreshSuspendedInvoicesList()
        LoadSuspendedInvoices()
    End Sub

    ''' <summary>
    ''' Clears _loadingInvoices in Finally, so a failure does not block later loads. Any exception,
    ''' including the date-range check, is shown in a message box.
    ''' </summary>
    Private Sub LoadSuspendedInvoices()
        If _loadingInvoices Then Exit Sub
        _loadingInvoices = True
        Try
            ApplyConfiguredInvoicePeriod(False)
            Dim df As DateTime = dtpDateFrom.Value
            ' The upper bound is exclusive and set one second after the picker. For example, To =
            ' 23:59:59 gives < 00:00:00 the next day, which includes times within that last
            ' second. From 10:00:00 with To 09:59:59 gives df = dt and is rejected, while equal
            ' From and To is allowed.
            Dim dt As DateTime = dtpDateTo.Value.AddSeconds(1)
            If useInvoiceDateFilter AndAlso df >= dt Then Throw New ArgumentException("تاريخ البداية يجب أن يكون قبل تاريخ النهاية.")


            Dim selectedWarehouseId = GetSelectedWarehouseIdFilter()
            Dim selectedPaymentMethodCode = GetSelectedPaymentMethodCodeFilter()
            Dim selectedDeliveryOption = GetSelectedDeliveryEmployeeFilterOption()
            ' The delivery filter can match two ids. LinkId is compared as stored, and EmployeeId
            ' is negated to match the negative-SalesmanID form, so EmployeeId 7 becomes -7. When
            ' both are set, the query ORs them.
            Dim linkedDeliveryEmployeeId As Integer? = Nothing
            Dim legacyDeliveryEmployeeId As Integer? = Nothing
            Dim useDeliveryInvoiceState = UseDeliverySuspendedFlag()
            If selectedDeliveryOption IsNot Nothing Then
                If selectedDeliveryOption.LinkId.HasValue AndAlso selectedDeliveryOption.LinkId.Value > 0 Then
                    linkedDeliveryEmployeeId = selectedDeliveryOption.LinkId.Value
                End If
                If selectedDeliveryOption.EmployeeId.HasValue AndAlso selectedDeliveryOption.EmployeeId.Value > 0 Then
                    legacyDeliveryEmployeeId = -(selectedDeliveryOption.EmployeeId.Value)
                End If
            End If
            ' Columns that may not exist get fallbacks: a correlated COUNT of Invoice_Product
            ' rows, store id 0 and an empty store name.
            Dim itemsCountExpression As String =
                If(TableHasColumn("InvoiceInfo", "ItemsCount"),
                   "ISNULL(InvoiceInfo.ItemsCount,0)",
                   "ISNULL((SELECT COUNT(1) FROM dbo.Invoice_Product WHERE Invoice_Product.InvoiceID = InvoiceInfo.Inv_ID),0)")

            Dim storeIdExpression As String =
                If(TableHasColumn("InvoiceInfo", "StoreID"),
                   "ISNULL(InvoiceInfo.StoreID,0)",
                   "0")

            Dim storeNameExpression As String =
                If(TableHasColumn("InvoiceInfo", "StoreName"),
                   "RTRIM(ISNULL(InvoiceInfo.StoreName,''))",
                   "''")
            Dim paymentMethodExpression As String = GetInvoicePaymentMethodSqlExpression("InvoiceInfo")
            Dim salesmanNameExpression As String = GetInvoiceSalesmanNameSqlExpression()
            Dim salesmanJoinClause As String = GetInvoiceSalesmanJoinClause("InvoiceInfo")
            ' CreatedAt falls back to InvoiceDate when the column is missing or NULL. The same
            ' expression is used for display, the date filter and the sort, so all three agree.
            Dim createdAtExpression As String = "CAST(InvoiceInfo.InvoiceDate AS DATETIME)"
            If TableHasColumn("InvoiceInfo", "CreatedAt") Then
                createdAtExpression = "ISNULL(InvoiceInfo.CreatedAt, CAST(InvoiceInfo.InvoiceDate AS DATETIME))"
            End If

            ' PromoteAssignedOrdersQuietly runs before the query, so any rows it changes are read
            ' in this load. Without the fleet schema, FleetStatus is NULL, FleetNote is empty, the
            ' tracking join is left out and the status filter is skipped.
            Dim fleetSchemaReady = Me.FleetSchemaReady()
            If fleetSchemaReady Then PromoteAssignedOrdersQuietly()
            Dim selectedDeliveryStatus = GetSelectedDeliveryStatusFilter()
            Dim fleetStatusExpression As String =
                If(fleetSchemaReady,
                   GetFleetStatusSqlExpression(paymentMethodExpression),
                   "CAST(NULL AS NVARCHAR(40))")
            ' An invoice passes this condition when its InvoiceStatus (NULL counts as 1) is not 0,
            ' or when there is stock evidence: StockPosted = 1 if the column exists, or a
            ' StockMovement row of type 1 that references it. The EXISTS clause is always added,
            ' so the OR list is never empty.
            Dim stockPostedClauses As New List(Of String)
            If TableHasColumn("InvoiceInfo", StockPostedColumnName) Then
                stockPostedClauses.Add("ISNULL(InvoiceInfo.StockPosted,0)=1")
            End If
            stockPostedClauses.Add(
                "EXISTS (SELECT 1 FROM dbo.StockMovement smApplied " &
                "WHERE smApplied.ReferenceID = InvoiceInfo.Inv_ID " &
                "AND smApplied.MovementType = 1)")
            Dim stockPostedCondition As String =
                "AND (ISNULL(InvoiceInfo.InvoiceStatus,1)<>0 OR " & String.Join(" OR ", stockPostedClauses) & ") "
            ' Both modes need WorkflowState 3. The delivery mode keeps every status except
            ' deleted, and the other mode keeps only drafts.
            Dim query As String =
                "SELECT " & fleetStatusExpression & " AS FleetStatus, " &
                If(fleetSchemaReady, "RTRIM(ISNULL(ft.LastNote,N''))", "N''") & " AS FleetNote, " &
                "InvoiceInfo.Inv_ID, " &
                "RTRIM(ISNULL(InvoiceInfo.InvoiceNo,'')) AS InvoiceNo, " &
                createdAtExpression & " AS CreatedAt, " &
                "ISNULL(Customer.ID,0) AS CustomerDbId, " &
                "RTRIM(ISNULL(Customer.CustomerID,'')) AS CustomerCode, " &
                "RTRIM(ISNULL(Customer.Name,'')) AS CustomerName, " &
                "RTRIM(ISNULL(Customer.Address,N'')) AS CustomerAddress, " &
                salesmanNameExpression & " AS SalesmanName, " &
                itemsCountExpression & " AS ItemsCount, " &
                "ISNULL(InvoiceInfo.GrandTotal,0) AS GrandTotal, " &
                "ISNULL(InvoiceInfo.TotalPaid,0) AS TotalPaid, " &
                "ISNULL(InvoiceInfo.Balance,0) AS Balance, " &
                "RTRIM(ISNULL(InvoiceInfo.Remarks,'')) AS Remarks, " &
                paymentMethodExpression & " AS PaymentMethodCode, " &
                storeNameExpression & " AS StoreName, " &
                storeIdExpression & " AS StoreID " &
                "FROM dbo.InvoiceInfo " &
                "LEFT OUTER JOIN dbo.Customer ON Customer.ID = InvoiceInfo.CustomerID " &
                salesmanJoinClause &
                If(fleetSchemaReady, "LEFT OUTER JOIN dbo.DeliveryFleetTracking ft ON ft.InvoiceID = InvoiceInfo.Inv_ID ", "") &
                "WHERE " &
                If(useDeliveryInvoiceState,
                   "InvoiceInfo.WorkflowState=3 AND ISNULL(InvoiceInfo.InvoiceStatus,1)<>@DeletedStatus",
                   "InvoiceInfo.WorkflowState=3 AND ISNULL(InvoiceInfo.InvoiceStatus,1)=@DraftStatus") & " " &
                stockPostedCondition &
                If(useInvoiceDateFilter, "AND " & createdAtExpression & " >= @DateFrom AND " & createdAtExpression & " < @DateTo", "")
            ' Each optional filter is added here and its parameter is added below under the same
            ' condition. The two must stay paired, because a placeholder without a parameter makes
            ' the command fail.
            If txtInvoiceNoFilter.Text.Trim <> "" Then
                query += " AND RTRIM(ISNULL(InvoiceInfo.InvoiceNo,'')) LIKE @InvoiceNo"
            End If
            If txtCustomerNameFilter.Text.Trim <> "" Then
                query += " AND RTRIM(ISNULL(Customer.Name,'')) LIKE @CustomerName"
            End If
            If selectedPaymentMethodCode.HasValue Then
                query += " AND " & paymentMethodExpression & "=@PaymentMethodCode"
            End If
            ' "(1=0" lets each OR term be appended on its own. Without a SalesmanID column the
            ' delivery filter is dropped and all invoices are listed.
            If (linkedDeliveryEmployeeId.HasValue OrElse legacyDeliveryEmployeeId.HasValue) AndAlso TableHasColumn("InvoiceInfo", "SalesmanID") Then
                query += " AND (1=0"
                If linkedDeliveryEmployeeId.HasValue Then
                    query += " OR ISNULL(InvoiceInfo.SalesmanID,0)=@DeliveryEmployeeLinkId"
                End If
                If legacyDeliveryEmployeeId.HasValue Then
                    query += " OR ISNULL(InvoiceInfo.SalesmanID,0)=@DeliveryEmployeeLegacyId"
                End If
                query += ")"
            End If
            If selectedWarehouseId.HasValue AndAlso TableHasColumn("InvoiceInfo", "StoreID") Then
                query += " AND ISNULL(InvoiceInfo.StoreID,0)=@StoreID"
            End If
            If fleetSchemaReady AndAlso Not String.IsNullOrEmpty(selectedDeliveryStatus) Then
                query += " AND " & fleetStatusExpression & "=@FleetStatus"
            End If
            ' Newest first. Inv_ID DESC orders rows that share the same timestamp.
            query += " ORDER BY " & createdAtExpression & " DESC, InvoiceInfo.Inv_ID DESC"

            ' Rows are cleared before the query, so a failed load leaves the grid empty. The
            ' select-all caption is reset because no row is checked yet.
            dgwInvoices.Rows.Clear()
            If btnSelectAll IsNot Nothing Then btnSelectAll.Text = "تحديد الكل"
            Using conn As New SqlConnection(cs)
                conn.Open()
                Using cmd As New SqlCommand(query, conn)
                    If useDeliveryInvoiceState Then
                        cmd.Parameters.AddWithValue("@DeletedStatus", InvoiceStatusDeleted)
                    Else
                        cmd.Parameters.AddWithValue("@DraftStatus", InvoiceStatusDraft)
                    End If
                    ' The date parameters are always added, even when the date filter is off. SQL
                    ' Server accepts declared parameters that the text does not reference.
                    cmd.Parameters.AddWithValue("@DateFrom", df)
                    cmd.Parameters.AddWithValue("@DateTo", dt)
                    If txtInvoiceNoFilter.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@InvoiceNo", "%" & txtInvoiceNoFilter.Text.Trim & "%")
                    End If
                    If txtCustomerNameFilter.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@CustomerName", "%" & txtCustomerNameFilter.Text.Trim & "%")
                    End If
                    If selectedPaymentMethodCode.HasValue Then
                        cmd.Parameters.AddWithValue("@PaymentMethodCode", selectedPaymentMethodCode.Value)
                    End If
                    If linkedDeliveryEmployeeId.HasValue AndAlso TableHasColumn("InvoiceInfo", "SalesmanID") Then
                        cmd.Parameters.AddWithValue("@DeliveryEmployeeLinkId", linkedDeliveryEmployeeId.Value)
                    End If
                    If legacyDeliveryEmployeeId.HasValue AndAlso TableHasColumn("InvoiceInfo", "SalesmanID") Then
                        cmd.Parameters.AddWithValue("@DeliveryEmployeeLegacyId", legacyDeliveryEmployeeId.Value)
                    End If
                    If selectedWarehouseId.HasValue AndAlso TableHasColumn("InvoiceInfo", "StoreID") Then
                        cmd.Parameters.AddWithValue("@StoreID", selectedWarehouseId.Value)
                    End If
                    If fleetSchemaReady AndAlso Not String.IsNullOrEmpty(selectedDeliveryStatus) Then
                        cmd.Parameters.AddWithValue("@FleetStatus", selectedDeliveryStatus)
                    End If

                    Using rd As SqlDataReader = cmd.ExecuteReader
                        While rd.Read
                            ' Values follow the grid's column order, starting with an unchecked
                            ' selection cell. Amounts are stored as "0.00" text, so
                            ' UpdateInvoiceSummary parses them back with Val.
                            Dim rowIndex As Integer = dgwInvoices.Rows.Add(
                             False,
                             rd("Inv_ID"),
                             rd("InvoiceNo"),
                             Convert.ToDateTime(rd("CreatedAt")).ToString("dd/MM/yyyy HH:mm:ss"),
                             rd("CustomerDbId"),
                             rd("CustomerCode"),
                             rd("CustomerName"),
                             rd("CustomerAddress"),
                             rd("SalesmanName"),
                             rd("ItemsCount"),
                             GetPaymentMethodText(CInt(Val(rd("PaymentMethodCode")))),
                             Format(CDec(Val(rd("GrandTotal"))), "0.00"),
                             Format(CDec(Val(rd("TotalPaid"))), "0.00"),
                             Format(CDec(Val(rd("Balance"))), "0.00"),
                             rd("StoreName"),
                             rd("Remarks"))
                            ' A NULL fleet status becomes an empty string before the cell is
                            ' styled.
                            ApplyDeliveryStatusCell(
                            dgwInvoices.Rows(rowIndex),
                            If(IsDBNull(rd("FleetStatus")), "", Convert.ToString(rd("FleetStatus"))),
                            Convert.ToString(rd("FleetNote")))
                        End While
                    End Using
                End Using
            End Using

            ' After the fill, the first row is selected when no row is current, so the item grid
            ' and delivery log load for a real invoice.
            UpdateInvoiceSummary()
            If dgwInvoices.Rows.Count > 0 Then
                If dgwInvoices.CurrentRow Is Nothing Then
                    dgwInvoices.CurrentCell = dgwInvoices.Rows(0).Cells("colInvoiceNo")
                End If
                dgwInvoices.Rows(0).Selected = True
            End If
            LoadSelectedInvoiceItems()
            LoadSelectedInvoiceDeliveryLog(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            _loadingInvoices = False
        End Try
    End Sub


    ''' <summary>
    ''' Totals the grand total and balance over every listed row, checked or not, and writes the
    ''' count and both sums with two decimals.
    ''' </summary>
    Private Sub UpdateInvoiceSummary()
        Dim invoiceCount As Integer = 0
        Dim totalCount As Decimal = 0D
        Dim balanceCount As Decimal = 0D

        For Each row As DataGridViewRow In dgwInvoices.Rows
            If row.IsNewRow Then Continue For
            invoiceCount += 1
            totalCount += GetInvoiceGridDecimalValue(row, 9, "colGrandTotal", "GrandTotal")
            balanceCount += GetInvoiceGridDecimalValue(row, 11, "colBalance", "Balance")

        Next

        lblInvoiceCountValue.Text = invoiceCount.ToString()
        lblInvoiceTotalValue.Text = totalCount.ToString("0.00")
        lblBalanceTotalValue.Text = balanceCount.ToString("0.00")
    End Sub

    ''' <summary>
    ''' The first candidate column that exists wins, then the fallback index, then 0. For example, a
    ''' row whose colGrandTotal holds "1250.50" gives 1250.5. If neither name exists, cell 9 is
    ''' read.
    ''' </summary>
    Private Function GetInvoiceGridDecimalValue(row As DataGridViewRow,
                                                fallbackColumnIndex As Integer,
                                                ParamArray candidateNames() As String) As Decimal
        If row Is Nothing Then Return 0D

        For Each rawCandidate As String In candidateNames
            If String.IsNullOrWhiteSpace(rawCandidate) Then Continue For
            If Not dgwInvoices.Columns.Contains(rawCandidate) Then Continue For

            Return CDec(Val(row.Cells(rawCandidate).Value))
        Next

        If fallbackColumnIndex >= 0 AndAlso fallbackColumnIndex < row.Cells.Count Then
            Return CDec(Val(row.Cells(fallbackColumnIndex).Value))

        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Uses the first selected row if there is one, then the current row, then the row of the
    ''' current cell. Returns 0 when none exists.
    ''' </summary>
    Private Function GetSelectedInvoiceId() As Integer
        If dgwInvoices.SelectedRows.Count = 0 Then
            If dgwInvoices.CurrentRow IsNot Nothing Then
                Return GetInvoiceIdFromGridRow(dgwInvoices.CurrentRow)
            End If
            If dgwInvoices.CurrentCell IsNot Nothing Then
                Return GetInvoiceIdFromGridRow(dgwInvoices.Rows(dgwInvoices.CurrentCell.RowIndex))
            End If
            Return 0
        End If
        Return GetInvoiceIdFromGridRow(dgwInvoices.SelectedRows(0))
    End Function

    ''' <summary>
    ''' Reads colInvID when that column exists, otherwise cell 0. A null row gives 0, and so does
    ''' text that does not start with a number, because of Val.
    ''' </summary>
    Private Function GetInvoiceIdFromGridRow(row As DataGridViewRow) As Integer
        If row Is Nothing Then Return 0
        If dgwInvoices IsNot Nothing AndAlso dgwInvoices.Columns.Contains("colInvID") Then
            Return CInt(Val(row.Cells("colInvID").Value))
        End If

        If row.Cells.Count > 0 Then
            Return CInt(Val(row.Cells(0).Value))
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Headers give RowIndex -1 and empty grid space gives no row, so both return Nothing.
    ''' </summary>
    Private Function GetInvoiceGridRowAtPoint(location As Point) As DataGridViewRow
        If dgwInvoices Is Nothing Then Return Nothing
        Dim hitTestInfo = dgwInvoices.HitTest(location.X, location.Y)
        If hitTestInfo Is Nothing OrElse hitTestInfo.RowIndex < 0 OrElse hitTestInfo.RowIndex >= dgwInvoices.Rows.Count Then
            Return Nothing
        End If
        Return dgwInvoices.Rows(hitTestInfo.RowIndex)
    End Function

    ''' <summary>
    ''' Clearing the selection first leaves only this row selected, and moving the current cell
    ''' keeps CurrentRow in step. GetSelectedInvoiceId then returns this row for a context-menu
    ''' action.
    ''' </summary>
    Private Sub SelectInvoiceGridRow(row As DataGridViewRow)
        If row Is Nothing OrElse row.IsNewRow Then Exit Sub
        dgwInvoices.ClearSelection()
        row.Selected = True
        If row.Cells.Count > 0 Then
            Dim currentCell = row.Cells(0)
            If currentCell IsNot Nothing Then dgwInvoices.CurrentCell = currentCell
        End If
    End Sub

    ''' <summary>
    ''' Right-clicking a cell selects its row. Header clicks (RowIndex &lt; 0) are ignored.
    ''' </summary>
    Private Sub dgwInvoices_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgwInvoices.CellMouseDown
        If e.RowIndex < 0 OrElse e.Button <> MouseButtons.Right Then Exit Sub
        Dim row = dgwInvoices.Rows(e.RowIndex)
        SelectInvoiceGridRow(row)
    End Sub

    ''' <summary>
    ''' Hit-tests the point for right-clicks that CellMouseDown may not cover. If both fire for one
    ''' click, selecting the same row twice gives the same result.
    ''' </summary>
    Private Sub dgwInvoices_MouseDown(sender As Object, e As MouseEventArgs) Handles dgwInvoices.MouseDown
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim row = GetInvoiceGridRowAtPoint(e.Location)
        If row Is Nothing Then Exit Sub
        SelectInvoiceGridRow(row)
    End Sub


    ''' <summary>
    ''' Returns False for an id of zero or less, a missing SalesmanID column, no invoice row or a
    ''' query failure. Returns True otherwise, even when the code or name stays blank. It uses the
    ''' same SQL helpers as the list query, so its values match the grid's SalesmanName column.
    ''' </summary>
    Private Function LoadInvoiceSalesmanInfo(invoiceId As Integer,
                                             ByRef salesmanId As Integer,
                                             ByRef salesmanCode As String,
                                             ByRef salesmanName As String) As Boolean
        salesmanId = 0
        salesmanCode = ""
        salesmanName = ""

        If invoiceId <= 0 OrElse Not TableHasColumn("InvoiceInfo", "SalesmanID") Then Return False

        Try
            Using conn As New SqlConnection(cs)
                conn.Open()
                Dim salesmanIdExpression As String = GetInvoiceSalesmanIdSqlExpression()
                Dim salesmanCodeExpression As String = GetInvoiceSalesmanCodeSqlExpression()
                Dim salesmanNameExpression As String = GetInvoiceSalesmanNameSqlExpression()
                Dim joinClause As String = GetInvoiceSalesmanJoinClause("ii")
                ' The reader takes columns by position, so the SELECT must keep the order id,
                ' code, name.
                Using cmd As New SqlCommand("SELECT TOP 1 " & salesmanIdExpression & ", " & salesmanCodeExpression & ", " & salesmanNameExpression & " FROM dbo.InvoiceInfo ii " & joinClause & "WHERE ii.Inv_ID=@InvID", conn)

                    cmd.Parameters.AddWithValue("@InvID", invoiceId)
                    Using rd As SqlDataReader = cmd.ExecuteReader
                        ' Returning inside the Using blocks still disposes the reader, the command
                        ' and the connection.
                        If Not rd.Read Then Return False

                        salesmanId = CInt(Val(rd(0)))
                        salesmanCode = Convert.ToString(rd(1)).Trim
                        salesmanName = Convert.ToString(rd(2)).Trim
                    End Using
                End Using
            End Using
        Catch
            Return False
        End Try

        ' Unlike LoadInvoiceDeliverySalesmanInfo, this fallback loads the table with its third
        ' argument True and compares LegacySalesmanLinkID to the id without negating it. A failure
        ' here is ignored, and the method still returns True.
        If salesmanId <> 0 AndAlso (salesmanCode = "" OrElse salesmanName = "") Then
            Try

                For Each row As DataRow In EmployeeHelper.GetDeliveryEmployeeSelectionTable(cs, False, True).Rows



                    If CInt(Val(row("LegacySalesmanLinkID"))) <> salesmanId Then Continue For

                    If salesmanCode = "" Then salesmanCode = Convert.ToString(row("EmployeeCode")).Trim
                    If salesmanName = "" Then salesmanName = Convert.ToString(row("FullName")).Trim


                    Exit For
                Next
            Catch
            End Try
        End If

        Return True
    End Function


End Class
