' Lists purchase invoices from dbo.Stock joined to their supplier, filtered by date range, invoice
' number, supplier name and an eligible-only switch, and loads the chosen invoice's header and
' item lines into the detail area. LoadInvoices fills dgvInvoices and selects its first row, and
' that selection, or a later one through dgvInvoices_SelectionChanged, leads to
' LoadSelectedInvoice, which reads the header with GetInvoiceInfo and the lines with
' LoadInvoiceItems. Eligibility is decided twice, as SQL in the list query and in
' BuildEligibilityMessage for the detail, with the same checks in the same order. Optional columns
' are probed through DatabaseHasColumn and replaced by literals when absent, and _isLoading stops
' selection handling while controls are being filled.
Imports System.Data.SqlClient

Partial Public Class frmPurchaseInvoiceAdjustment
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A blank or Nothing value makes LoadCurrentUserDisplay show its placeholder text instead of a
    ''' user name.
    ''' </summary>
    Public Property CurrentUserId As String = ""
    Public Property CurrentUserType As String = ""

    ''' <summary>
    ''' While True, dgvInvoices_SelectionChanged returns at once, so grid and control changes made
    ''' by this code do not start another invoice load.
    ''' </summary>
    Private _isLoading As Boolean = False
    ''' <summary>
    ''' Zero means no invoice is loaded. It is set only in LoadSelectedInvoice after GetInvoiceInfo
    ''' finds a row, and ClearInvoiceDetails resets it.
    ''' </summary>
    Private _currentPurchaseId As Integer = 0

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Puts every filter back to its default (today for both dates, eligible-only checked) and
    ''' empties the detail area. It then either queries the invoice list or leaves the list empty.
    ''' </summary>
    Public Sub ResetForm(Optional loadData As Boolean = True)
        ' Raised before the controls change, so any selection events they cause are ignored.
        _isLoading = True
        Try
            txtInvoiceNoFilter.Text = ""
            txtSupplierFilter.Text = ""
            dtpDateFrom.Value = Date.Today
            dtpDateTo.Value = Date.Today
            chkEligibleOnly.Checked = True
            txtAdjustmentNotes.Text = ""

            ClearInvoiceDetails()
            LoadCurrentUserDisplay()
        Finally
            _isLoading = False
        End Try

        ' The list load runs after the flag is cleared, so selecting its first row is handled
        ' normally.
        If loadData Then
            LoadInvoices()
        Else
            dgvInvoices.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Runs when the form first opens.
    ''' </summary>
    Private Sub frmPurchaseInvoiceAdjustment_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The schema step runs before anything else touches the database.
        EnsurePurchaseInvoiceAdjustmentSchema()
        ' Passing False leaves the invoice list empty until the user asks for a load.
        ResetForm(False)
    End Sub

    Private Sub LoadCurrentUserDisplay()
        ' If() turns a Nothing id into an empty string before Trim, so Trim is never called on
        ' Nothing.
        Dim currentUserId1 = If(CurrentUserId, "").Trim()
        If currentUserId1 = "" Then
            lblCurrentUserValue.Text = "غير محدد"
            Return
        End If

        Dim displayName As String = GetUserDisplayName(currentUserId1, Nothing, Nothing)
        ' An empty name falls back to the bare id. Otherwise the id is appended in parentheses, so
        ' name "Ali" with id "7" shows as "Ali (7)".
        If displayName = "" Then displayName = currentUserId1 Else displayName &= " (" & currentUserId1 & ")"
        lblCurrentUserValue.Text = displayName
    End Sub

    ''' <summary>
    ''' Resets the loaded-invoice state and every detail label to "-", empties the item grid and
    ''' disables saving, so nothing from a previous invoice can be saved against no selection.
    ''' </summary>
    Private Sub ClearInvoiceDetails()
        _currentPurchaseId = 0
        _currentInvoiceInfo = Nothing
        lblInvoiceNoValue.Text = "-"
        lblInvoiceDateValue.Text = "-"
        lblSupplierValue.Text = "-"
        lblInvoiceStatusValue.Text = "-"
        lblLastModifiedByValue.Text = "-"
        lblLastModifiedAtValue.Text = "-"
        dgvItems.Rows.Clear()
        UpdateSummaryPanel(Nothing)
        btnSaveAdjustments.Enabled = False
    End Sub

    ''' <summary>
    ''' Builds the list query from the filter controls, fills dgvInvoices with one row per invoice,
    ''' then loads the first invoice or clears the details when nothing matched.
    ''' </summary>
    Private Sub LoadInvoices()
        Try
            ' Runs before the invoice query, so any status changes it makes are already visible to
            ' that query.
            Call PurchaseReturnStatusHelper.RefreshPurchaseReturnStatuses(cs, Nothing)

            Using cn As New SqlConnection(cs)
                cn.Open()
                ' When a column is missing, its expression becomes the literal 0. An invoice then
                ' counts as not suspended and without returns, and the same SQL works on both
                ' schemas.
                Dim hasSuspendedColumn As Boolean = DatabaseHasColumn("Stock", "IsSuspended", cn)
                Dim hasReturnStatusColumn As Boolean = DatabaseHasColumn("Stock", "PurchaseReturnStatus", cn)
                Dim suspendedExpression As String = If(hasSuspendedColumn, "ISNULL(s.IsSuspended,0)", "0")
                Dim returnsExpression As String = If(hasReturnStatusColumn, "ISNULL(s.PurchaseReturnStatus,0)", "0")

                ' Accepts two spellings of the purchase type and ignores surrounding spaces in the
                ' stored value.
                Dim creditExpression As String = "LTRIM(RTRIM(ISNULL(s.PurchaseType,N''))) IN (N'اجل', N'أجل')"
                ' An invoice qualifies only when it has the accepted type, no payment recorded, an
                ' amount still due, and is neither deleted, suspended nor returned. These are the
                ' same tests BuildEligibilityMessage applies.
                Dim eligibleExpression As String = "(" & creditExpression & " AND ISNULL(s.TotalPayment,0)<=0 AND ISNULL(s.PaymentDue,0)>0 AND ISNULL(s.IsDeleted,0)=0 AND " & suspendedExpression & "=0 AND " & returnsExpression & "=0)"

                Dim eligibilityOrderExpression As String
                ' The WHEN branches are tested top to bottom, so the first failing rule names the
                ' reason. Their order and texts must stay the same as in BuildEligibilityMessage,
                ' or the list and the detail label will disagree.
                eligibilityOrderExpression =
                    "CASE " &
                    "WHEN ISNULL(s.IsDeleted,0)=1 THEN N'الفاتورة محذوفة' " &
                    "WHEN " & suspendedExpression & "=1 THEN N'الفاتورة معلقة' " &
                    "WHEN NOT " & creditExpression & " THEN N'الفاتورة نقدية' " &
                    "WHEN ISNULL(s.TotalPayment,0)>0 THEN N'تم تسجيل دفعة على الفاتورة' " &
                    "WHEN " & returnsExpression & "<>0 THEN N'تم عليها مرتجع' " &
                    "WHEN ISNULL(s.PaymentDue,0)<=0 THEN N'الفاتورة مسددة أو مقفلة' " &
                    "ELSE N'قابلة للتعديل' END"

                Dim returnStatusExpression As String
                ' Maps return status 2 and 1 to two distinct labels. Any other value, including
                ' the literal 0 used when the column is missing, gets the third label.
                returnStatusExpression =
                    "CASE " & returnsExpression & " WHEN " & (2).ToString() & " THEN N'مرتجع كلي' " &
                    "WHEN " & (1).ToString() & " THEN N'مرتجع جزئي' " &
                    "ELSE N'بدون مرتجع' END"

                ' The base WHERE always excludes deleted invoices, whether or not the
                ' eligible-only box is checked.
                Dim headerSql As String = "SELECT s.ST_ID, RTRIM(ISNULL(s.InvoiceNo,N'')) AS InvoiceNo, s.[Date], RTRIM(ISNULL(su.[Name],N'')) AS SupplierName, " &
                                          "ISNULL(s.GrandTotal,0) AS GrandTotal, ISNULL(s.PaymentDue,0) AS PaymentDue, " &
                                          returnStatusExpression & " AS ReturnStatusText, " & eligibilityOrderExpression & " AS EligibilityText " &
                                          "FROM dbo.Stock s LEFT OUTER JOIN dbo.Supplier su ON su.ID=s.SupplierID " &
                                          "WHERE ISNULL(s.IsDeleted,0)=0"

                If chkEligibleOnly.Checked Then
                    headerSql &= " AND " & eligibleExpression
                End If

                ' The upper bound is the day after the To date, exclusive. With To set to day D, a
                ' row stamped 17:30 on D is still included.
                headerSql &= " AND s.[Date] >= @DateFrom AND s.[Date] < @DateToExclusive"

                ' Each optional clause is added under the same test that later adds its parameter.
                ' The two tests must stay identical, or the command references a parameter it
                ' never declared, or declares one it never uses.
                If txtInvoiceNoFilter.Text.Trim() <> "" Then
                    headerSql &= " AND RTRIM(ISNULL(s.InvoiceNo,N'')) LIKE @InvoiceNo"
                End If
                If txtSupplierFilter.Text.Trim() <> "" Then
                    headerSql &= " AND RTRIM(ISNULL(su.[Name],N'')) LIKE @SupplierName"
                End If

                headerSql &= " ORDER BY s.[Date] DESC, s.ST_ID DESC"

                Using cmdHeader As New SqlCommand(headerSql, cn)
                    cmdHeader.Parameters.AddWithValue("@DateFrom", dtpDateFrom.Value.Date)
                    ' The time part of the pickers is dropped before the day is added, so the
                    ' range always covers whole days.
                    cmdHeader.Parameters.AddWithValue("@DateToExclusive", dtpDateTo.Value.Date.AddDays(1))
                    If txtInvoiceNoFilter.Text.Trim() <> "" Then
                        ' Wrapping the trimmed text in % makes this a contains match. The value
                        ' goes in as a parameter, not as SQL text.
                        cmdHeader.Parameters.AddWithValue("@InvoiceNo", "%" & txtInvoiceNoFilter.Text.Trim() & "%")
                    End If
                    If txtSupplierFilter.Text.Trim() <> "" Then
                        cmdHeader.Parameters.AddWithValue("@SupplierName", "%" & txtSupplierFilter.Text.Trim() & "%")
                    End If

                    Using rdrHeader As SqlDataReader = cmdHeader.ExecuteReader()
                        ' The list is cleared only once the reader has opened, so a failing query
                        ' leaves the previous rows in place.
                        dgvInvoices.Rows.Clear()
                        Do While rdrHeader.Read()
                            ' Values are passed in grid column order, so changing the SELECT or
                            ' the grid columns means changing this list to match.
                            dgvInvoices.Rows.Add(
                                CInt(Val(rdrHeader("ST_ID").ToString())),
                                rdrHeader("InvoiceNo").ToString(),
                                CDate(rdrHeader("Date")),
                                rdrHeader("SupplierName").ToString(),
                                CDec(rdrHeader("GrandTotal")),
                                CDec(rdrHeader("PaymentDue")),
                                rdrHeader("ReturnStatusText").ToString(),
                                rdrHeader("EligibilityText").ToString()
                            )
                        Loop
                    End Using
                End Using
            End Using

            ' The first row is both selected and loaded explicitly, so the detail area always
            ' shows the newest matching invoice after a search.
            If dgvInvoices.Rows.Count > 0 Then
                dgvInvoices.ClearSelection()
                dgvInvoices.Rows(0).Selected = True
                LoadSelectedInvoice()
            Else
                ClearInvoiceDetails()
            End If
        Catch ex As Exception
            ' Any error, whether from the status refresh, the probe or the query, is only shown to
            ' the user. The list may then hold the rows read before the failure.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether a dbo table has a column, remembering each answer in _columnExistsCache
    ''' under an upper-cased "TABLE.COLUMN" key. Later probes of the same pair, in any letter case,
    ''' are answered without a query.
    ''' </summary>
    Private Function DatabaseHasColumn(tableName As String, columnName As String, Optional cn As SqlConnection = Nothing, Optional tr As SqlTransaction = Nothing) As Boolean
        Dim cacheKey = tableName.Trim().ToUpperInvariant() & "." & columnName.Trim().ToUpperInvariant()
        If _columnExistsCache.ContainsKey(cacheKey) Then Return _columnExistsCache(cacheKey)

        Dim shouldCloseConnection = False
        Dim exists = False

        Try
            ' The caller's connection is used when given. Otherwise a private one is opened here
            ' and closed in Finally.
            If cn Is Nothing Then
                cn = New SqlConnection(cs)
                cn.Open()
                shouldCloseConnection = True
            End If

            ' COL_LENGTH yields NULL when the table or column does not exist, so the query returns
            ' 1 only for an existing column.
            Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@TableName, @ColumnName) IS NULL THEN 0 ELSE 1 END", cn)
                ' A command on a connection with an open transaction must be enlisted in it, or
                ' SqlClient refuses to run it.
                If tr IsNot Nothing Then cmd.Transaction = tr
                cmd.Parameters.AddWithValue("@TableName", "dbo." & tableName)
                cmd.Parameters.AddWithValue("@ColumnName", columnName)
                exists = CInt(Val(cmd.ExecuteScalar().ToString())) = 1
            End Using
        Catch
            ' A failed probe counts as missing, and that answer is cached like any other.
            exists = False
        Finally
            If shouldCloseConnection AndAlso cn IsNot Nothing Then cn.Close()
        End Try

        _columnExistsCache(cacheKey) = exists
        Return exists
    End Function

    ''' <summary>
    ''' Returns 0 when there is no current row, when it is the grid's new-row placeholder, or when
    ''' the id cell is empty. Callers treat 0 as no selection.
    ''' </summary>
    Private Function GetCurrentInvoiceSelectionId() As Integer
        If dgvInvoices.CurrentRow Is Nothing OrElse dgvInvoices.CurrentRow.IsNewRow Then Return 0
        Return CInt(Val((If(dgvInvoices.CurrentRow.Cells("colInvoiceId").Value, 0)).ToString()))
    End Function

    Private Sub dgvInvoices_SelectionChanged(sender As Object, e As EventArgs) Handles dgvInvoices.SelectionChanged
        ' Closing the window clears the grids, which raises this once more.
        If _isLoading OrElse Disposing OrElse IsDisposed Then Return
        LoadSelectedInvoice()
    End Sub

    ''' <summary>
    ''' Loads the current invoice's header, items, last-adjustment info and summary, then sets
    ''' whether the items can be edited and saved. A missing id or a missing invoice clears the
    ''' details instead.
    ''' </summary>
    Private Sub LoadSelectedInvoice()
        Dim purchaseId = GetCurrentInvoiceSelectionId()
        If purchaseId <= 0 Then
            ClearInvoiceDetails()
            Return
        End If

        Try
            Dim invoiceInfo = GetInvoiceInfo(purchaseId)
            If invoiceInfo Is Nothing Then
                ClearInvoiceDetails()
                Return
            End If

            ' Raised only after the invoice is known to exist, and kept up while the item grid is
            ' refilled so those selection changes are ignored.
            _isLoading = True
            Try
                _currentPurchaseId = purchaseId
                _currentInvoiceInfo = invoiceInfo

                lblInvoiceNoValue.Text = If(invoiceInfo.InvoiceNo = "", "-", invoiceInfo.InvoiceNo)
                lblInvoiceDateValue.Text = invoiceInfo.PurchaseDate.ToString("yyyy/MM/dd")
                lblSupplierValue.Text = If(invoiceInfo.SupplierName = "", "-", invoiceInfo.SupplierName)
                lblInvoiceStatusValue.Text = invoiceInfo.EligibilityMessage
                ' The status label turns green-tinted for an eligible invoice and rose-tinted
                ' otherwise.
                lblInvoiceStatusValue.BackColor = If(invoiceInfo.IsEligible, Color.Honeydew, Color.MistyRose)

                ' Items load before the summary, and the save button below depends on the item
                ' count just loaded.
                LoadInvoiceItems(purchaseId)
                LoadLastAdjustmentInfo(purchaseId)
                UpdateSummaryPanel(invoiceInfo)

                ' Saving needs both an eligible invoice and at least one item line.
                btnSaveAdjustments.Enabled = invoiceInfo.IsEligible AndAlso dgvItems.Rows.Count > 0
                dgvItems.ReadOnly = Not invoiceInfo.IsEligible

                ' Only the discount and VAT columns are set per column. A name is skipped when the
                ' grid has no such column, so renaming a column silently leaves it at its previous
                ' setting.
                For Each columnName In {"colItemDiscountPer", "colItemDiscountAmount", "colItemVATPer", "colItemVATAmount"}
                    If dgvItems.Columns.Contains(columnName) Then
                        dgvItems.Columns(columnName).ReadOnly = Not invoiceInfo.IsEligible
                    End If
                Next
            Finally
                _isLoading = False
            End Try
        Catch ex As Exception
            ' Clears the flag again when the failure happened before the inner Try, so selection
            ' handling is not left switched off.
            _isLoading = False
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one invoice header with its supplier and totals and derives its eligibility. Returns
    ''' Nothing when no row has that id.
    ''' </summary>
    Private Function GetInvoiceInfo(purchaseId As Integer) As PurchaseAdjustmentInvoiceInfo
        Using cn As New SqlConnection(cs)
            cn.Open()
            Dim hasSuspendedColumn As Boolean = DatabaseHasColumn("Stock", "IsSuspended", cn)
            Dim hasReturnStatusColumn As Boolean = DatabaseHasColumn("Stock", "PurchaseReturnStatus", cn)
            Dim suspendedExpression As String = If(hasSuspendedColumn, "ISNULL(s.IsSuspended,0)", "0")
            ' Missing optional columns read as 0, matching the list query so both views judge
            ' eligibility alike.
            Dim returnStatusExpression As String = If(hasReturnStatusColumn, "ISNULL(s.PurchaseReturnStatus,0)", "0")

            ' The LEFT JOIN keeps invoices whose supplier row is missing; those come back with an
            ' empty supplier code and name.
            Dim sql = "SELECT TOP 1 s.ST_ID, RTRIM(ISNULL(s.InvoiceNo,N'')) AS InvoiceNo, s.[Date], RTRIM(ISNULL(s.PurchaseType,N'')) AS PurchaseType, " &
                      "ISNULL(s.SupplierID,0) AS SupplierDbId, RTRIM(ISNULL(su.SupplierID,N'')) AS SupplierCode, RTRIM(ISNULL(su.[Name],N'')) AS SupplierName, " &
                      "ISNULL(s.PreviousDue,0) AS PreviousDue, ISNULL(s.FreightCharges,0) AS FreightCharges, ISNULL(s.OtherCharges,0) AS OtherCharges, ISNULL(s.RoundOff,0) AS RoundOff, " &
                      "ISNULL(s.SubTotal,0) AS SubTotal, ISNULL(s.Discount,0) AS DiscountAmount, ISNULL(s.DiscountPer,0) AS DiscountPer, " &
                      "ISNULL(s.VATAmt,0) AS VATAmount, ISNULL(s.VATPer,0) AS VATPer, ISNULL(s.Total,0) AS TotalAmount, ISNULL(s.GrandTotal,0) AS GrandTotal, " &
                      "ISNULL(s.TotalPayment,0) AS TotalPayment, ISNULL(s.PaymentDue,0) AS PaymentDue, " & returnStatusExpression & " AS ReturnStatus, " &
                      "ISNULL(s.IsDeleted,0) AS IsDeleted, " & suspendedExpression & " AS IsSuspended " &
                      "FROM dbo.Stock s LEFT OUTER JOIN dbo.Supplier su ON su.ID=s.SupplierID WHERE s.ST_ID=@PurchaseId"

            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@PurchaseId", purchaseId)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    If Not rdr.Read() Then Return Nothing

                    Dim info As New PurchaseAdjustmentInvoiceInfo() With {
                        .PurchaseId = purchaseId,
                        .InvoiceNo = rdr("InvoiceNo").ToString().Trim(),
                        .PurchaseDate = CDate(rdr("Date")),
                        .PurchaseType = rdr("PurchaseType").ToString().Trim(),
                        .SupplierDbId = CInt(Val(rdr("SupplierDbId").ToString())),
                        .SupplierCode = rdr("SupplierCode").ToString().Trim(),
                        .SupplierName = rdr("SupplierName").ToString().Trim(),
                        .PreviousDue = CDec(rdr("PreviousDue")),
                        .FreightCharges = CDec(rdr("FreightCharges")),
                        .OtherCharges = CDec(rdr("OtherCharges")),
                        .RoundOff = CDec(rdr("RoundOff")),
                        .SubTotal = CDec(rdr("SubTotal")),
                        .DiscountAmount = CDec(rdr("DiscountAmount")),
                        .DiscountPer = CDec(rdr("DiscountPer")),
                        .VATAmount = CDec(rdr("VATAmount")),
                        .VATPer = CDec(rdr("VATPer")),
                        .Total = CDec(rdr("TotalAmount")),
                        .GrandTotal = CDec(rdr("GrandTotal")),
                        .TotalPayment = CDec(rdr("TotalPayment")),
                        .PaymentDue = CDec(rdr("PaymentDue")),
                        .ReturnStatus = CInt(Val(rdr("ReturnStatus").ToString()))
                    }

                    ' The deleted and suspended flags are read here only to build the message;
                    ' they are not kept on the info object.
                    info.EligibilityMessage = BuildEligibilityMessage(info.PurchaseType, info.TotalPayment, info.PaymentDue, info.ReturnStatus, CInt(Val(rdr("IsDeleted").ToString())) = 1, CInt(Val(rdr("IsSuspended").ToString())) = 1)
                    ' Eligibility comes from comparing the message text, so this literal must
                    ' match the final return of BuildEligibilityMessage exactly.
                    info.IsEligible = (info.EligibilityMessage = "قابلة للتعديل")
                    Return info
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the first rule the invoice breaks, checked in a fixed order, or the eligible text
    ''' when none apply. A credit-type invoice with payment 50 and return status 1 gets the payment
    ''' message, because payment is tested before returns.
    ''' </summary>
    Private Function BuildEligibilityMessage(purchaseType As String, totalPayment As Decimal, paymentDue As Decimal, returnStatus As Integer, isDeleted As Boolean, isSuspended As Boolean) As String
        If isDeleted Then Return "الفاتورة محذوفة"
        If isSuspended Then Return "الفاتورة معلقة"

        Dim normalizedType = purchaseType.Trim()
        ' An empty or any other type falls through to the cash-invoice message.
        If Not (normalizedType.Equals("اجل", StringComparison.OrdinalIgnoreCase) OrElse normalizedType.Equals("أجل", StringComparison.OrdinalIgnoreCase)) Then
            Return "الفاتورة نقدية"
        End If

        If totalPayment > 0D Then Return "تم تسجيل دفعة على الفاتورة"
        If returnStatus <> 0 Then Return "تم عليها مرتجع"
        ' Reached only with no payment and no returns, so a zero or negative due amount here means
        ' the invoice is treated as closed.
        If paymentDue <= 0D Then Return "الفاتورة مسددة أو مقفلة"
        Return "قابلة للتعديل"
    End Function

    ''' <summary>
    ''' Refills dgvItems with one row per stock line of the invoice. The displayed quantity is
    ''' worked out in the purchase unit, and each row's Tag keeps the original values as numbers.
    ''' </summary>
    Private Sub LoadInvoiceItems(purchaseId As Integer)
        dgvItems.Rows.Clear()

        Using cn As New SqlConnection(cs)
            cn.Open()
            ' Each optional line column that is missing is replaced below by a neutral literal:
            ' NULL expiry, empty text, unit size 1, base quantity from Qty, and 0 for discount and
            ' VAT.
            Dim hasExpiryColumn As Boolean = DatabaseHasColumn("Stock_Product", "ExpiryDate", cn)
            Dim hasUnitNameColumn As Boolean = DatabaseHasColumn("Stock_Product", "UnitName", cn)
            Dim hasUnitQtyColumn As Boolean = DatabaseHasColumn("Stock_Product", "UnitQty", cn)
            Dim hasBaseQtyColumn As Boolean = DatabaseHasColumn("Stock_Product", "BaseQty", cn)
            Dim hasBarcodeColumn As Boolean = DatabaseHasColumn("Stock_Product", "Barcode", cn)
            Dim hasDiscountPerColumn As Boolean = DatabaseHasColumn("Stock_Product", "DiscountPer", cn)
            Dim hasDiscountAmountColumn As Boolean = DatabaseHasColumn("Stock_Product", "DiscountAmount", cn)
            Dim hasVATPerColumn As Boolean = DatabaseHasColumn("Stock_Product", "VATPer", cn)
            Dim hasVATAmountColumn As Boolean = DatabaseHasColumn("Stock_Product", "VATAmount", cn)

            Dim expirySelect As String = If(hasExpiryColumn, "sp.ExpiryDate", "NULL")
            Dim unitNameSelect As String = If(hasUnitNameColumn, "RTRIM(ISNULL(sp.UnitName,N''))", "N''")
            Dim unitQtySelect As String = If(hasUnitQtyColumn, "ISNULL(sp.UnitQty,1)", "1")
            Dim baseQtySelect As String = If(hasBaseQtyColumn, "ISNULL(sp.BaseQty, ISNULL(sp.Qty,0))", "ISNULL(sp.Qty,0)")
            Dim barcodeSelect As String = If(hasBarcodeColumn, "RTRIM(ISNULL(sp.Barcode,N''))", "N''")
            Dim discountPerSelect As String = If(hasDiscountPerColumn, "ISNULL(sp.DiscountPer,0)", "0")
            Dim discountAmountSelect As String = If(hasDiscountAmountColumn, "ISNULL(sp.DiscountAmount,0)", "0")
            Dim vatPerSelect As String = If(hasVATPerColumn, "ISNULL(sp.VATPer,0)", "0")
            Dim vatAmountSelect As String = If(hasVATAmountColumn, "ISNULL(sp.VATAmount,0)", "0")

            Dim sql = "SELECT ISNULL(sp.SP_ID,0) AS SP_ID, ISNULL(sp.ProductID,0) AS ProductID, RTRIM(ISNULL(p.ProductCode,N'')) AS ProductCode, RTRIM(ISNULL(p.ProductName,N'')) AS ProductName, " &
                      barcodeSelect & " AS Barcode, " & expirySelect & " AS ExpiryDate, ISNULL(sp.Qty,0) AS StoredQty, ISNULL(sp.Price,0) AS Price, ISNULL(sp.TotalAmount,0) AS TotalAmount, " &
                      unitNameSelect & " AS UnitName, " & unitQtySelect & " AS UnitQty, " & baseQtySelect & " AS BaseQty, " &
                      discountPerSelect & " AS DiscountPer, " & discountAmountSelect & " AS DiscountAmount, " & vatPerSelect & " AS VATPer, " & vatAmountSelect & " AS VATAmount " &
                      "FROM dbo.Stock_Product sp INNER JOIN dbo.Product p ON p.PID=sp.ProductID WHERE sp.StockID=@PurchaseId ORDER BY sp.SP_ID"

            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@PurchaseId", purchaseId)
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    Do While rdr.Read()
                        Dim stockProductId = CInt(Val(rdr("SP_ID").ToString()))
                        Dim productId = CInt(Val(rdr("ProductID").ToString()))
                        ' A unit size of zero or less becomes 1, so the division below can never
                        ' divide by zero.
                        Dim unitQty As Decimal = CDec(rdr("UnitQty"))
                        If unitQty <= 0D Then unitQty = 1D
                        Dim baseQty As Decimal = CDec(rdr("BaseQty"))
                        If baseQty <= 0D Then baseQty = CDec(rdr("StoredQty"))
                        ' Quantity in purchase units is base quantity over unit size, rounded to 4
                        ' places. BaseQty 24 with UnitQty 12 gives 2, and if either step yields
                        ' zero or less the stored Qty is used instead.
                        Dim qty As Decimal = Math.Round(baseQty / unitQty, 4)
                        If qty <= 0D Then qty = CDec(rdr("StoredQty"))

                        Dim price As Decimal = CDec(rdr("Price"))
                        ' The pre-discount amount is quantity times price rounded to 2 places: qty
                        ' 2 at price 3.5 gives 7.00, shown as "7".
                        Dim baseAmount As Decimal = Math.Round(qty * price, 2)
                        Dim originalDiscountPer As Decimal = CDec(rdr("DiscountPer"))
                        Dim originalDiscountAmount As Decimal = CDec(rdr("DiscountAmount"))
                        Dim originalVATPer As Decimal = CDec(rdr("VATPer"))
                        Dim originalVATAmount As Decimal = CDec(rdr("VATAmount"))
                        ' The stored line total is shown as read, not recomputed from the line's
                        ' parts.
                        Dim originalLineTotal As Decimal = CDec(rdr("TotalAmount"))
                        Dim expiryValue = rdr("ExpiryDate")
                        Dim expiryDisplay As String = NormalizeExpiryDisplay(expiryValue)
                        Dim unitName As String = rdr("UnitName").ToString().Trim()

                        ' Cell values are formatted text in grid column order, with quantity up to
                        ' 4 decimals and money up to 2.
                        Dim rowIndex As Integer = dgvItems.Rows.Add(
                            stockProductId,
                            productId,
                            rdr("ProductCode").ToString().Trim(),
                            rdr("ProductName").ToString().Trim(),
                            rdr("Barcode").ToString().Trim(),
                            expiryDisplay,
                            qty.ToString("0.####"),
                            unitName,
                            price.ToString("0.##"),
                            baseAmount.ToString("0.##"),
                            originalDiscountPer.ToString("0.##"),
                            originalDiscountAmount.ToString("0.##"),
                            originalVATPer.ToString("0.##"),
                            originalVATAmount.ToString("0.##"),
                            originalLineTotal.ToString("0.##")
                        )

                        ' The Tag keeps the unrounded numeric originals and the raw expiry value,
                        ' so later logic can read them without parsing the formatted cell text.
                        dgvItems.Rows(rowIndex).Tag = New PurchaseAdjustmentRowState() With {
                            .StockProductId = stockProductId,
                            .ProductId = productId,
                            .ProductCode = rdr("ProductCode").ToString().Trim(),
                            .ProductName = rdr("ProductName").ToString().Trim(),
                            .Barcode = rdr("Barcode").ToString().Trim(),
                            .ExpiryValue = expiryValue,
                            .Qty = qty,
                            .UnitName = unitName,
                            .Price = price,
                            .BaseAmount = baseAmount,
                            .OriginalDiscountPer = originalDiscountPer,
                            .OriginalDiscountAmount = originalDiscountAmount,
                            .OriginalVATPer = originalVATPer,
                            .OriginalVATAmount = originalVATAmount,
                            .OriginalLineTotal = originalLineTotal
                        }
                    Loop
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Turns an expiry value into month/year text for display. Null and DBNull give an empty
    ''' string.
    ''' </summary>
    Private Function NormalizeExpiryDisplay(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Dim parsedDate As Date
        ' Parsing uses the current culture and output uses the invariant culture, so a parsable
        ' value always shows as two-digit month, slash, four-digit year.
        If Date.TryParse(value.ToString(), parsedDate) Then Return parsedDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        ' Text that cannot be parsed as a date is shown trimmed but otherwise unchanged.
        Return value.ToString().Trim()
    End Function
End Class
