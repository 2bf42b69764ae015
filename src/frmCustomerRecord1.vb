''' <summary>
''' Lists regular customers in a grid. Rows are read from SQL Server into a cached DataTable
''' (customerListTable), then filtered, sorted and copied into a fresh display table on every
''' change. btbSearch_Click loads on a background task and Getdata loads synchronously after edits;
''' both go through LoadCustomersFromDatabase and then ApplyCustomerFilter, while the checkbox,
''' classification and header-click handlers only rerun ApplyCustomerFilter over the cache. A load
''' is either capped at CustomerPageSize or a full read, chosen from _customerResultLimited and
''' _loadedFilterKey, and a version counter lets a newer search discard an older result. Context
''' actions open the editor, the ledger or a WhatsApp send for the selected row; the send patches
''' both the grid row and the cache in place.
''' </summary>
Public Class frmCustomerRecord1
    ''' <summary>
    ''' Its IsAutomatic flag tells btbSearch_Click that a search was not started by hand, which
    ''' forces a capped read.
    ''' </summary>
    Private _lookupTrigger As LookupSearchTrigger

    ''' <summary>
    ''' Captured at the start of each btbSearch_Click and compared again after the await; any
    ''' increment in between makes that search drop its result.
    ''' </summary>
    Private _customerSearchVersion As Integer
    ''' <summary>
    ''' Cache of the last database read, before the local filter pass; Nothing means nothing is
    ''' loaded, so filter-change handlers do nothing and ApplyCustomerFilter shows an empty grid.
    ''' </summary>
    Private customerListTable As DataTable = Nothing
    Private customersLoadedOnce As Boolean = False
    ''' <summary>
    ''' Reentrancy guard for btbSearch_Click; it is set before the await and cleared in its Finally.
    ''' </summary>
    Private isCustomerSearchRunning As Boolean = False
    ''' <summary>
    ''' Holds a result-set column name from GetCustomerDataColumnNameForGridColumn, not a grid
    ''' column name; empty keeps the server's order by name.
    ''' </summary>
    Private currentSortColumnName As String = ""
    ''' <summary>
    ''' SqlClient.SortOrder serves only as a two-state flag here and is translated to the WinForms
    ''' SortOrder when the header glyph is drawn.
    ''' </summary>
    Private currentSortDirection As SqlClient.SortOrder = SqlClient.SortOrder.Ascending
    ''' <summary>
    ''' Row cap for a limited load; a load returning fewer rows than this is treated as complete.
    ''' </summary>
    Private Const CustomerPageSize As Integer = 500
    ''' <summary>
    ''' Key in the loaded table's ExtendedProperties that holds the uncapped match count from the
    ''' query's second result set.
    ''' </summary>
    Private Const TotalCountProperty As String = "TotalCount"
    ''' <summary>
    ''' True when the last capped load came back full, so more matching customers may exist on the
    ''' server.
    ''' </summary>
    Private _customerResultLimited As Boolean
    ''' <summary>
    ''' Filter key (see CurrentCustomerFilterKey) that the cache was loaded with; the total count is
    ''' shown only while the controls still produce the same key.
    ''' </summary>
    Private _loadedFilterKey As String = Nothing
    ''' <summary>
    ''' Hidden Decimal column in the display table that carries the signed balance, because the
    ''' formatted balance text drops the sign.
    ''' </summary>
    Private Const CustomerBalanceValueColumn As String = "__BalanceValue"

    ''' <summary>
    ''' Grid setup runs before anything is bound. The classification box is set to its first item so
    ''' GetSelectedCustomerClassificationFilter has a selection from the start.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ConfigureCustomerGridForPerformance()
        ConfigureCustomerGridColumns()
        If cmbCustomerClassificationFilter IsNot Nothing Then
            cmbCustomerClassificationFilter.SelectedIndex = 0
        End If
        AddHandler txtCustomerName.KeyDown, AddressOf CustomerSearchTextBox_KeyDown
        ' The trigger receives the search button's click, a gate that is true only while no search
        ' runs, the name box, the button itself and an action that increments
        ' _customerSearchVersion; that increment makes any in-flight btbSearch_Click drop its
        ' result.
        _lookupTrigger = New LookupSearchTrigger(
            Me,
            Sub() btbSearch.PerformClick(),
            Function() Not isCustomerSearchRunning,
            {txtCustomerName},
            btbSearch,
            Sub() _customerSearchVersion += 1)
        Dim mnuCustomerLedger As New ToolStripMenuItem("كشف حساب عميل") With {.Name = "mnuCustomerLedger"}
        AddHandler mnuCustomerLedger.Click, AddressOf mnuCustomerLedger_Click
        cmsCustomerActions.Items.Add(mnuCustomerLedger)
    End Sub

    ''' <summary>
    ''' Column2 holds the customer code, which maps to CustomerID. A blank code stops with a warning
    ''' before any permission check.
    ''' </summary>
    Private Sub mnuCustomerLedger_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim row = GetSelectedCustomerGridRow()
        Dim customerCode = If(row Is Nothing, "", Convert.ToString(row.Cells("Column2").Value).Trim())
        If customerCode = "" Then
            MessageBox.Show("الرجاء اختيار عميل أولاً", "كشف حساب عميل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The permission check runs only when an undisposed frmMainMenu is open; with none open,
        ' the ledger opens without it.
        Dim menu = Application.OpenForms.OfType(Of frmMainMenu)().FirstOrDefault(Function(f) Not f.IsDisposed)
        If menu IsNot Nothing AndAlso Not menu.HasScreenPermission("customer_ledger", "كشف حساب العميل") Then
            Return
        End If
        ' The ledger is modal and disposed on close, and the list is not reloaded afterwards.
        Using frm As New frmCustomerLedger()
            frm.PresetCustomer(customerCode)
            frm.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Called from the constructor to cut repaint and layout cost, because the display table is
    ''' rebound on every filter pass.
    ''' </summary>
    Private Sub ConfigureCustomerGridForPerformance()
        If dgw Is Nothing Then Return

        ' Avoid recalculating auto column widths on every filter pass.
        dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ' Wide enough for the row numbers drawn by dgw_RowPostPaint.
        dgw.RowHeadersWidth = 70
        ' DoubleBuffered is a protected DataGridView property, so it is set through reflection;
        ' any failure leaves the grid unbuffered without raising.
        Try
            Dim doubleBufferedProperty = GetType(DataGridView).GetProperty(
                "DoubleBuffered",
                Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If doubleBufferedProperty IsNot Nothing Then
                doubleBufferedProperty.SetValue(dgw, True, Nothing)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Columns come from the designer and are bound by name in ApplyCustomerFilter. Turning off
    ''' automatic generation keeps the display table from adding its own columns, including the
    ''' hidden balance column.
    ''' </summary>
    Private Sub ConfigureCustomerGridColumns()
        If dgw Is Nothing Then Return

        dgw.AutoGenerateColumns = False
        dgw.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

        ' Only these eleven columns are given a fixed width, made visible and set to programmatic
        ' sorting; the rest keep their designer settings.
        SetGridColumnLayout("Column2", 90)
        SetGridColumnLayout("Column3", 220)
        SetGridColumnLayout("Column13", 95)
        SetGridColumnLayout("Column12", 85)
        SetGridColumnLayout("Column8", 240)
        SetGridColumnLayout("Column9", 120)
        SetGridColumnLayout("WhatsAppSendCountDisplay", 95)
        SetGridColumnLayout("WhatsAppLastSentAtDisplay", 140)
        SetGridColumnLayout("CustomerCreatedAtDisplay", 145)
        SetGridColumnLayout("CustomerUpdatedAtDisplay", 145)
        SetGridColumnLayout("Column11", 170)
    End Sub

    ''' <summary>
    ''' A column absent from the grid is skipped silently, so a renamed designer column loses its
    ''' layout without error. With programmatic sort mode a header click only raises
    ''' ColumnHeaderMouseClick; the sorting itself happens in ApplyCustomerFilter.
    ''' </summary>
    Private Sub SetGridColumnLayout(ByVal columnName As String, ByVal width As Integer, Optional ByVal visible As Boolean = True)
        If dgw Is Nothing OrElse Not dgw.Columns.Contains(columnName) Then Return

        With dgw.Columns(columnName)
            .Visible = visible
            .Width = width
            .SortMode = DataGridViewColumnSortMode.Programmatic
        End With
    End Sub

    ''' <summary>
    ''' Maps a grid column name to the result-set column name used for sorting and for the sort
    ''' glyph. Nothing and surrounding spaces are tolerated, and an unknown name yields an empty
    ''' string, which makes that header click do nothing.
    ''' </summary>
    Private Function GetCustomerDataColumnNameForGridColumn(ByVal gridColumnName As String) As String
        Select Case If(gridColumnName, "").Trim()
            Case "Column1"
                Return "ID"
            Case "Column2"
                Return "CustomerID"
            Case "Column3"
                Return "CustomerName"
            Case "Column13"
                Return "CurrentBalance"
            Case "Column12"
                Return "CustomerSubType"
            Case "Column8"
                Return "Address"
            Case "Column4"
                Return "City"
            Case "Column6"
                Return "State"
            Case "Column7"
                Return "ZipCode"
            Case "Column9"
                Return "ContactNo"
            Case "WhatsAppSendCountDisplay"
                Return "WhatsAppSendCount"
            Case "WhatsAppLastSentAtDisplay"
                Return "WhatsAppLastSentAt"
            Case "CustomerCreatedAtDisplay"
                Return "CreatedAt"
            Case "CustomerUpdatedAtDisplay"
                Return "UpdatedAt"
            Case "Column10"
                Return "EmailID"
            Case "Column11"
                Return "Remarks"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The sort-key readers return a default (empty text, 0 or Date.MinValue) for a missing row,
    ''' table, column or database null, so such rows sort together with real empty, zero or
    ''' minimum-date values.
    ''' </summary>
    Private Function GetCustomerSortStringValue(ByVal row As DataRow, ByVal columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return ""
        End If

        Return Convert.ToString(row(columnName)).Trim()
    End Function

    Private Function GetCustomerSortDecimalValue(ByVal row As DataRow, ByVal columnName As String) As Decimal
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0D
        End If

        Dim amount As Decimal
        ' The balance arrives as DECIMAL(18,2) and round-trips through text in the current
        ' culture; text that does not parse sorts as 0.
        If Decimal.TryParse(Convert.ToString(row(columnName)), amount) Then
            Return amount
        End If

        Return 0D
    End Function

    Private Function GetCustomerSortIntegerValue(ByVal row As DataRow, ByVal columnName As String) As Integer
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return 0
        End If

        ' Text that is not a plain integer falls back to Val, so "12abc" gives 12 and "abc" gives
        ' 0.
        Dim amount As Integer
        If Integer.TryParse(Convert.ToString(row(columnName)), amount) Then
            Return amount
        End If

        Return CInt(Val(Convert.ToString(row(columnName))))
    End Function

    Private Function GetCustomerSortDateValue(ByVal row As DataRow, ByVal columnName As String) As Date
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return Date.MinValue
        End If

        Dim valueDate As Date
        ' Dates are turned into text and reparsed with the current culture; unparseable text sorts
        ' as Date.MinValue.
        If Date.TryParse(Convert.ToString(row(columnName)), valueDate) Then
            Return valueDate
        End If

        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Chooses a typed key per column so numbers and dates do not sort as text: IDs "9" and "10"
    ''' compare as 9 &lt; 10 rather than "10" &lt; "9". LINQ OrderBy is stable, so rows with equal
    ''' keys keep the server's order by name. Any other mapped column uses the default culture-aware
    ''' string comparer. The key selectors read currentSortColumnName when the sequence is
    ''' enumerated, and ApplyCustomerFilter enumerates it at once.
    ''' </summary>
    Private Function ApplyCustomerGridSorting(ByVal rows As IEnumerable(Of DataRow)) As IEnumerable(Of DataRow)
        If rows Is Nothing Then Return Enumerable.Empty(Of DataRow)()
        If String.IsNullOrWhiteSpace(currentSortColumnName) Then Return rows

        Select Case currentSortColumnName
            Case "ID", "WhatsAppSendCount"
                If currentSortDirection = SqlClient.SortOrder.Descending Then
                    Return rows.OrderByDescending(Function(row) GetCustomerSortIntegerValue(row, currentSortColumnName))
                End If
                Return rows.OrderBy(Function(row) GetCustomerSortIntegerValue(row, currentSortColumnName))

            Case "CurrentBalance"
                If currentSortDirection = SqlClient.SortOrder.Descending Then
                    Return rows.OrderByDescending(Function(row) GetCustomerSortDecimalValue(row, currentSortColumnName))
                End If
                Return rows.OrderBy(Function(row) GetCustomerSortDecimalValue(row, currentSortColumnName))

            Case "WhatsAppLastSentAt", "CreatedAt", "UpdatedAt"
                If currentSortDirection = SqlClient.SortOrder.Descending Then
                    Return rows.OrderByDescending(Function(row) GetCustomerSortDateValue(row, currentSortColumnName))
                End If
                Return rows.OrderBy(Function(row) GetCustomerSortDateValue(row, currentSortColumnName))

            Case Else
                If currentSortDirection = SqlClient.SortOrder.Descending Then
                    Return rows.OrderByDescending(Function(row) GetCustomerSortStringValue(row, currentSortColumnName))
                End If
                Return rows.OrderBy(Function(row) GetCustomerSortStringValue(row, currentSortColumnName))
        End Select
    End Function

    ''' <summary>
    ''' Every glyph is cleared first so the previous sort column loses its arrow. Then only the
    ''' first grid column that maps to currentSortColumnName gets one, with the SqlClient direction
    ''' converted to the WinForms SortOrder.
    ''' </summary>
    Private Sub UpdateCustomerGridSortGlyph()
        If dgw Is Nothing Then Return

        For Each column As DataGridViewColumn In dgw.Columns
            column.HeaderCell.SortGlyphDirection = SortOrder.None
        Next

        If String.IsNullOrWhiteSpace(currentSortColumnName) Then Return

        For Each column As DataGridViewColumn In dgw.Columns
            If String.Equals(GetCustomerDataColumnNameForGridColumn(column.Name), currentSortColumnName, StringComparison.OrdinalIgnoreCase) Then
                column.HeaderCell.SortGlyphDirection = If(currentSortDirection = SqlClient.SortOrder.Descending, SortOrder.Descending, SortOrder.Ascending)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the first selected row, or Nothing. Right-click selection in dgw_CellMouseDown makes
    ''' this the row under the cursor for context-menu actions.
    ''' </summary>
    Private Function GetSelectedCustomerGridRow() As DataGridViewRow
        If dgw Is Nothing OrElse dgw.SelectedRows.Count = 0 Then Return Nothing
        Return dgw.SelectedRows(0)
    End Function

    ''' <summary>
    ''' Trims the code and refuses blank input before opening the modal editor; the list is reloaded
    ''' through Getdata only when the editor returns OK.
    ''' </summary>
    Private Sub OpenCustomerForEdit(ByVal customerCode As String)
        customerCode = If(customerCode, "").Trim()
        If customerCode = "" Then
            MessageBox.Show("الرجاء اختيار عميل صحيح أولاً", "تعديل عميل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Using frm As New frmCustomer
            frm.lblUser.Text = FinanceRuntimeContext.LoggedInUserId
            frm.LoadCustomerForEdit(customerCode)

            If frm.ShowDialog() = DialogResult.OK Then
                Getdata()
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shares the editor path with the double-click handler; both read the code from Column2.
    ''' </summary>
    Private Sub OpenSelectedCustomerForEdit()
        Dim row = GetSelectedCustomerGridRow()
        If row Is Nothing Then
            MessageBox.Show("الرجاء اختيار عميل من القائمة أولاً", "تعديل عميل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        OpenCustomerForEdit(Convert.ToString(row.Cells("Column2").Value))
    End Sub

    ''' <summary>
    ''' Updates only the bound display row after a successful send. The count cell is read with Val
    ''' and incremented, and the last-sent cell gets the current time in the same dd/MM/yyyy HH:mm
    ''' format that FormatWhatsAppLastSent produces.
    ''' </summary>
    Private Sub UpdateCustomerWhatsAppTrackingDisplay(ByVal row As DataGridViewRow)
        If row Is Nothing OrElse dgw Is Nothing Then Exit Sub

        If dgw.Columns.Contains("WhatsAppSendCountDisplay") Then
            row.Cells("WhatsAppSendCountDisplay").Value = CInt(Val(row.Cells("WhatsAppSendCountDisplay").Value)) + 1
        End If

        If dgw.Columns.Contains("WhatsAppLastSentAtDisplay") Then
            row.Cells("WhatsAppLastSentAtDisplay").Value = Date.Now.ToString("dd/MM/yyyy HH:mm")
        End If
    End Sub

    ''' <summary>
    ''' Builds the resend confirmation from the tracking data WhatsAppHelper reports for the code.
    ''' The count line is added only for a positive count and the last-sent line only when a date
    ''' came back, both only when the helper returned True; the opening and closing lines are always
    ''' there.
    ''' </summary>
    Private Function BuildCustomerWhatsAppResendPrompt(ByVal customerCode As String) As String
        Dim sendCount As Integer = 0
        Dim lastSentAt As Date? = Nothing
        Dim hasTracking As Boolean = WhatsAppHelper.GetCustomerWhatsAppTracking(customerCode, sendCount, lastSentAt)

        Dim text As String = "تم إرسال واتساب لهذا العميل من قبل."
        If hasTracking AndAlso sendCount > 0 Then
            text &= vbCrLf & "عدد مرات الإرسال السابقة: " & sendCount.ToString()
        End If
        If hasTracking AndAlso lastSentAt.HasValue Then
            text &= vbCrLf & "آخر إرسال: " & lastSentAt.Value.ToString("dd/MM/yyyy HH:mm")
        End If
        text &= vbCrLf & "هل تريد الإرسال مرة أخرى؟"
        Return text
    End Function

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Synchronous reload used after the customer editor closes. Unlike btbSearch_Click, it checks
    ''' neither isCustomerSearchRunning nor the version counter.
    ''' </summary>
    Public Sub Getdata()
        ' This flag is passed as limitResults, so True means a capped read. After a short,
        ' complete load (_customerResultLimited False, cache present) it is False and the whole
        ' filtered set is read; after a capped load that came back full it is True and the cap
        ' applies again.
        Dim forceRefresh As Boolean = _customerResultLimited OrElse customerListTable Is Nothing
        customerListTable = LoadCustomersFromDatabase(
            If(txtCustomerName.Text, "").Trim(),
            GetSelectedCustomerSubTypes(),
            GetSelectedCustomerClassificationFilter(),
            forceRefresh)
        _loadedFilterKey = CurrentCustomerFilterKey()
        ' Reaching the page cap means there is more data behind this cached first
        ' page; only a manual rerun is allowed to fetch the next refresh. A short
        ' result is complete, so later filter changes can stay local.
        _customerResultLimited = forceRefresh AndAlso Not (customerListTable.Rows.Count < CustomerPageSize)
        ApplyCustomerFilter()
    End Sub

    ''' <summary>
    ''' Built from the same three inputs the query uses: trimmed text, checked sub-types in fixed
    ''' order and the classification code. For example, text "ali", no types and class A give
    ''' "ali||A". Ordinal comparison with _loadedFilterKey decides whether the loaded total still
    ''' applies and whether a manual search may read the full set.
    ''' </summary>
    Private Function CurrentCustomerFilterKey() As String
        Return If(txtCustomerName.Text, "").Trim() & "|" &
            String.Join(",", GetSelectedCustomerSubTypes()) & "|" &
            GetSelectedCustomerClassificationFilter()
    End Function

    ''' <summary>
    ''' These literals must equal the stored CustomerSubType values, because the query compares them
    ''' with IN and the local pass compares them case-insensitively; the first is also the value the
    ''' query substitutes for a blank sub-type. An empty list means no sub-type filter in either
    ''' place, so unchecking every box shows all types.
    ''' </summary>
    Private Function GetSelectedCustomerSubTypes() As List(Of String)
        Dim selectedTypes As New List(Of String)
        If chkCustomerTypeIndividual.Checked Then selectedTypes.Add("فردى")
        If chkCustomerTypePharmacy.Checked Then selectedTypes.Add("صيدلية")
        If chkCustomerTypeCompany.Checked Then selectedTypes.Add("شركة")
        If chkCustomerTypeInsurance.Checked Then selectedTypes.Add("تامين")
        Return selectedTypes
    End Function

    ''' <summary>
    ''' Runs one batch of two statements over one connection and returns the first result set as a
    ''' detached DataTable tagged with the uncapped match count. On an exception it shows the
    ''' message and returns whatever DT holds, which is an empty table if the failure came before
    ''' the fill. It is called both on the UI thread and from Task.Run.
    ''' </summary>
    Private Function LoadCustomersFromDatabase(ByVal searchText As String, ByVal selectedSubTypes As List(Of String), ByVal selectedClassification As String, Optional ByVal limitResults As Boolean = False) As DataTable
        Dim SQL As String = Nothing
        Dim cmd As SqlClient.SqlCommand
        Dim DT As New DataTable
        Dim SDA As SqlClient.SqlDataAdapter
        Dim DS As DataSet

        Try
            ' A False schema check returns an empty table with no columns, which
            ' ApplyCustomerFilter renders as an empty grid.
            If Not DatabaseUpgradeHelper.EnsureCustomerSchema(cs) Then Return DT
            Using conn As New SqlClient.SqlConnection(cs)
                conn.Open()
                ' Optional columns are probed so that every output column exists even when the
                ' schema lacks it: a missing count becomes 0 and a missing date becomes a typed
                ' NULL. This keeps the projection that ApplyCustomerFilter reads by name the same
                ' across schemas.
                Dim hasWhatsAppSendCountColumn As Boolean = CustomerTableHasColumn(conn, "WhatsAppSendCount")
                Dim hasWhatsAppLastSentColumn As Boolean = CustomerTableHasColumn(conn, "WhatsAppLastSentAt")
                Dim hasCreatedAtColumn As Boolean = CustomerTableHasColumn(conn, "CreatedAt")
                Dim hasUpdatedAtColumn As Boolean = CustomerTableHasColumn(conn, "UpdatedAt")

                Dim whatsAppSendCountSql As String = If(hasWhatsAppSendCountColumn, "ISNULL(c.WhatsAppSendCount, 0)", "0")
                Dim whatsAppLastSentSql As String = If(hasWhatsAppLastSentColumn, "c.WhatsAppLastSentAt", "CAST(NULL AS DATETIME)")
                ' When the send log has links, the helper's expressions replace the column-based
                ' ones, which are passed in as the fallback argument.
                If WhatsAppHelper.SendLogHasLinks(conn) Then
                    whatsAppSendCountSql = WhatsAppHelper.CustomerSendCountSql("c.CustomerID", whatsAppSendCountSql)
                    whatsAppLastSentSql = WhatsAppHelper.CustomerLastSentSql("c.CustomerID", whatsAppLastSentSql)
                End If

                Dim createdAtSql As String = If(hasCreatedAtColumn, "c.CreatedAt", "CAST(NULL AS DATETIME)")
                Dim updatedAtSql As String = If(hasUpdatedAtColumn, "c.UpdatedAt", "CAST(NULL AS DATETIME)")

                ' Each condition is appended with a leading AND after the fixed CustomerType test.
                ' The same where text is reused in the CTE and in the count statement, so the
                ' total counts the same filter as the page.
                Dim where As String = ""
                ' The search text is a single parameter, wrapped in % wildcards when it is bound,
                ' and tested against six trimmed columns; ZipCode, EmailID and Remarks are not
                ' searched.
                If searchText <> "" Then
                    where &= " AND (RTRIM(ISNULL(c.CustomerID,'')) LIKE @SearchText OR RTRIM(ISNULL(c.[Name],'')) LIKE @SearchText OR RTRIM(ISNULL(c.Address,'')) LIKE @SearchText OR RTRIM(ISNULL(c.City,'')) LIKE @SearchText OR RTRIM(ISNULL(c.State,'')) LIKE @SearchText OR RTRIM(ISNULL(c.ContactNo,'')) LIKE @SearchText)"
                End If
                ' One named parameter per selected sub-type (@CustomerSubType0, @CustomerSubType1
                ' and so on), bound below in the same order. A blank stored sub-type compares as
                ' the default literal, matching the projected CustomerSubType.
                If selectedSubTypes IsNot Nothing AndAlso selectedSubTypes.Count > 0 Then
                    Dim paramsList As New List(Of String)()
                    For i As Integer = 0 To selectedSubTypes.Count - 1
                        paramsList.Add("@CustomerSubType" & i.ToString())
                    Next
                    where &= " AND RTRIM(ISNULL(NULLIF(LTRIM(RTRIM(c.CustomerSubType)),''),N'فردى')) IN (" & String.Join(",", paramsList.ToArray()) & ")"
                End If
                ' A blank stored classification compares as 'D', the same default that
                ' NormalizeCustomerClassification applies in the local pass.
                If selectedClassification <> "" Then
                    where &= " AND RTRIM(ISNULL(NULLIF(LTRIM(RTRIM(c.CustomerClassification)),''),'D')) = @CustomerClassification"
                End If

                ' The pick CTE selects the matching customers once. With limitResults it takes TOP
                ' 500 ordered by name and then ID, so the page is deterministic, and the ledger
                ' aggregate joins back to pick so only those customers' balances are summed.
                Dim pickCte As String = _
                    ";WITH pick AS (SELECT " & If(limitResults, "TOP (" & CustomerPageSize.ToString() & ") ", "") & "c.* FROM Customer c WHERE c.CustomerType='Regular'" & where &
                    If(limitResults, " ORDER BY c.[Name], c.ID", "") & ") "
                ' The balance is ledger credits minus debits for the trimmed party code (0 when no
                ' ledger rows match) plus the two helper SQL terms. The final result is ordered by
                ' name. The trailing COUNT(*) reuses the where text without TOP, so with 1,200
                ' matches and a cap the page holds 500 rows and the count reads 1200.
                SQL = pickCte & "SELECT RTRIM(c.ID) AS ID, RTRIM(c.CustomerID) AS CustomerID, RTRIM(c.[Name]) AS CustomerName, RTRIM(ISNULL(NULLIF(LTRIM(RTRIM(c.CustomerSubType)),''),N'فردى')) AS CustomerSubType, RTRIM(ISNULL(NULLIF(LTRIM(RTRIM(c.CustomerClassification)),''),'D')) AS CustomerClassification, RTRIM(c.Address) AS Address, RTRIM(c.City) AS City, RTRIM(c.State) AS [State], RTRIM(c.ZipCode) AS ZipCode, RTRIM(c.ContactNo) AS ContactNo, " & whatsAppSendCountSql & " AS WhatsAppSendCount, " & whatsAppLastSentSql & " AS WhatsAppLastSentAt, " & createdAtSql & " AS CreatedAt, " & updatedAtSql & " AS UpdatedAt, RTRIM(c.EmailID) AS EmailID, RTRIM(c.Remarks) AS Remarks, ISNULL(lb.CurrentBalance, 0) + " & PartyLedgerBalanceHelper.CustomerMissingOpeningSql() & BranchPartyBalanceHelper.BranchPartyBalanceSqlTerm(cs, "C", "c.CustomerID") & " AS CurrentBalance FROM pick c " &
                          "LEFT JOIN (SELECT LTRIM(RTRIM(ISNULL(PartyID,''))) AS PartyID, " &
                          "CAST(SUM(ISNULL(Credit,0)) - SUM(ISNULL(Debit,0)) AS DECIMAL(18,2)) AS CurrentBalance " &
                          "FROM LedgerBook lb INNER JOIN pick c ON LTRIM(RTRIM(c.CustomerID))=LTRIM(RTRIM(lb.PartyID)) WHERE " & PartyLedgerBalanceHelper.CustomerLedgerFilterSql() & " GROUP BY LTRIM(RTRIM(ISNULL(PartyID,'')))) lb " &
                          "ON lb.PartyID = LTRIM(RTRIM(ISNULL(c.CustomerID,''))) ORDER BY c.[Name]" &
                          ";SELECT COUNT(*) FROM Customer c WHERE c.CustomerType='Regular'" & where & ";"

                cmd = New SqlClient.SqlCommand(SQL, conn)
                ' A timeout of 0 lets the command run with no time limit.
                cmd.CommandTimeout = 0
                ' Every user-entered value is bound by name with AddWithValue rather than placed
                ' in the SQL text.
                If searchText <> "" Then cmd.Parameters.AddWithValue("@SearchText", "%" & searchText & "%")
                If selectedSubTypes IsNot Nothing AndAlso selectedSubTypes.Count > 0 Then
                    For i As Integer = 0 To selectedSubTypes.Count - 1
                        cmd.Parameters.AddWithValue("@CustomerSubType" & i.ToString(), selectedSubTypes(i))
                    Next
                End If
                If selectedClassification <> "" Then
                    cmd.Parameters.AddWithValue("@CustomerClassification", selectedClassification)
                End If

                DS = New DataSet
                SDA = New SqlClient.SqlDataAdapter(cmd)
                SDA.Fill(DS)

                ' Tables(0) holds the customer rows and Tables(1) the count; the count is stored
                ' only when the second set has a row.
                DT = DS.Tables(0)
                If DS.Tables.Count > 1 AndAlso DS.Tables(1).Rows.Count > 0 Then
                    DT.ExtendedProperties(TotalCountProperty) = Convert.ToInt32(DS.Tables(1).Rows(0)(0))
                End If
                ' Removing the table from its DataSet lets it be cached and used on its own after
                ' the DataSet goes out of scope.
                DS.Tables.Remove(DT)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return DT
    End Function

    ''' <summary>
    ''' Rebuilds the display from the cache on every call: it filters with CustomerRowMatchesFilter,
    ''' orders with ApplyCustomerGridSorting, copies into a new table named after the grid columns,
    ''' rebinds, then writes the count line. The line shows the visible row count, adds "/ total"
    ''' only while the cache's filter key equals the current one, and adds the cap notice when the
    ''' last load was capped.
    ''' </summary>
    Private Sub ApplyCustomerFilter()
        If customerListTable Is Nothing Then
            ClearCustomerGrid()
            LblCount.Text = "عدد العملاء: 0"
            Exit Sub
        End If

        Dim searchText = If(txtCustomerName.Text, "").Trim()
        Dim selectedSubTypes = GetSelectedCustomerSubTypes()
        Dim selectedClassification = GetSelectedCustomerClassificationFilter()

        ' Layout is suspended around the rebind and resumed in Finally even if building the table
        ' throws.
        dgw.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        dgw.SuspendLayout()

        Dim filteredTable As DataTable
        Dim maxDisplayColumns As Integer
        Try
            filteredTable = New DataTable
            ' Each grid column gets a same-named table column and a matching DataPropertyName, so
            ' binding is by grid column name. The send-count column is typed Integer and every
            ' other column is text.
            For Each gridColumn As DataGridViewColumn In dgw.Columns
                filteredTable.Columns.Add(gridColumn.Name, If(
                    gridColumn.Name = "WhatsAppSendCountDisplay",
                    GetType(Integer),
                    GetType(String)))
                gridColumn.DataPropertyName = gridColumn.Name
            Next
            ' This column is added after the grid columns, so its index lies past
            ' maxDisplayColumns and the positional copy below never writes to it; with
            ' AutoGenerateColumns False it never appears in the grid.
            filteredTable.Columns.Add(CustomerBalanceValueColumn, GetType(Decimal))

            ' rowValues has exactly 16 entries in a fixed order (ID, code, name, balance text,
            ' sub-type, address, city, state, zip, contact, send count, last sent, created,
            ' updated, email, remarks) and is copied by position. The designer's grid column order
            ' must follow that order, and dgw_CellFormatting relies on the balance being at index
            ' 3.
            maxDisplayColumns = Math.Min(dgw.Columns.Count, 16)

            ' The local pass repeats the server's criteria, so a checkbox or classification change
            ' narrows the cached rows without a query. Widening a filter beyond what was loaded
            ' shows no new rows until the next load.
            Dim filteredRows = customerListTable.AsEnumerable().
            Where(Function(row) CustomerRowMatchesFilter(row, searchText, selectedSubTypes, selectedClassification))

            ' BeginLoadData and EndLoadData bracket the row adds, suspending notifications and
            ' constraint checks during the bulk load.
            filteredTable.BeginLoadData()
            For Each row In ApplyCustomerGridSorting(filteredRows)
                Dim balanceValue As Decimal = 0D
                ' A null balance stays 0 and is shown as 0.00.
                If row.Table.Columns.Contains("CurrentBalance") AndAlso Not row("CurrentBalance") Is DBNull.Value Then
                    balanceValue = Convert.ToDecimal(row("CurrentBalance"))
                End If

                Dim rowValues As Object() = {
                row("ID").ToString(),
                row("CustomerID").ToString(),
                row("CustomerName").ToString(),
                FormatCustomerBalance(balanceValue),
                row("CustomerSubType").ToString(),
                row("Address").ToString(),
                row("City").ToString(),
                row("State").ToString(),
                row("ZipCode").ToString(),
                row("ContactNo").ToString(),
                CInt(Val(row("WhatsAppSendCount").ToString())),
                FormatWhatsAppLastSent(row("WhatsAppLastSentAt")),
                FormatAuditDate(row("CreatedAt")),
                FormatAuditDate(row("UpdatedAt")),
                row("EmailID").ToString(),
                row("Remarks").ToString()
            }

                Dim target = filteredTable.NewRow()
                For i = 0 To maxDisplayColumns - 1
                    target(i) = rowValues(i)
                Next
                target(CustomerBalanceValueColumn) = balanceValue
                filteredTable.Rows.Add(target)
            Next
            filteredTable.EndLoadData()

            dgw.DataSource = filteredTable
            UpdateCustomerGridSortGlyph()
        Finally
            dgw.ResumeLayout()
        End Try

        ' For example, with 500 rows shown and a stored total of 1200 under the same key, the line
        ' ends in the N0-formatted "500 / 1,200", followed by the cap notice.
        Dim statusText As String = "عدد العملاء: " & dgw.Rows.Count.ToString("N0")
        If customerListTable.ExtendedProperties.ContainsKey(TotalCountProperty) AndAlso
           String.Equals(_loadedFilterKey, CurrentCustomerFilterKey(), StringComparison.Ordinal) Then
            statusText &= " / " & CInt(customerListTable.ExtendedProperties(TotalCountProperty)).ToString("N0")
            If _customerResultLimited Then
                statusText &= " (أول 500؛ اضغط بحث تاني لعرض الكل)"
            End If
        End If
        LblCount.Text = statusText
    End Sub

    ''' <summary>
    ''' Rows.Clear is only allowed on an unbound grid, so a bound grid is emptied by dropping its
    ''' DataSource instead.
    ''' </summary>
    Private Sub ClearCustomerGrid()
        If dgw.DataSource IsNot Nothing Then
            dgw.DataSource = Nothing
        Else
            dgw.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Colors only the balance column at index 3. The sign comes from the hidden decimal column
    ''' because FormatCustomerBalance prints a negative balance without its minus sign. For example,
    ''' -25.5 shows as 25.50 in dark red, 25.5 shows as 25.50 plus the suffix in dark green, and 0
    ''' shows as 0.00 in black.
    ''' </summary>
    Private Sub dgw_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles dgw.CellFormatting
        If e.RowIndex < 0 OrElse e.ColumnIndex <> 3 OrElse e.ColumnIndex >= dgw.Columns.Count Then Return

        Dim rowView = TryCast(dgw.Rows(e.RowIndex).DataBoundItem, DataRowView)
        ' Skips rows that are not bound to a DataRowView, and tables without the hidden balance
        ' column.
        If rowView Is Nothing OrElse Not rowView.Row.Table.Columns.Contains(CustomerBalanceValueColumn) Then Return

        Dim balanceValue As Decimal = Convert.ToDecimal(rowView(CustomerBalanceValueColumn))
        e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        e.CellStyle.SelectionForeColor = Color.White
        If balanceValue < 0 Then
            e.CellStyle.ForeColor = Color.DarkRed
            e.CellStyle.SelectionBackColor = Color.Firebrick
        ElseIf balanceValue > 0 Then
            e.CellStyle.ForeColor = Color.DarkGreen
            e.CellStyle.SelectionBackColor = Color.SeaGreen
        Else
            e.CellStyle.ForeColor = Color.Black
            e.CellStyle.SelectionBackColor = SystemColors.Highlight
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the row passes all three local tests. The search text must be a
    ''' case-insensitive substring of the code, the name, the contact number, or the address, city
    ''' and state joined by spaces. An empty text, an empty sub-type list or an empty classification
    ''' disables its test.
    ''' </summary>
    Private Function CustomerRowMatchesFilter(ByVal row As DataRow, ByVal searchText As String, ByVal selectedSubTypes As List(Of String), ByVal selectedClassification As String) As Boolean
        If row Is Nothing Then Return False

        Dim customerIdValue As String = row("CustomerID").ToString()
        Dim customerNameValue As String = row("CustomerName").ToString()
        Dim contactValue As String = row("ContactNo").ToString()
        Dim addressText As String = String.Join(" ",
            row("Address").ToString(),
            row("City").ToString(),
            row("State").ToString()).Trim()
        Dim customerTypeValue As String = row("CustomerSubType").ToString().Trim()
        ' Normalized like the filter value, so a blank or unknown stored class compares as D.
        Dim customerClassificationValue As String = NormalizeCustomerClassification(row("CustomerClassification").ToString())

        If searchText <> "" Then
            If customerIdValue.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 AndAlso
               customerNameValue.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 AndAlso
               contactValue.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 AndAlso
               addressText.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 Then
                Return False
            End If
        End If

        If selectedSubTypes IsNot Nothing AndAlso selectedSubTypes.Count > 0 Then
            If Not selectedSubTypes.Any(Function(value) String.Equals(value, customerTypeValue, StringComparison.OrdinalIgnoreCase)) Then
                Return False
            End If
        End If

        If selectedClassification <> "" AndAlso Not String.Equals(customerClassificationValue, selectedClassification, StringComparison.OrdinalIgnoreCase) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns an empty string when nothing is selected or when the literal compared below is
    ''' selected; every caller treats that as no classification filter. Any other item passes
    ''' through NormalizeCustomerClassification, so an item outside A to D filters as D.
    ''' </summary>
    Private Function GetSelectedCustomerClassificationFilter() As String
        If cmbCustomerClassificationFilter Is Nothing OrElse cmbCustomerClassificationFilter.SelectedItem Is Nothing Then Return ""

        Dim classificationText As String = cmbCustomerClassificationFilter.SelectedItem.ToString().Trim()
        If String.Equals(classificationText, "الكل", StringComparison.OrdinalIgnoreCase) Then Return ""
        Return NormalizeCustomerClassification(classificationText)
    End Function

    ''' <summary>
    ''' Trims and upper-cases the value, then keeps only A, B, C or D: " b " gives B, while "", "X"
    ''' or Nothing give D.
    ''' </summary>
    Private Function NormalizeCustomerClassification(ByVal value As String) As String
        Dim normalized As String = If(value, "").Trim().ToUpperInvariant()
        If normalized = "A" OrElse normalized = "B" OrElse
           normalized = "C" OrElse normalized = "D" Then
            Return normalized
        End If
        Return "D"
    End Function

    ''' <summary>
    ''' Counts INFORMATION_SCHEMA rows for a column of that trimmed name on a table named Customer,
    ''' using the caller's open connection; it returns False when there is no connection or the name
    ''' is blank.
    ''' </summary>
    Private Function CustomerTableHasColumn(ByVal connection As SqlClient.SqlConnection, ByVal columnName As String) As Boolean
        If connection Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then Return False

        Using cmd As New SqlClient.SqlCommand("SELECT COUNT(1) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Customer' AND COLUMN_NAME=@ColumnName", connection)
            cmd.Parameters.AddWithValue("@ColumnName", columnName.Trim())
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Database nulls become empty text, parseable values are reformatted as dd/MM/yyyy HH:mm, and
    ''' anything else is shown unchanged.
    ''' </summary>
    Private Function FormatWhatsAppLastSent(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        Dim lastSentAt As Date
        If Date.TryParse(value.ToString(), lastSentAt) Then
            Return lastSentAt.ToString("dd/MM/yyyy HH:mm")
        End If

        Return value.ToString()
    End Function

    ''' <summary>
    ''' Same conversion as FormatWhatsAppLastSent, applied to CreatedAt and UpdatedAt.
    ''' </summary>
    Private Function FormatAuditDate(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""

        Dim auditDate As Date
        If Date.TryParse(value.ToString(), auditDate) Then
            Return auditDate.ToString("dd/MM/yyyy HH:mm")
        End If

        Return value.ToString()
    End Function

    ''' <summary>
    ''' A negative balance shows its absolute amount with two decimals (-12.5 gives 12.50), a
    ''' positive one gets the suffix after the amount, and zero is 0.00; the sign is kept separately
    ''' in the hidden balance column.
    ''' </summary>
    Private Function FormatCustomerBalance(ByVal balanceValue As Decimal) As String
        If balanceValue < 0 Then
            Return Math.Abs(balanceValue).ToString("0.00")
        ElseIf balanceValue > 0 Then
            Return balanceValue.ToString("0.00") & " ليه"
        Else
            Return "0.00"
        End If
    End Function

    ''' <summary>
    ''' Applies the same sign-based colors as dgw_CellFormatting, but to a cell's own Style rather
    ''' than to the per-paint CellStyle.
    ''' </summary>
    Private Sub ApplyBalanceCellStyle(ByVal cell As DataGridViewCell, ByVal balanceValue As Decimal)
        If cell Is Nothing Then Return

        cell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        cell.Style.SelectionForeColor = Color.White

        If balanceValue < 0 Then
            cell.Style.ForeColor = Color.DarkRed
            cell.Style.SelectionBackColor = Color.Firebrick
        ElseIf balanceValue > 0 Then
            cell.Style.ForeColor = Color.DarkGreen
            cell.Style.SelectionBackColor = Color.SeaGreen
        Else
            cell.Style.ForeColor = Color.Black
            cell.Style.SelectionBackColor = SystemColors.Highlight
        End If
    End Sub

    ''' <summary>
    ''' Handles the form's Load event. If the schema check fails the form closes; otherwise the grid
    ''' starts empty and nothing is read until a search.
    ''' </summary>
    Private Sub frmLogs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Using OpenPerfTrace.StepTimer("Customers", "open: customer schema")
            If Not DatabaseUpgradeHelper.EnsureCustomerSchema(cs) Then
                Me.Close()
                Return
            End If
        End Using

        customerListTable = Nothing
        ClearCustomerGrid()
        LblCount.Text = "عدد العملاء: 0"
        customersLoadedOnce = False
    End Sub

    ''' <summary>
    ''' Draws a 1-based row number in the row header, 15 pixels from the row's left edge and
    ''' centered vertically using the measured text height. Because it follows the displayed index,
    ''' numbers change after every sort or filter.
    ''' </summary>
    Private Sub dgw_RowPostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowPostPaintEventArgs) Handles dgw.RowPostPaint
        Dim strRowNumber = (e.RowIndex + 1).ToString
        Dim sizeOfString As SizeF
        sizeOfString = e.Graphics.MeasureString(strRowNumber, Me.Font)
        Dim b As Brush = SystemBrushes.ControlText
        e.Graphics.DrawString(strRowNumber, Me.Font, b, e.RowBounds.Location.X + 15, e.RowBounds.Location.Y + ((e.RowBounds.Height - sizeOfString.Height) / 2))
    End Sub

    Private Sub txtCustomerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCustomerName.TextChanged

    End Sub

    ''' <summary>
    ''' Suppressing the key press keeps the Enter from reaching the text box. The search then runs
    ''' through PerformClick, so it takes the same path as a button click.
    ''' </summary>
    Private Sub CustomerSearchTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode <> Keys.Enter Then Return

        e.SuppressKeyPress = True
        btbSearch.PerformClick()
    End Sub

    ''' <summary>
    ''' Returns the form to its unloaded state: it clears the text boxes and the cache, resets the
    ''' cap flag and loaded key so the next load counts as a first load, and selects the first
    ''' classification item. The sub-type checkboxes and the current sort are kept.
    ''' </summary>
    Sub Reset()
        txtCustomerName.Text = ""
        txtContactNo.Text = ""
        cmbCustomerClassificationFilter.SelectedIndex = 0
        customerListTable = Nothing
        customersLoadedOnce = False
        _customerResultLimited = False
        _loadedFilterKey = Nothing
        ClearCustomerGrid()
        LblCount.Text = "عدد العملاء: 0"
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click

        Reset()
    End Sub

    Private Sub txtContactNo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtContactNo.TextChanged

    End Sub

    ''' <summary>
    ''' A filter change reruns only the local pass over the cache; with nothing loaded it does
    ''' nothing.
    ''' </summary>
    Private Sub CustomerTypeFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCustomerTypeIndividual.CheckedChanged, chkCustomerTypePharmacy.CheckedChanged, chkCustomerTypeCompany.CheckedChanged, chkCustomerTypeInsurance.CheckedChanged
        If customerListTable IsNot Nothing Then ApplyCustomerFilter()
    End Sub

    Private Sub cmbCustomerClassificationFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCustomerClassificationFilter.SelectedIndexChanged
        If customerListTable IsNot Nothing Then ApplyCustomerFilter()
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ExportExcel(dgw)
    End Sub

    ''' <summary>
    ''' Uses the default frmCustomer instance, resets it for a new entry and reloads the list when
    ''' the dialog closes, whatever its result.
    ''' </summary>
    Private Sub btnAddCustomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddCustomer.Click
        frmCustomer.lblUser.Text = FinanceRuntimeContext.LoggedInUserId
        frmCustomer.Reset()
        frmCustomer.ShowDialog()
        Getdata()
    End Sub

    Private Sub btnEditCustomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditCustomer.Click
        OpenSelectedCustomerForEdit()
    End Sub

    Private Sub dgw_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgw.CellDoubleClick
        If e.RowIndex < 0 Then Return
        OpenCustomerForEdit(Convert.ToString(dgw.Rows(e.RowIndex).Cells("Column2").Value))
    End Sub

    ''' <summary>
    ''' A right-click selects just the clicked row and moves the current cell there, so context-menu
    ''' actions, which read the first selected row, act on it.
    ''' </summary>
    Private Sub dgw_CellMouseDown(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgw.CellMouseDown
        If e.RowIndex < 0 Then Exit Sub
        If e.Button <> MouseButtons.Right Then Exit Sub

        dgw.ClearSelection()
        dgw.Rows(e.RowIndex).Selected = True
        If e.ColumnIndex >= 0 Then dgw.CurrentCell = dgw.Rows(e.RowIndex).Cells(e.ColumnIndex)
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips the direction, while another column starts ascending.
    ''' The sort applies only to the cached rows and stays in effect across later reloads.
    ''' </summary>
    Private Sub dgw_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles dgw.ColumnHeaderMouseClick
        If e.ColumnIndex < 0 OrElse dgw Is Nothing OrElse e.ColumnIndex >= dgw.Columns.Count Then Return

        Dim dataPropertyName = GetCustomerDataColumnNameForGridColumn(dgw.Columns(e.ColumnIndex).Name)
        If dataPropertyName = "" Then Return

        If String.Equals(currentSortColumnName, dataPropertyName, StringComparison.OrdinalIgnoreCase) Then
            currentSortDirection = If(currentSortDirection = SqlClient.SortOrder.Ascending,
                SqlClient.SortOrder.Descending,
                SqlClient.SortOrder.Ascending)
        Else
            currentSortColumnName = dataPropertyName
            currentSortDirection = SqlClient.SortOrder.Ascending
        End If

        ApplyCustomerFilter()
    End Sub

    ''' <summary>
    ''' The filter inputs are read here on the UI thread before Task.Run, so the background load
    ''' receives plain values.
    ''' </summary>
    Private Async Sub btbSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btbSearch.Click
        ' A click during a running search is ignored; the flag is cleared in Finally.
        If isCustomerSearchRunning Then Exit Sub

        Dim searchText = If(txtCustomerName.Text, "").Trim()
        Dim selectedSubTypes = GetSelectedCustomerSubTypes()
        Dim selectedClassification = GetSelectedCustomerClassificationFilter()

        isCustomerSearchRunning = True
        btbSearch.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try
            ' The version and the filter key are captured before the await. The result is applied
            ' only if the form still exists and no version bump happened meanwhile, so an older
            ' search never overwrites a newer one.
            Dim searchVersion As Integer = _customerSearchVersion
            Dim partyFilterKey As String = CurrentCustomerFilterKey()
            Dim isAutomaticSearch As Boolean = _lookupTrigger IsNot Nothing AndAlso _lookupTrigger.IsAutomatic
            ' This flag is limitResults. Automatic searches, changed filters and any search after
            ' a complete load take the capped read; only a manual search repeated with the same
            ' filter after a full capped page reads every match. For example, a first manual
            ' search returns 500 rows and sets _customerResultLimited, and pressing search again
            ' with the same key gives False and reads all rows. The flag then becomes False, so
            ' the next press is capped again.
            Dim forceRefresh As Boolean = isAutomaticSearch OrElse
                Not _customerResultLimited OrElse
                Not String.Equals(_loadedFilterKey, partyFilterKey, StringComparison.Ordinal)
            ' One background task runs one read-only SELECT; it performs no UI
            ' access and rendering stays on the UI thread.
            Dim loadedCustomers = Await Task.Run(
                Function() LoadCustomersFromDatabase(
                    searchText,
                    selectedSubTypes,
                    selectedClassification,
                    forceRefresh))

            ' The key, cap flag and cache are updated together so that ApplyCustomerFilter and the
            ' count line see a consistent state.
            If Not IsDisposed AndAlso Not Disposing AndAlso searchVersion = _customerSearchVersion Then
                _loadedFilterKey = partyFilterKey
                _customerResultLimited = forceRefresh AndAlso
                    Not (loadedCustomers.Rows.Count < CustomerPageSize)
                customerListTable = loadedCustomers
                ApplyCustomerFilter()
                customersLoadedOnce = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Cleared even when the result was discarded, so the next search is not blocked;
            ' controls are touched only while the form still exists.
            isCustomerSearchRunning = False
            If Not IsDisposed AndAlso Not Disposing Then
                Me.Cursor = Cursors.Default
                btbSearch.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the welcome message for the selected customer. The code comes from Column2, a prior
    ''' send asks for confirmation, and the session must be ready. On success both the bound row and
    ''' the cached rows are updated, so later filtering or sorting keeps the new count without a
    ''' reload.
    ''' </summary>
    Private Async Sub mnuSendCustomerWhatsApp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuSendCustomerWhatsApp.Click
        Try
            Dim row = GetSelectedCustomerGridRow()
            If row Is Nothing Then
                MessageBox.Show("الرجاء اختيار عميل أولاً", "واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim customerCode As String = Convert.ToString(row.Cells("Column2").Value).Trim()
            If customerCode = "" Then
                MessageBox.Show("تعذر تحديد كود العميل المحدد", "واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' A row counts as already sent when its displayed send count is positive or, failing
            ' that, when its Column7 cell reads "whats" in any letter case.
            Dim alreadySent As Boolean = False
            If dgw.Columns.Contains("WhatsAppSendCountDisplay") Then
                alreadySent = CInt(Val(row.Cells("WhatsAppSendCountDisplay").Value)) > 0
            End If
            If Not alreadySent AndAlso dgw.Columns.Contains("Column7") Then
                alreadySent = String.Equals(Convert.ToString(row.Cells("Column7").Value).Trim(), "whats", StringComparison.OrdinalIgnoreCase)
            End If
            If alreadySent Then
                Dim resend = MessageBox.Show(BuildCustomerWhatsAppResendPrompt(customerCode), "واتساب", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If resend <> DialogResult.Yes Then Exit Sub
            End If

            Dim isReady = Await WhatsAppHelper.IsSessionReadyForSendAsync()
            If Not isReady Then
                MessageBox.Show("الواتساب غير متصل أو غير جاهز للإرسال", "واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Dim sent As Boolean = Await WhatsAppHelper.SendWelcomeWhatsAppAfterSaveAsync(customerCode)
            If sent Then
                ' The displayed row and the cached row are updated; the grid is not reloaded.
                UpdateCustomerWhatsAppTrackingDisplay(row)
                If customerListTable IsNot Nothing Then
                    ' Every cached row whose trimmed code matches ordinally is updated. The cache
                    ' stores a DateTime here, while the display row holds formatted text.
                    For Each cachedRow As DataRow In customerListTable.Rows
                        If String.Equals(Convert.ToString(cachedRow("CustomerID")).Trim(), customerCode, StringComparison.Ordinal) Then
                            cachedRow("WhatsAppSendCount") = CInt(Val(cachedRow("WhatsAppSendCount").ToString())) + 1
                            cachedRow("WhatsAppLastSentAt") = Date.Now
                        End If
                    Next
                End If
                MessageBox.Show("تم إرسال رسالة واتساب بنجاح", "واتساب", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("تعذر إرسال رسالة واتساب", "واتساب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WhatsApp Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
