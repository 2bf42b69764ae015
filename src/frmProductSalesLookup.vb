' Runs the product lookup dialog for a sales screen. It searches products by name or code,
' barcode, category, price range and stock state, and lists them in the grid with the stock that
' has not expired. For the selected row it shows units, expiry batches and stock, then sends the
' chosen product to a frmPOS. Load checks the schema, fills the category list, applies the stock
' filter and then sets _searchUiReady. Searches go through SearchProducts and FillGrid, which
' store a ProductLookupItemData in each row's Tag. Selection changes rebuild the detail fields
' through UpdateSelectionDetails, while _isUpdatingSelectionUi mutes combo-box events as the
' combos are refilled.
Imports System.Data.SqlClient

Public Class frmProductSalesLookup
    ''' <summary>
    ''' Snapshot of one result row, kept in DataGridViewRow.Tag and read back through
    ''' GetLookupItemData. _detailsShownFor compares these objects by reference, so a new search
    ''' creates new instances and forces the details to reload even for the same product.
    ''' </summary>
    Private Class ProductLookupItemData
        Public Property ProductId As Integer
        Public Property ProductCode As String = ""
        Public Property ProductNameEn As String = ""
        Public Property ProductNameAr As String = ""
        Public Property Barcode As String = ""
        ''' <summary>
        ''' Set by LoadExpiryOptions and ConfirmCurrentSelectionCore when the expiry balances came
        ''' from the product-wide query instead of the barcode-exact one. When it is True, the
        ''' barcode sent to the sales form is blank.
        ''' </summary>
        Public Property UseProductWideStock As Boolean
        Public Property CostPrice As Decimal
        Public Property SellingPrice As Decimal
        Public Property SellingPrice2 As Decimal
        Public Property DiscountPer As Decimal
        Public Property VATPer As Decimal
        ''' <summary>
        ''' Already converted into the SalesLookup display unit by ConvertLookupQtyForDisplay, so it
        ''' is not the base quantity that the SQL summed.
        ''' </summary>
        Public Property CurrentQty As Decimal
        Public Property ExpiryDateText As String = ""
    End Class

    ''' <summary>
    ''' Built in the constructor. Its IsAutomatic flag decides whether a search is capped to
    ''' DefaultInitialRows and whether FillGrid adds the capped-results note.
    ''' </summary>
    Private _lookupTrigger As LookupSearchTrigger
    ''' <summary>
    ''' Runs the grid query asynchronously. HasActiveQuery stops FillGrid from re-enabling the grid
    ''' while a newer query is still running.
    ''' </summary>
    Private ReadOnly _lookupQuery As New LookupQuerySession()
    ''' <summary>
    ''' The three shared flags, guarded by _lookupInitSyncRoot, make each schema step run once per
    ''' process rather than once per dialog instance.
    ''' </summary>
    Private Shared _productArabicSchemaEnsured As Boolean = False
    Private Shared _productShortCodeSchemaEnsured As Boolean = False
    Private Shared _categoryRelationshipSchemaEnsured As Boolean = False
    Private Shared ReadOnly _lookupInitSyncRoot As New Object()
    ''' <summary>
    ''' Nothing means the Registration table has not been probed yet. Once set, the answer is reused
    ''' for every search on this instance.
    ''' </summary>
    Private _registrationHasIdColumn As Boolean?
    Private _warehouseFilterId As Integer? = Nothing
    Private _warehouseFilterName As String = ""
    ''' <summary>
    ''' Stays False until Load finishes, and ResetLookup clears it briefly. It is handed to the
    ''' search trigger as its readiness check and also gates StockFilter_CheckedChanged.
    ''' </summary>
    Private _searchUiReady As Boolean = False
    ''' <summary>
    ''' True while the unit and expiry combos are being rebuilt, so their SelectedIndexChanged
    ''' handlers and UpdateCalculatedSelectionFields do not recalculate on half-loaded data.
    ''' </summary>
    Private _isUpdatingSelectionUi As Boolean = False
    ''' <summary>
    ''' Set by ResetLookup(True) when the window handle does not exist yet. The Shown handler clears
    ''' it and runs the deferred search.
    ''' </summary>
    Private _initialLoadPending As Boolean = False
    ''' <summary>
    ''' Read from settings on every Shown. It only applies when no TargetSalesForm is set.
    ''' </summary>
    Private _keepOpenAfterSelection As Boolean = False
    ''' <summary>
    ''' When set, this mode overrides the configured default stock filter the next time
    ''' ApplyDefaultStockFilterFromConfig runs.
    ''' </summary>
    Private _forcedStockFilterMode As ProductStockFilterMode? = Nothing
    ''' <summary>
    ''' Set when Enter is pressed in txtSearch. FillGrid uses it to move focus into the grid, then
    ''' clears it after every fill.
    ''' </summary>
    Private _focusGridAfterSearch As Boolean = False
    ''' <summary>
    ''' Holds the item whose units, expiries and stock are on screen. Repeated selection events for
    ''' the same row return early instead of reloading from the database.
    ''' </summary>
    Private _detailsShownFor As ProductLookupItemData = Nothing
    Private _productSearchLanguage As Integer = 2
    ''' <summary>
    ''' Row cap used for unfiltered or automatic searches. The note that FillGrid appends to
    ''' lblProductCount spells the same number as literal text.
    ''' </summary>
    Private Const DefaultInitialRows As Integer = 500
    Private Const AllCategoriesText As String = "الكل"
    ''' <summary>
    ''' Shared across dialog instances and filled on first use only, so categories added later do
    ''' not appear until the process restarts.
    ''' </summary>
    Private Shared _cachedCategoryNames As List(Of String) = Nothing

    ''' <summary>
    ''' Wires the trigger to SearchProducts, to the readiness flag, to the four filter boxes and the
    ''' search button, and to the query session's Invalidate method.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _lookupTrigger = New LookupSearchTrigger(
            Me,
            Sub() SearchProducts(),
            Function() _searchUiReady,
            New TextBoxBase() {txtSearch, txtBarcode, txtfromprice, txttoprice},
            btnSearch,
            AddressOf _lookupQuery.Invalidate)
    End Sub

    ''' <summary>
    ''' When set, the selection goes to this form and the dialog always closes after confirming.
    ''' When Nothing, ConfirmCurrentSelectionCore falls back to frmPOS.GetActiveSalesForm and shows
    ''' that form.
    ''' </summary>
    Public Property TargetSalesForm As frmPOS

    ''' <summary>
    ''' A missing or non-positive id becomes Nothing, for example 0 turns into all warehouses, and a
    ''' Nothing name becomes "". Only the caption changes now; the next search and balance reads
    ''' pick up the new filter.
    ''' </summary>
    Public Sub SetWarehouseFilterContext(warehouseId As Integer?, warehouseName As String)
        _warehouseFilterId = If(warehouseId.HasValue AndAlso warehouseId.Value > 0, warehouseId, Nothing)
        _warehouseFilterName = If(warehouseName, "").Trim()
        UpdateWarehouseCaption()
    End Sub

    Public Sub ClearWarehouseFilterContext()
        _warehouseFilterId = Nothing
        _warehouseFilterName = ""
        UpdateWarehouseCaption()
    End Sub

    ''' <summary>
    ''' Returns every filter and detail field to its default state. A search runs now only if
    ''' reloadData is True and the handle exists; otherwise the search waits for Shown.
    ''' </summary>
    Public Sub ResetLookup(Optional reloadData As Boolean = False)
        txtSearch.Clear()
        txtBarcode.Clear()
        txtfromprice.Clear()
        txttoprice.Clear()
        ' Readiness is dropped while the default stock filter is reapplied so the checkbox handler
        ' ignores those programmatic changes, then the previous state is restored.
        Dim previousReadyState = _searchUiReady
        _searchUiReady = False
        ApplyDefaultStockFilterFromConfig()
        _searchUiReady = previousReadyState

        ' Falls back to the first item when the All entry is missing, and leaves the selection
        ' alone when the combo is empty.
        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If

        txtQty.Text = "1"
        ClearDetails()
        UpdateWarehouseCaption()

        _initialLoadPending = reloadData
        If reloadData AndAlso Me.IsHandleCreated Then
            SearchProducts()
        End If
    End Sub

    ''' <summary>
    ''' Only records the mode. The checkboxes change at the next Load or ResetLookup.
    ''' </summary>
    Public Sub ForceInStockOnlyFilter()
        _forcedStockFilterMode = ProductStockFilterMode.InStockOnly
    End Sub

    Public Sub ClearForcedStockFilter()
        _forcedStockFilterMode = Nothing
    End Sub

    ''' <summary>
    ''' If the category schema step fails, Load stops early and _searchUiReady stays False. The
    ''' grid, categories and stock filter are then left unconfigured and no searches run.
    ''' </summary>
    Private Sub frmProductSalesLookup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not EnsureLookupPrerequisites() Then
            Return
        End If
        dgw.MultiSelect = False
        dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgw.RightToLeft = RightToLeft.Yes
        LoadCategoryFilter()
        ApplyDefaultStockFilterFromConfig()
        ' Readiness is set only after the filters are populated, so their change events during
        ' setup are ignored.
        _searchUiReady = True
        UpdateWarehouseCaption()
        FocusSearchBox()
    End Sub

    ''' <summary>
    ''' Re-reads the search-language setting whenever the box gains focus. The KeyDown handler below
    ''' passes this cached value on to AppRuntimeSettings.
    ''' </summary>
    Private Sub ProductSearch_Enter(sender As Object, e As EventArgs) Handles txtSearch.Enter
        _productSearchLanguage = AppRuntimeSettings.GetProductSearchLanguage()
    End Sub

    Private Sub ProductSearch_LanguageKeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        AppRuntimeSettings.HandleProductSearchKey(txtSearch, e, _productSearchLanguage)
    End Sub

    ''' <summary>
    ''' Runs after the form is visible so that focus and any deferred first search happen on a live
    ''' window.
    ''' </summary>
    Private Sub frmProductSalesLookup_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        _keepOpenAfterSelection = AppRuntimeSettings.GetSalesLookupKeepOpenAfterSelection()
        FocusSearchBox()
        If _initialLoadPending Then
            _initialLoadPending = False
            SearchProducts()
        End If
    End Sub

    ''' <summary>
    ''' Serialises the schema steps across instances with a shared lock. The Arabic-name and
    ''' short-code steps are marked done once they have run, because their helpers report errors
    ''' themselves. Only the category-relationship step can make this return False, and in that case
    ''' its flag stays unset so a later open tries again.
    ''' </summary>
    Private Function EnsureLookupPrerequisites() As Boolean
        SyncLock _lookupInitSyncRoot
            If Not _productArabicSchemaEnsured Then
                EnsureProductArabicNameSchema()
                _productArabicSchemaEnsured = True
            End If
            If Not _productShortCodeSchemaEnsured Then
                EnsureProductShortCodeSchema()
                _productShortCodeSchemaEnsured = True
            End If
            If Not _categoryRelationshipSchemaEnsured Then
                If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(ModCS.cs, True) Then
                    Return False
                End If
                _categoryRelationshipSchemaEnsured = True
            End If
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Adds the nullable product_name_ar column when INFORMATION_SCHEMA reports none. The search
    ''' SQL reads that column for ProductNameAr and the term filter. Errors are shown in a message
    ''' box and not rethrown.
    ''' </summary>
    Private Sub EnsureProductArabicNameSchema()
        Try
            Using cnn As New SqlConnection(cs)
                cnn.Open()
                Dim countSql = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='product_name_ar'"
                Using countCmd As New SqlCommand(countSql, cnn)
                    ' Val turns the COUNT result into a number. Any value other than 0 is treated
                    ' as the column being present.
                    Dim exists = CInt(Val(countCmd.ExecuteScalar()))
                    If exists = 0 Then
                        Using alterCmd As New SqlCommand("ALTER TABLE Product ADD product_name_ar NVARCHAR(200) NULL", cnn)
                            alterCmd.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the Arabic-name check, for the ShortCode column that the term and barcode
    ''' filters match against.
    ''' </summary>
    Private Sub EnsureProductShortCodeSchema()
        Try
            Using cnn As New SqlConnection(cs)
                cnn.Open()
                Dim countSql = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='ShortCode'"
                Using countCmd As New SqlCommand(countSql, cnn)
                    Dim exists = CInt(Val(countCmd.ExecuteScalar()))
                    If exists = 0 Then
                        Using alterCmd As New SqlCommand("ALTER TABLE Product ADD ShortCode NVARCHAR(100) NULL", cnn)
                            alterCmd.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Probes once per instance. Any exception caches False, so the join then uses the UserID
    ''' column and is not probed again.
    ''' </summary>
    Private Function RegistrationHasIdColumn() As Boolean
        If _registrationHasIdColumn IsNot Nothing Then
            Return _registrationHasIdColumn.Value
        End If

        Try
            Using cnn As New SqlConnection(cs)
                cnn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Registration' AND COLUMN_NAME='ID'", cnn)
                    _registrationHasIdColumn = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            _registrationHasIdColumn = False
        End Try

        Return _registrationHasIdColumn.Value
    End Function

    ''' <summary>
    ''' TRY_CONVERT turns non-numeric key values into NULL, which match no employee instead of
    ''' making the whole query fail. The surrounding spaces let the fragment be concatenated
    ''' directly.
    ''' </summary>
    Private Function GetRegistrationJoinSql() As String
        If RegistrationHasIdColumn() Then
            Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.ID) = p.EmployeeId "
        End If

        Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.UserID) = p.EmployeeId "
    End Function

    ''' <summary>
    ''' Uses the joined Category table's name when present, otherwise the SubCategory row's Category
    ''' text. It is trimmed so it compares equal to the trimmed names that LoadCategoryFilter puts
    ''' in the combo.
    ''' </summary>
    Private Function GetResolvedCategorySqlExpression() As String
        Return "LTRIM(RTRIM(ISNULL(c.CategoryName, sc.Category)))"
    End Function

    ''' <summary>
    ''' With an id and a name it returns the name. With an id but an empty name it returns the
    ''' digits, so id 7 shows as "7". With no filter it returns AllCategoriesText.
    ''' </summary>
    Private Function GetWarehouseFilterCaption() As String
        If _warehouseFilterId IsNot Nothing AndAlso _warehouseFilterId.Value > 0 Then
            If _warehouseFilterName <> "" Then
                Return _warehouseFilterName
            End If
            Return _warehouseFilterId.Value.ToString()
        End If

        Return AllCategoriesText
    End Function

    ''' <summary>
    ''' If both boxes are somehow checked, out-of-stock wins because it is tested first.
    ''' </summary>
    Private Function GetSelectedStockFilterMode() As ProductStockFilterMode
        If chkOutOfStock.Checked Then
            Return ProductStockFilterMode.OutOfStockOnly
        End If
        If chkInStock.Checked Then
            Return ProductStockFilterMode.InStockOnly
        End If
        Return ProductStockFilterMode.AllProducts
    End Function

    ''' <summary>
    ''' Produces the same three clauses as GetGroupedProductStockHavingSql below.
    ''' </summary>
    Private Function GetBillingLookupHavingSql() As String
        Select Case GetSelectedStockFilterMode()
            Case ProductStockFilterMode.InStockOnly
                Return " HAVING CAST(ISNULL(SUM(CASE WHEN sm.ExpiryDate IS NULL OR sm.ExpiryDate >= @todayMonthStart THEN sm.SignedQty ELSE 0 END), 0) AS DECIMAL(18,4)) > 0 "
            Case ProductStockFilterMode.OutOfStockOnly
                Return " HAVING CAST(ISNULL(SUM(CASE WHEN sm.ExpiryDate IS NULL OR sm.ExpiryDate >= @todayMonthStart THEN sm.SignedQty ELSE 0 END), 0) AS DECIMAL(18,4)) <= 0 "
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Filters the grouped movement sum. Only movements with no expiry, or an expiry on or after
    ''' the first of the current month, count. Because ISNULL turns a product with no movements into
    ''' 0, such products pass the out-of-stock filter (&lt;= 0) and fail the in-stock filter (&gt;
    ''' 0). AllProducts adds no HAVING.
    ''' </summary>
    Private Function GetGroupedProductStockHavingSql() As String
        Select Case GetSelectedStockFilterMode()
            Case ProductStockFilterMode.InStockOnly
                Return " HAVING CAST(ISNULL(SUM(CASE WHEN sm.ExpiryDate IS NULL OR sm.ExpiryDate >= @todayMonthStart THEN sm.SignedQty ELSE 0 END), 0) AS DECIMAL(18,4)) > 0 "
            Case ProductStockFilterMode.OutOfStockOnly
                Return " HAVING CAST(ISNULL(SUM(CASE WHEN sm.ExpiryDate IS NULL OR sm.ExpiryDate >= @todayMonthStart THEN sm.SignedQty ELSE 0 END), 0) AS DECIMAL(18,4)) <= 0 "
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Any config value other than the two explicit options maps to AllProducts.
    ''' </summary>
    Private Function ConvertConfigStockFilterMode(value As ProductLookupDefaultStockFilterOption) As ProductStockFilterMode
        Select Case value
            Case ProductLookupDefaultStockFilterOption.InStockOnly
                Return ProductStockFilterMode.InStockOnly
            Case ProductLookupDefaultStockFilterOption.OutOfStockOnly
                Return ProductStockFilterMode.OutOfStockOnly
            Case Else
                Return ProductStockFilterMode.AllProducts
        End Select
    End Function

    ''' <summary>
    ''' A Date value prints as MM/yyyy. Text is parsed with the current culture, and text that
    ''' cannot be parsed is returned trimmed as it came. Null and DBNull give "".
    ''' </summary>
    Private Function FormatLookupExpiryDate(value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return ""
        End If
        If TypeOf value Is Date Then
            Return DirectCast(value, Date).ToString("MM/yyyy")
        End If
        Dim text = value.ToString().Trim()
        If text = "" Then
            Return ""
        End If
        Dim parsedDate As Date
        If Date.TryParse(text, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy")
        End If
        Return text
    End Function

    Private Function ConvertLookupQtyForDisplay(productId As Integer, baseQty As Decimal) As Decimal
        Return ProductUnitHelper.ConvertBaseQtyForDisplay(productId, baseQty, ProductUnitHelper.StockDisplayContext.SalesLookup)
    End Function

    ''' <summary>
    ''' The first call loads trimmed, non-empty category names in sorted order into the shared
    ''' cache. Later calls only rebuild the combo. If the load throws, the cache stays Nothing and
    ''' the next open queries again.
    ''' </summary>
    Private Sub LoadCategoryFilter()
        Try
            Dim categoryNames = _cachedCategoryNames
            If categoryNames Is Nothing Then
                categoryNames = New List(Of String)()
                Using cnn As New SqlConnection(cs)
                    cnn.Open()
                    Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CategoryName)) FROM Category WHERE LTRIM(RTRIM(CategoryName))<>'' ORDER BY LTRIM(RTRIM(CategoryName))", cnn)
                        Using row As SqlDataReader = cmd.ExecuteReader()
                            While row.Read
                                categoryNames.Add(row(0).ToString)
                            End While
                        End Using
                    End Using
                End Using
                _cachedCategoryNames = categoryNames
            End If

            ' BeginUpdate and EndUpdate batch the item changes so the combo repaints once.
            cmbCategoryFilter.BeginUpdate()
            cmbCategoryFilter.Items.Clear()
            cmbCategoryFilter.Items.Add(AllCategoriesText)
            For Each categoryName In categoryNames
                cmbCategoryFilter.Items.Add(categoryName)
            Next
            cmbCategoryFilter.EndUpdate()

            If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
                cmbCategoryFilter.SelectedItem = AllCategoriesText
            ElseIf cmbCategoryFilter.Items.Count > 0 Then
                cmbCategoryFilter.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Canonical key for expiry batches. Month formats are tried first with the invariant culture,
    ''' so 3-yyyy becomes 03/yyyy. Any other culture-parsable date is reduced to its month. Empty
    ''' gives "", and unparseable text comes back trimmed, so keys built here compare equal across
    ''' lists.
    ''' </summary>
    Private Function NormalizeExpiryText(value As Object) As String
        Dim text = If(value, "").ToString().Trim()
        If text = "" Then
            Return ""
        End If

        Dim parsedDate As Date
        If Date.TryParseExact(text, {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
        If Date.TryParse(text, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If

        Return text
    End Function

    ''' <summary>
    ''' Maps expiry text to the first day of its month for balance queries. Empty or unparseable
    ''' text gives DBNull, so both read like a batch with no expiry.
    ''' </summary>
    Private Function ExpiryTextToDbValue(value As Object) As Object
        Dim normalizedText = NormalizeExpiryText(value)
        If normalizedText = "" Then
            Return DBNull.Value
        End If

        Dim parsedDate As Date
        If Date.TryParseExact(normalizedText, {"MM/yyyy", "M/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
            Return New Date(parsedDate.Year, parsedDate.Month, 1)
        End If
        If Date.TryParse(normalizedText, parsedDate) Then
            Return New Date(parsedDate.Year, parsedDate.Month, 1)
        End If
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' The combo's value wins when it parses to an integer from 1 to 3. Otherwise the helper's
    ''' default SalesLookup level for the selected row's product is used, or for an empty unit info
    ''' when no row is selected.
    ''' </summary>
    Private Function GetSelectedUnitLevel() As Integer
        Dim item = GetLookupItemData(GetSelectedProductRow())
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = If(item Is Nothing, New ProductUnitHelper.ProductUnitInfo(), ProductUnitHelper.LoadProductUnitInfo(item.ProductId))
        Dim defaultLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.SalesLookup)
        If txtSelectedUnit.SelectedValue IsNot Nothing Then
            Dim value As Integer
            If Integer.TryParse(txtSelectedUnit.SelectedValue.ToString(), value) AndAlso value >= 1 AndAlso value <= 3 Then
                Return value
            End If
        End If
        Return defaultLevel
    End Function

    ''' <summary>
    ''' The flag keeps SelectedIndexChanged from recalculating while the data source is swapped. The
    ''' Return for a Nothing item still runs Finally, so the flag always resets. DisplayMember and
    ''' ValueMember are set before binding, and the table from GetUnitsDataTable must have
    ''' DisplayName and UnitLevel columns.
    ''' </summary>
    Private Sub LoadUnitOptions(item As ProductLookupItemData)
        _isUpdatingSelectionUi = True
        Try
            txtSelectedUnit.DataSource = Nothing
            txtSelectedUnit.DisplayMember = "DisplayName"
            txtSelectedUnit.ValueMember = "UnitLevel"

            If item Is Nothing Then
                Return
            End If

            Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
            Dim unitsTable = ProductUnitHelper.GetUnitsDataTable(unitInfo)
            txtSelectedUnit.DataSource = unitsTable
            txtSelectedUnit.SelectedValue = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.SalesLookup)
        Finally
            _isUpdatingSelectionUi = False
        End Try
    End Sub

    Private Function GetMonthStart(dateValue As Date) As Date
        Return New Date(dateValue.Year, dateValue.Month, 1)
    End Function

    ''' <summary>
    ''' Sort order for expiry lists: parsed months ascending first, then unparseable text compared
    ''' ordinally without case, then the no-expiry entry last. For example 05/yyyy, "", 02/yyyy and
    ''' abc sort as 02/yyyy, 05/yyyy, abc, "". Earliest batches therefore come first for
    ''' GetPreferredExpiryIndex.
    ''' </summary>
    Private Function CompareExpiryOptionText(leftValue As String, rightValue As String) As Integer
        Dim leftText = NormalizeExpiryText(leftValue)
        Dim rightText = NormalizeExpiryText(rightValue)
        Dim leftIsNoExpiry = leftText = ""
        Dim rightIsNoExpiry = rightText = ""

        If leftIsNoExpiry AndAlso Not rightIsNoExpiry Then
            Return 1
        End If
        If Not leftIsNoExpiry AndAlso rightIsNoExpiry Then
            Return -1
        End If
        If leftIsNoExpiry AndAlso rightIsNoExpiry Then
            Return 0
        End If

        Dim leftDate As Date
        Dim rightDate As Date
        Dim leftParsed = Date.TryParseExact(leftText, {"MM/yyyy", "M/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, leftDate) OrElse Date.TryParse(leftText, leftDate)
        Dim rightParsed = Date.TryParseExact(rightText, {"MM/yyyy", "M/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, rightDate) OrElse Date.TryParse(rightText, rightDate)

        If leftParsed AndAlso rightParsed Then
            Return Date.Compare(New Date(leftDate.Year, leftDate.Month, 1), New Date(rightDate.Year, rightDate.Month, 1))
        End If
        If leftParsed AndAlso Not rightParsed Then
            Return -1
        End If
        If Not leftParsed AndAlso rightParsed Then
            Return 1
        End If

        Return String.Compare(leftText, rightText, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Compares whole months, so a batch expiring in the current month still counts as valid and
    ''' one from the previous month does not. No expiry counts as valid, while unparseable text
    ''' counts as ended.
    ''' </summary>
    Private Function IsExpiryNotEnded(expiryText As String) As Boolean
        expiryText = NormalizeExpiryText(expiryText)
        If expiryText = "" Then
            Return True
        End If

        Dim parsedDate As Date
        If Date.TryParseExact(expiryText, {"MM/yyyy", "M/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
            Return Date.Compare(GetMonthStart(parsedDate), GetMonthStart(Date.Today)) >= 0
        End If
        If Date.TryParse(expiryText, parsedDate) Then
            Return Date.Compare(GetMonthStart(parsedDate), GetMonthStart(Date.Today)) >= 0
        End If

        Return False
    End Function

    ''' <summary>
    ''' Balance for the current warehouse filter, optionally for one expiry. Any exception from the
    ''' helper gives 0 instead of an error.
    ''' </summary>
    Private Function GetWarehouseBalanceQty(productId As Integer, Optional expiryDb As Object = Nothing) As Decimal
        Try
            Return StockMovementHelper.GetStockBalance(cs, productId, expiryDb, _warehouseFilterId, Nothing, Nothing, False)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Product-wide variant with a blank barcode. Like the core method, it drops rows with quantity
    ''' 0 or less and rows whose expiry has ended, then sorts with CompareExpiryOptionText.
    ''' </summary>
    Private Function GetWarehouseExpiryBalances(productId As Integer, barcode As String) As List(Of KeyValuePair(Of String, Decimal))
        Dim balances As New List(Of KeyValuePair(Of String, Decimal))
        Try
            For Each balanceRow In StockMovementHelper.GetStockExpiryBalances(cs, productId, "", _warehouseFilterId, Nothing, Nothing, False, False)
                Dim expiryText = NormalizeExpiryText(balanceRow.ExpiryDate)
                If balanceRow.Qty <= 0 OrElse Not IsExpiryNotEnded(expiryText) Then
                    Continue For
                End If
                balances.Add(New KeyValuePair(Of String, Decimal)(expiryText, balanceRow.Qty))
            Next
        Catch
        End Try

        balances.Sort(Function(a, b) CompareExpiryOptionText(a.Key, b.Key))
        Return balances
    End Function

    ''' <summary>
    ''' Passes the trimmed barcode and forwards filterByBarcode to the helper. An exception partway
    ''' through keeps only the rows gathered before it, and that shorter list is still sorted and
    ''' returned.
    ''' </summary>
    Private Function GetWarehouseExpiryBalancesCore(productId As Integer, barcode As String, filterByBarcode As Boolean) As List(Of KeyValuePair(Of String, Decimal))
        Dim balances As New List(Of KeyValuePair(Of String, Decimal))
        Try
            For Each balanceRow In StockMovementHelper.GetStockExpiryBalances(cs, productId, If(barcode, "").Trim(), _warehouseFilterId, Nothing, Nothing, False, filterByBarcode)
                Dim expiryText = NormalizeExpiryText(balanceRow.ExpiryDate)
                If balanceRow.Qty <= 0 OrElse Not IsExpiryNotEnded(expiryText) Then
                    Continue For
                End If
                balances.Add(New KeyValuePair(Of String, Decimal)(expiryText, balanceRow.Qty))
            Next
        Catch
        End Try

        balances.Sort(Function(leftItem, rightItem) CompareExpiryOptionText(leftItem.Key, rightItem.Key))
        Return balances
    End Function

    ''' <summary>
    ''' Picks the list of expiry options. A blank barcode returns the barcode-exact query as is. If
    ''' the exact list is empty but the product-wide list is not, the product-wide list is used. If
    ''' the product-wide list is empty, the exact list is used. When both have rows, the
    ''' product-wide rows are merged by month and returned. usedProductWide reports which branch was
    ''' taken.
    ''' </summary>
    Private Function GetWarehouseExpiryBalances(productId As Integer, barcode As String, ByRef usedProductWide As Boolean) As List(Of KeyValuePair(Of String, Decimal))
        usedProductWide = False

        Dim cleanBarcode = If(barcode, "").Trim()
        Dim exactRows = GetWarehouseExpiryBalancesCore(productId, cleanBarcode, True)
        If cleanBarcode = "" Then
            Return exactRows
        End If

        Dim productWideRows = GetWarehouseExpiryBalancesCore(productId, cleanBarcode, False)
        ' If both lists are empty, the empty exact list is returned and the flag stays False.
        If exactRows.Count = 0 Then
            If productWideRows.Count > 0 Then
                usedProductWide = True
                Return productWideRows
            End If
            Return exactRows
        End If

        If productWideRows.Count <= 0 Then
            Return exactRows
        End If

        ' Only product-wide rows go into the merge; the exact rows only decided the branch. Two
        ' rows that normalise to the same month, such as 3/yyyy and 03/yyyy, are summed. For
        ' example [03:5, 03:2, 06:1] becomes [03:7, 06:1], and the flag becomes True.
        Dim merged As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        For Each item In productWideRows
            Dim expiryText = NormalizeExpiryText(item.Key)
            If merged.ContainsKey(expiryText) Then
                merged(expiryText) += item.Value
            Else
                merged(expiryText) = item.Value
            End If
        Next

        Dim result As New List(Of KeyValuePair(Of String, Decimal))()
        For Each item In merged
            result.Add(New KeyValuePair(Of String, Decimal)(item.Key, Math.Round(item.Value, 4)))
        Next

        result.Sort(Function(leftItem, rightItem) CompareExpiryOptionText(leftItem.Key, rightItem.Key))
        usedProductWide = True
        Return result
    End Function

    ''' <summary>
    ''' Returns the first batch, in the sorted earliest-first order, whose quantity converted to the
    ''' selected unit reaches the requested quantity. A txtQty that is empty, invalid or 0 or less
    ''' counts as 1. For example, with 2 requested and converted quantities [1, 3], it returns 1. If
    ''' no batch is large enough it returns 0, the earliest. An empty list gives -1.
    ''' </summary>
    Private Function GetPreferredExpiryIndex(item As ProductLookupItemData, balances As List(Of KeyValuePair(Of String, Decimal))) As Integer
        If item Is Nothing OrElse balances Is Nothing OrElse balances.Count = 0 Then
            Return -1
        End If

        Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
        Dim unitLevel = GetSelectedUnitLevel()

        Dim requestedUnits = CDec(Val(txtQty.Text))
        If requestedUnits <= 0D Then
            requestedUnits = 1D
        End If

        For index = 0 To balances.Count - 1
            Dim availableUnits = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, balances(index).Value, unitLevel)
            If availableUnits >= requestedUnits Then
                Return index
            End If
        Next

        Return 0
    End Function

    ''' <summary>
    ''' Only the first balance whose month equals the chosen expiry decides. A blank expiry, a
    ''' missing match or a non-positive request all return False, which makes the caller fall back
    ''' to GetPreferredExpiryIndex.
    ''' </summary>
    Private Function CanExpiryCoverRequestedQty(item As ProductLookupItemData, expiryText As String, requestedUnits As Decimal, balances As List(Of KeyValuePair(Of String, Decimal))) As Boolean
        If item Is Nothing OrElse requestedUnits <= 0D OrElse balances Is Nothing Then
            Return False
        End If

        Dim normalizedExpiry = NormalizeExpiryText(expiryText)
        If normalizedExpiry = "" Then
            Return False
        End If

        Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
        Dim unitLevel = GetSelectedUnitLevel()

        For Each balance In balances
            If NormalizeExpiryText(balance.Key) <> normalizedExpiry Then
                Continue For
            End If

            Dim availableUnits = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, balance.Value, unitLevel)
            Return availableUnits >= requestedUnits
        Next

        Return False
    End Function

    ''' <summary>
    ''' Looks at the largest single batch, not the sum of batches. If that batch cannot hold even
    ''' one whole current unit, for example a batch of 5 small units when the current unit is worth
    ''' 12, it switches to the first higher-numbered level in the units table whose positive factor
    ''' is smaller and fits into that batch.
    ''' </summary>
    Private Sub SelectAvailableSalesUnit(item As ProductLookupItemData, balances As List(Of KeyValuePair(Of String, Decimal)))
        If item Is Nothing OrElse balances Is Nothing OrElse balances.Count = 0 Then
            Return
        End If

        Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
        Dim currentUnitLevel = GetSelectedUnitLevel()
        Dim selectedFactor = ProductUnitHelper.GetFactorToSmall(unitInfo, currentUnitLevel)
        Dim availableSmallQty As Decimal = 0D
        For Each balance In balances
            availableSmallQty = Math.Max(availableSmallQty, balance.Value)
        Next

        ' Nothing changes when no stock is positive or when the largest batch already covers one
        ' current unit.
        If availableSmallQty <= 0D OrElse availableSmallQty >= selectedFactor Then
            Return
        End If

        Dim dataTable = TryCast(txtSelectedUnit.DataSource, DataTable)
        If dataTable Is Nothing Then
            Return
        End If

        For Each row As DataRow In dataTable.Rows
            Dim unitLevel = CInt(row("UnitLevel"))
            Dim factor = ProductUnitHelper.GetFactorToSmall(unitInfo, unitLevel)
            If unitLevel > currentUnitLevel AndAlso factor > 0D AndAlso factor < selectedFactor AndAlso availableSmallQty >= factor Then
                txtSelectedUnit.SelectedValue = unitLevel
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' The flag is held while the combo is refilled, and Exit Sub still passes through Finally.
    ''' SelectAvailableSalesUnit runs before GetPreferredExpiryIndex so the index is computed in the
    ''' possibly adjusted unit. An empty list leaves blank text, which makes
    ''' GetSelectedExpiryBalanceBase return 0.
    ''' </summary>
    Private Sub LoadExpiryOptions(item As ProductLookupItemData)
        _isUpdatingSelectionUi = True
        Try
            txtExpiry.DataSource = Nothing
            txtExpiry.Items.Clear()
            If item Is Nothing Then Exit Sub
            Dim usedProductWide = False
            Dim balances = GetWarehouseExpiryBalances(item.ProductId, item.Barcode, usedProductWide)
            item.UseProductWideStock = usedProductWide
            SelectAvailableSalesUnit(item, balances)
            For Each balance In balances
                txtExpiry.Items.Add(balance.Key)
            Next
            If txtExpiry.Items.Count > 0 Then
                Dim preferredIndex = GetPreferredExpiryIndex(item, balances)
                If preferredIndex >= 0 AndAlso preferredIndex < txtExpiry.Items.Count Then
                    txtExpiry.SelectedIndex = preferredIndex
                Else
                    txtExpiry.SelectedIndex = 0
                End If
            Else
                txtExpiry.Text = ""
            End If
        Finally
            _isUpdatingSelectionUi = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads the balance for the selected expiry month per product and warehouse filter, without a
    ''' barcode filter. It returns 0 when no row is selected or the expiry list is empty.
    ''' </summary>
    Private Function GetSelectedExpiryBalanceBase(item As ProductLookupItemData) As Decimal
        If item Is Nothing Then
            Return 0D
        End If
        If txtExpiry.Items.Count = 0 Then
            Return 0D
        End If
        Return GetWarehouseBalanceQty(item.ProductId, ExpiryTextToDbValue(txtExpiry.Text))
    End Function

    ''' <summary>
    ''' Sums every non-ended batch, including rows at zero or below, which the option lists drop. A
    ''' helper exception keeps the partial total, and the result is rounded to 4 decimals.
    ''' </summary>
    Private Function GetTotalNotEndedBalanceBase(item As ProductLookupItemData) As Decimal
        If item Is Nothing Then
            Return 0D
        End If

        Dim total As Decimal = 0D
        Try
            For Each balanceRow In StockMovementHelper.GetStockExpiryBalances(cs, item.ProductId, "", _warehouseFilterId, Nothing, Nothing, False, False)
                Dim expiryText = NormalizeExpiryText(balanceRow.ExpiryDate)
                If Not IsExpiryNotEnded(expiryText) Then
                    Continue For
                End If
                total += balanceRow.Qty
            Next
        Catch
        End Try

        Return Math.Round(total, 4)
    End Function

    ''' <summary>
    ''' Counts the rows SearchProducts would return without its TOP cap, by grouping on PID inside a
    ''' derived table. Its joins, WHERE conditions, HAVING clause and parameter names must stay in
    ''' step with SearchProducts, or the "shown / total" summary will not match.
    ''' </summary>
    Private Function GetProductsCount(selectedCategory As String, term As String, barcodeTerm As String, minPrice As Decimal?, maxPrice As Decimal?) As Integer
        Dim countSql = "SELECT COUNT(*) FROM (" &
            "SELECT p.PID " &
            "FROM Product p " &
            "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " &
            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " &
            GetRegistrationJoinSql() &
            "LEFT JOIN dbo.StockMovement sm ON sm.ProductID = p.PID AND (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID) " &
            WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("sm.WarehouseID") &
            "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat)" &
            "   AND " & ProductDealingHelper.ProductUsableSql("p") &
            "   AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike)" &
            "   AND (@barcode = '' OR RTRIM(ISNULL(p.Barcode,'')) LIKE @barcodeLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@barcodeLike") & " OR RTRIM(p.ProductCode) LIKE @barcodeLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @barcodeLike)" &
            "   AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice)" &
            "   AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice)" &
            " GROUP BY p.PID " & GetGroupedProductStockHavingSql() &
            ") billingRows"

        Using cnn As New SqlConnection(cs)
            cnn.Open()
            Using cmd As New SqlCommand(countSql, cnn)
                cmd.Parameters.AddWithValue("@cat", selectedCategory)
                cmd.Parameters.AddWithValue("@term", term)
                cmd.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductLookupSearchPattern(term))
                cmd.Parameters.AddWithValue("@barcode", barcodeTerm)
                cmd.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                cmd.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), CType(DBNull.Value, Object)))
                cmd.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), CType(DBNull.Value, Object)))
                cmd.Parameters.AddWithValue("@todayMonthStart", New Date(Date.Today.Year, Date.Today.Month, 1))
                cmd.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), CType(DBNull.Value, Object)))
                Return CInt(Val(cmd.ExecuteScalar()))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads the filters, decides whether to cap the rows, optionally counts the full result, then
    ''' builds the grid query and hands it to FillGrid. An unparseable price box gives Nothing and
    ''' so drops that bound.
    ''' </summary>
    Private Sub SearchProducts(Optional includeTotalCount As Boolean = False)
        Dim selectedCategory = If(cmbCategoryFilter.Text, "").Trim()
        If String.Equals(selectedCategory, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            selectedCategory = ""
        End If
        Dim term = If(txtSearch.Text, "").Trim()
        Dim barcodeTerm = If(txtBarcode.Text, "").Trim()
        Dim minPrice = ParseNullableDecimal(txtfromprice.Text)
        Dim maxPrice = ParseNullableDecimal(txttoprice.Text)
        ' AndAlso binds tighter than OrElse, so this reads as (no term, no barcode, no prices)
        ' OrElse (automatic trigger). A typed term from the automatic trigger is therefore still
        ' capped, while the same term searched with the button is not.
        Dim shouldLimitToTopRows = term = "" AndAlso barcodeTerm = "" AndAlso Not minPrice.HasValue AndAlso Not maxPrice.HasValue OrElse _lookupTrigger IsNot Nothing AndAlso _lookupTrigger.IsAutomatic
        Dim totalCount = -1
        ' Only button searches ask for a count, and a capped search never counts.
        If includeTotalCount AndAlso Not shouldLimitToTopRows Then
            totalCount = GetProductsCount(selectedCategory, term, barcodeTerm, minPrice, maxPrice)
        End If
        ' CurrentQty sums signed movements whose expiry has not ended, in base units. The
        ' @WarehouseID test sits in the LEFT JOIN condition, so a product with no movements there
        ' still joins with NULLs and sums to 0. MoveCount counts the joined movements for row
        ' colouring. The barcode prefers the highest movement barcode and falls back to the
        ' product's own.
        Dim sql = "SELECT " & If(shouldLimitToTopRows, "TOP (@topRows) ", "") & "p.PID, RTRIM(p.ProductCode) AS ProductCode, RTRIM(p.Productname) AS ProductNameEn, RTRIM(ISNULL(p.product_name_ar,'')) AS ProductNameAr, " &
            "p.CostPrice, p.SellingPrice, " &
            "CAST(ISNULL(SUM(CASE WHEN sm.ExpiryDate IS NULL OR sm.ExpiryDate >= @todayMonthStart THEN sm.SignedQty ELSE 0 END), 0) AS DECIMAL(18,4)) AS CurrentQty, " &
            "NULL AS ExpiryDate, RTRIM(ISNULL(MAX(sm.Barcode), ISNULL(p.Barcode,''))) AS Barcode, ISNULL(p.SellingPrice2, 0) AS SellingPrice2, " &
            "p.Discount, p.VAT, " &
            "COUNT(sm.ProductID) AS MoveCount " &
            "FROM Product p " &
            "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " &
            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " &
            GetRegistrationJoinSql() &
            "LEFT JOIN dbo.StockMovement sm ON sm.ProductID = p.PID AND (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID) " &
            WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("sm.WarehouseID") &
            "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat)" &
            "   AND " & ProductDealingHelper.ProductUsableSql("p") &
            "   AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike)" &
            "   AND (@barcode = '' OR RTRIM(ISNULL(p.Barcode,'')) LIKE @barcodeLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@barcodeLike") & " OR RTRIM(p.ProductCode) LIKE @barcodeLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @barcodeLike)" &
            "   AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice)" &
            "   AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice)" &
            " GROUP BY p.PID, p.ProductCode, p.Productname, p.product_name_ar, p.CostPrice, p.SellingPrice, p.Barcode, p.SellingPrice2, p.Discount, p.VAT " &
            GetGroupedProductStockHavingSql() &
            "ORDER BY p.ProductCode"

        ' The configure callback adds the same parameters as GetProductsCount, plus @topRows only
        ' when the query has a TOP clause.
        FillGrid(sql,
            Sub(command)
                If shouldLimitToTopRows Then
                    command.Parameters.AddWithValue("@topRows", DefaultInitialRows)
                End If
                command.Parameters.AddWithValue("@cat", selectedCategory)
                command.Parameters.AddWithValue("@term", term)
                command.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductLookupSearchPattern(term))
                command.Parameters.AddWithValue("@barcode", barcodeTerm)
                command.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                command.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), CType(DBNull.Value, Object)))
                command.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), CType(DBNull.Value, Object)))
                command.Parameters.AddWithValue("@todayMonthStart", New Date(Date.Today.Year, Date.Today.Month, 1))
                command.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), CType(DBNull.Value, Object)))
            End Sub,
            totalCount)
    End Sub

    ''' <summary>
    ''' Async Sub, so callers do not wait for it. IsAutomatic is captured before the await because
    ''' the trigger state may change during the load. The grid stays disabled during the load, and
    ''' the old rows remain until new data arrives. Disposal is rechecked after the await because
    ''' the form may have closed in the meantime.
    ''' </summary>
    Private Async Sub FillGrid(sql As String, configure As Action(Of SqlCommand), totalCount As Integer)
        Dim isAutomatic = _lookupTrigger IsNot Nothing AndAlso _lookupTrigger.IsAutomatic
        Dim stopwatch = System.Diagnostics.Stopwatch.StartNew()
        dgw.Enabled = False
        Try
            Dim table As DataTable = Await _lookupQuery.LoadAsync(ModCS.cs, sql, configure)
            If table Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then
                Return
            End If

            ' Unit info for every returned product is loaded first, before the per-row display
            ' conversions below.
            ProductUnitHelper.PreloadProductUnitInfo(table.Rows.Cast(Of DataRow)().Select(Function(r) CInt(Val(r("PID")))))
            Using reader = table.CreateDataReader()
                dgw.Rows.Clear()
                Dim nameLanguage = AppRuntimeSettings.GetItemNameDisplayLanguage()
                colProductName.HeaderText = AppRuntimeSettings.ProductDisplayNameHeader(nameLanguage)
                While reader.Read()
                    Dim productId = CInt(Val(reader("PID")))
                    Dim displayQty = ConvertLookupQtyForDisplay(productId, CDec(Val(reader("CurrentQty"))))
                    Dim item As New ProductLookupItemData With {
                        .ProductId = productId,
                        .ProductCode = reader("ProductCode").ToString().Trim(),
                        .ProductNameEn = reader("ProductNameEn").ToString().Trim(),
                        .ProductNameAr = reader("ProductNameAr").ToString().Trim(),
                        .CostPrice = CDec(Val(reader("CostPrice"))),
                        .SellingPrice = CDec(Val(reader("SellingPrice"))),
                        .CurrentQty = displayQty,
                        .ExpiryDateText = FormatLookupExpiryDate(reader("ExpiryDate")),
                        .Barcode = reader("Barcode").ToString().Trim(),
                        .SellingPrice2 = CDec(Val(reader("SellingPrice2"))),
                        .DiscountPer = CDec(Val(reader("Discount"))),
                        .VATPer = CDec(Val(reader("VAT")))
                    }
                    ' With name language 1, the Arabic name is shown when it exists; otherwise the
                    ' English name is used.
                    Dim rowIndex = dgw.Rows.Add(item.ProductCode,
                                                If(nameLanguage = 1 AndAlso item.ProductNameAr <> "", item.ProductNameAr, item.ProductNameEn),
                                                item.SellingPrice.ToString("0.##"),
                                                item.CurrentQty.ToString("0.##"),
                                                item.Barcode)
                    dgw.Rows(rowIndex).Tag = item
                    ' Colour is based on the movement count and the raw base quantity, not on the
                    ' converted display quantity.
                    dgw.Rows(rowIndex).DefaultCellStyle.ForeColor = ProductDealingHelper.GetLookupRowForeColor(CInt(Val(reader("MoveCount"))), CDec(Val(reader("CurrentQty"))))
                End While
            End Using

            lblProductCount.Text = dgw.Rows.Count.ToString("N0")
            ' A count of -1 means no count was run, so only the number of shown rows is printed.
            If totalCount >= 0 Then
                lblSearchSummary.Text = "عدد النتائج: " & dgw.Rows.Count.ToString("N0") & " / " & totalCount.ToString("N0")
            Else
                lblSearchSummary.Text = "عدد النتائج: " & dgw.Rows.Count.ToString("N0")
            End If

            ' The grid is enabled before Focus because a disabled control cannot take focus.
            ' Selecting row 0 loads its details through MoveGridSelection.
            If dgw.Rows.Count > 0 Then
                If _focusGridAfterSearch Then
                    dgw.Enabled = True
                    dgw.Focus()
                End If
                MoveGridSelection(0)
            Else
                ClearDetails()
            End If
            _focusGridAfterSearch = False

            OpenPerfTrace.LogLine("ItemAdd", "lookup: search + fill grid (" & dgw.Rows.Count & " rows): " & stopwatch.ElapsedMilliseconds & " ms")
            ' A capped automatic search that reached the limit gets a note suggesting Enter to
            ' show all rows.
            If isAutomatic AndAlso dgw.Rows.Count >= DefaultInitialRows Then
                lblProductCount.Text &= " (أول 500 نتيجة؛ Enter لعرض الكل)"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' If a newer query is still running, the grid stays disabled until that query's own
            ' Finally runs.
            If Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso Not _lookupQuery.HasActiveQuery Then
                dgw.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An explicitly selected row wins, then the current row. The new-row placeholder is never
    ''' returned.
    ''' </summary>
    Private Function GetSelectedProductRow() As DataGridViewRow
        If dgw Is Nothing OrElse dgw.Rows.Count = 0 Then
            Return Nothing
        End If

        If dgw.SelectedRows.Count > 0 Then
            Return dgw.SelectedRows(0)
        End If

        If dgw.CurrentRow IsNot Nothing AndAlso Not dgw.CurrentRow.IsNewRow Then
            Return dgw.CurrentRow
        End If

        Return Nothing
    End Function

    Private Function GetLookupItemData(row As DataGridViewRow) As ProductLookupItemData
        If row Is Nothing Then
            Return Nothing
        End If
        Return TryCast(row.Tag, ProductLookupItemData)
    End Function

    ''' <summary>
    ''' Parsed with the current culture. Empty or invalid text, such as 1.2.3, gives Nothing, which
    ''' SearchProducts treats as no bound.
    ''' </summary>
    Private Function ParseNullableDecimal(text As String) As Decimal?
        text = (text & "").Trim()
        If text = "" Then
            Return Nothing
        End If

        Dim value As Decimal
        If Decimal.TryParse(text, value) Then
            Return value
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Combo clearing happens under the flag so no recalculation sees the half-cleared state.
    ''' txtQty is reset after the flag is cleared, so its TextChanged handler may run
    ''' UpdateCalculatedSelectionFields, which returns early when no row item is selected.
    ''' </summary>
    Private Sub ClearDetails()
        _detailsShownFor = Nothing
        _isUpdatingSelectionUi = True
        txtSelectedUnit.DataSource = Nothing
        txtSelectedUnit.Items.Clear()
        txtSelectedUnit.Text = ""
        txtExpiry.DataSource = Nothing
        txtExpiry.Items.Clear()
        txtExpiry.Text = ""
        _isUpdatingSelectionUi = False
        txtQty.Text = "1"
        txtSelectedPrice.Text = ""
        txtStock.Text = ""
        txtTotal.Text = ""
    End Sub

    ''' <summary>
    ''' Both boxes are cleared first so exactly one mode, or none for AllProducts, ends up checked.
    ''' </summary>
    Private Sub ApplyDefaultStockFilterFromConfig()
        chkInStock.Checked = False
        chkOutOfStock.Checked = False

        Dim stockMode = If(_forcedStockFilterMode, ConvertConfigStockFilterMode(AppRuntimeSettings.GetSalesLookupDefaultStockFilter()))
        Select Case stockMode
            Case ProductStockFilterMode.InStockOnly
                chkInStock.Checked = True
            Case ProductStockFilterMode.OutOfStockOnly
                chkOutOfStock.Checked = True
        End Select
    End Sub

    Private Sub UpdateWarehouseCaption()
        lblStore.Text = GetWarehouseFilterCaption()
    End Sub

    Private Sub FocusSearchBox()
        txtSearch.Focus()
        txtSearch.SelectionStart = txtSearch.TextLength
        txtSearch.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' A direction of 0 reselects the current row, or the first row when none is selected. The
    ''' target is clamped, so moving down from the last row stays there and moving up from row 0
    ''' stays at 0. Setting CurrentCell can raise the cell and selection events, which the
    ''' _detailsShownFor check makes cheap.
    ''' </summary>
    Private Sub MoveGridSelection(direction As Integer)
        If dgw.Rows.Count = 0 Then
            Return
        End If

        Dim selectedRow = GetSelectedProductRow()
        Dim targetIndex = If(selectedRow Is Nothing, 0, selectedRow.Index + direction)
        If targetIndex < 0 Then
            targetIndex = 0
        End If
        If targetIndex > dgw.Rows.Count - 1 Then
            targetIndex = dgw.Rows.Count - 1
        End If

        dgw.ClearSelection()
        dgw.CurrentCell = dgw.Rows(targetIndex).Cells(0)
        dgw.Rows(targetIndex).Selected = True
        UpdateSelectionDetails()
    End Sub

    ''' <summary>
    ''' Units load before expiries because SelectAvailableSalesUnit and GetPreferredExpiryIndex read
    ''' the unit combo. The figures are computed last, once both flags are cleared. _detailsShownFor
    ''' is set only after the loads finish, so if one throws, the next event tries again.
    ''' </summary>
    Private Sub UpdateSelectionDetails()
        Dim row = GetSelectedProductRow()
        Dim item = GetLookupItemData(row)
        If item Is Nothing Then
            ClearDetails()
            Return
        End If

        If ReferenceEquals(item, _detailsShownFor) Then
            Return
        End If

        Using OpenPerfTrace.StepTimer("ItemAdd", "lookup: row details (units, expiries, stock)")
            Using StockMovementHelper.BeginStockReadScope()
                LoadUnitOptions(item)
                LoadExpiryOptions(item)
                UpdateCalculatedSelectionFields()
            End Using
        End Using
        _detailsShownFor = item
    End Sub

    ''' <summary>
    ''' Price is converted from the product's default Large-unit price to the selected level. The
    ''' stock figures convert base quantities for the selected expiry and for all valid batches into
    ''' the same level.
    ''' </summary>
    Private Sub UpdateCalculatedSelectionFields()
        If _isUpdatingSelectionUi Then
            Return
        End If

        Dim row = GetSelectedProductRow()
        Dim item = GetLookupItemData(row)
        If item Is Nothing Then
            Return
        End If

        Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
        Dim unitLevel = GetSelectedUnitLevel()
        Dim selectedExpiryStockBase = GetSelectedExpiryBalanceBase(item)
        Dim totalNotEndedStockBase = GetTotalNotEndedBalanceBase(item)

        txtSelectedPrice.Text = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(unitInfo, item.SellingPrice, "Large", unitLevel).ToString("0.####")
        txtStock.Text = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, selectedExpiryStockBase, unitLevel).ToString("0.####")
        txtTotal.Text = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, totalNotEndedStockBase, unitLevel).ToString("0.####")
    End Sub

    ''' <summary>
    ''' Wraps the confirmation in a timing trace and a stock read scope so the balance reads inside
    ''' share that scope.
    ''' </summary>
    Private Sub ConfirmCurrentSelection()
        Using OpenPerfTrace.StepTimer("ItemAdd", "=== lookup: confirm selection total")
            Using StockMovementHelper.BeginStockReadScope()
                ConfirmCurrentSelectionCore()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Re-reads the expiry balances at confirm time instead of trusting what was loaded for
    ''' display. It then sends the product to the resolved sales form and either stays open or
    ''' closes with OK.
    ''' </summary>
    Private Sub ConfirmCurrentSelectionCore()
        Dim row = GetSelectedProductRow()
        If row Is Nothing Then
            Return
        End If

        Dim item = GetLookupItemData(row)
        If item Is Nothing Then
            Return
        End If

        Dim requestedQty = CDec(Val(txtQty.Text))
        If requestedQty <= 0D Then
            requestedQty = 1D
        End If

        Dim targetForm = Me.TargetSalesForm
        If targetForm Is Nothing Then
            targetForm = frmPOS.GetActiveSalesForm()
        End If
        If targetForm Is Nothing Then
            MessageBox.Show("لا توجد شاشة بيع نشطة لاستقبال الصنف.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' A fallback sales form is shown so the added line is visible.
        If Me.TargetSalesForm Is Nothing Then
            targetForm.Show()
        End If

        Dim addQty As Decimal = CDec(Val(txtQty.Text))
        If addQty <= 0D Then addQty = 1D

        ' The ByRef call below overwrites this starting value.
        Dim foundForSearch As Boolean = item.UseProductWideStock
        Dim balances As List(Of KeyValuePair(Of String, Decimal))
        Using OpenPerfTrace.StepTimer("ItemAdd", "lookup: expiry balances before add")
            balances = GetWarehouseExpiryBalances(item.ProductId, item.Barcode, foundForSearch)
        End Using
        item.UseProductWideStock = foundForSearch
        Dim selectedExpiryText = NormalizeExpiryText(txtExpiry.Text)
        ' The chosen expiry is kept only if its batch covers the quantity in the selected unit.
        ' Otherwise the earliest batch that does cover it is used, or the earliest batch overall.
        ' A blank expiry always goes through this fallback.
        If Not CanExpiryCoverRequestedQty(item, selectedExpiryText, addQty, balances) Then
            Dim preferredIndex = GetPreferredExpiryIndex(item, balances)
            If preferredIndex >= 0 AndAlso preferredIndex < balances.Count Then
                selectedExpiryText = NormalizeExpiryText(balances(preferredIndex).Key)
            End If
        End If
        ' Stock that came from the product-wide query is sent without a barcode, so it is not tied
        ' to the searched barcode.
        Dim transferBarcode = If(item.UseProductWideStock, "", item.Barcode)
        targetForm.AddSelectedSaleProductToGrid(item.ProductId, item.ProductCode, AppRuntimeSettings.PickProductDisplayName(item.ProductNameEn, item.ProductNameAr), transferBarcode, item.CostPrice, item.SellingPrice, item.SellingPrice2, selectedExpiryText, requestedQty, GetSelectedUnitLevel(), "")
        ' Staying open resets _detailsShownFor so the same row reloads fresh balances, and puts
        ' focus back on the search text for the next item.
        If _keepOpenAfterSelection AndAlso Me.TargetSalesForm Is Nothing Then
            _detailsShownFor = Nothing
            txtQty.Text = "1"
            Me.Activate()
            FocusSearchBox()
            txtSearch.SelectAll()
            Return
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Manual searches always ask for the total count, which SearchProducts still skips for capped
    ''' searches.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchProducts(includeTotalCount:=True)
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click, btnOk.Click
        ConfirmCurrentSelection()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared by all four filter boxes. Enter runs a counted search and focuses the grid afterwards
    ''' only when pressed in txtSearch. Down moves focus into the grid and reselects the current row
    ''' without moving it.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown, txtBarcode.KeyDown, txtfromprice.KeyDown, txttoprice.KeyDown
        If e.KeyCode = Keys.Enter Then
            _focusGridAfterSearch = sender Is txtSearch
            btnSearch.PerformClick()
            e.SuppressKeyPress = True
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Down AndAlso dgw.Rows.Count > 0 Then
            dgw.Focus()
            MoveGridSelection(0)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Searches and then returns focus to txtSearch. _focusGridAfterSearch is left as it is, which
    ''' is False after any completed fill.
    ''' </summary>
    Private Sub cmbCategoryFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbCategoryFilter.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch.PerformClick()
            e.SuppressKeyPress = True
            e.Handled = True
            FocusSearchBox()
        End If
    End Sub

    ''' <summary>
    ''' Enter confirms the row. Up and Down are handled here, with the grid's own movement
    ''' suppressed, so every step goes through MoveGridSelection and refreshes the details.
    ''' </summary>
    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter Then
            ConfirmCurrentSelection()
            e.SuppressKeyPress = True
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Up Then
            MoveGridSelection(-1)
            e.SuppressKeyPress = True
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Down Then
            MoveGridSelection(1)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' SelectionChanged, CellEnter and CellClick all funnel into UpdateSelectionDetails, which
    ''' returns early when the row's item is already shown.
    ''' </summary>
    Private Sub dgw_SelectionChanged(sender As Object, e As EventArgs) Handles dgw.SelectionChanged
        UpdateSelectionDetails()
    End Sub

    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        ConfirmCurrentSelection()
    End Sub

    Private Sub dgw_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellEnter
        ' A row index below 0 is the header row, which has no item.
        If e.RowIndex < 0 Then
            Return
        End If
        UpdateSelectionDetails()
    End Sub

    Private Sub dgw_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellClick
        If e.RowIndex < 0 Then
            Return
        End If
        UpdateSelectionDetails()
    End Sub

    ''' <summary>
    ''' Keeps the two boxes mutually exclusive. Unchecking the other box raises this handler again,
    ''' but it then finds that box unchecked and stops. A new filter takes effect on the next
    ''' search.
    ''' </summary>
    Private Sub StockFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkInStock.CheckedChanged, chkOutOfStock.CheckedChanged
        If Not _searchUiReady Then
            Return
        End If

        Dim checkBox = TryCast(sender, CheckBox)
        If checkBox Is chkInStock AndAlso chkInStock.Checked Then
            chkOutOfStock.Checked = False
        ElseIf checkBox Is chkOutOfStock AndAlso chkOutOfStock.Checked Then
            chkInStock.Checked = False
        End If
    End Sub

    Private Sub txtQty_TextChanged(sender As Object, e As EventArgs) Handles txtQty.TextChanged
        UpdateCalculatedSelectionFields()
    End Sub

    ''' <summary>
    ''' Only digits and backspace can be typed, so quantities are whole numbers. Readers use Val and
    ''' treat 0 or less as 1.
    ''' </summary>
    Private Sub txtQty_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtQty.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Digits, a dot and backspace are allowed. Text that still fails ParseNullableDecimal, such as
    ''' two dots, drops that price bound.
    ''' </summary>
    Private Sub PriceTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txttoprice.KeyPress, txtfromprice.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Ignored while LoadUnitOptions, LoadExpiryOptions or ClearDetails is rebinding. These guards
    ''' repeat the check that UpdateCalculatedSelectionFields makes itself.
    ''' </summary>
    Private Sub txtSelectedUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtSelectedUnit.SelectedIndexChanged
        If _isUpdatingSelectionUi Then
            Return
        End If
        UpdateCalculatedSelectionFields()
    End Sub

    Private Sub txtExpiry_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtExpiry.SelectedIndexChanged
        If _isUpdatingSelectionUi Then
            Return
        End If
        UpdateCalculatedSelectionFields()
    End Sub

    ''' <summary>
    ''' F5 resets the filters without reloading, because reloadData defaults to False. Escape closes
    ''' the form without a DialogResult being set.
    ''' </summary>
    Private Sub frmProductSalesLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F5 Then
            ResetLookup()
            e.Handled = True
            Return
        End If

        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Grid filter modes. ConvertConfigStockFilterMode maps the configured option onto these
    ''' values, and GetSelectedStockFilterMode reads them back from the checkboxes.
    ''' </summary>
    Private Enum ProductStockFilterMode
        AllProducts = 0
        InStockOnly = 1
        OutOfStockOnly = 2
    End Enum
End Class
