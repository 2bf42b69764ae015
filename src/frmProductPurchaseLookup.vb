' Lets the user search products and send one, with a chosen unit, quantity, bonus, price and
' expiry, into a purchase entry screen or a periodic inventory screen, whichever owns the form.
' Search text, barcode, price range, category and three stock-state check boxes are turned into
' parameterized SQL by SearchProducts, which FillGrid runs asynchronously through the shared
' LookupQuerySession. FillGrid fills the grid and stores a ProductLookupItemData in each row's
' Tag. Selection changes read that Tag back to refresh the unit, cost, stock and selling-price
' fields, and ConfirmCurrentSelection passes the values to the owner. Schema checks and the
' category list are shared across instances, guarded by one lock and static flags.
Imports System.Data.SqlClient

Partial Public Class frmProductPurchaseLookup
    ''' <summary>
    ''' Built in the constructor with SearchProducts as its search action, the _searchUiReady flag
    ''' as its readiness check, and _lookupQuery.Invalidate as a callback; its IsAutomatic value
    ''' decides row limiting and the result-count note.
    ''' </summary>
    Private _lookupTrigger As LookupSearchTrigger
    Private ReadOnly _lookupQuery As New LookupQuerySession
    ''' <summary>
    ''' Language code handed to AppRuntimeSettings.HandleProductSearchKey; it starts at 2 and is
    ''' reloaded from settings each time the search box gets focus.
    ''' </summary>
    Private _productSearchLanguage As Integer = 2
    ''' <summary>
    ''' Row cap for unfiltered or automatic searches; it is also the threshold at which FillGrid
    ''' appends the "first results" note to the count label.
    ''' </summary>
    Private Const DefaultInitialRows As Integer = 500
    Private Const AllCategoriesText As String = "الكل"
    ''' <summary>
    ''' These three flags are Shared, so each schema step runs at most once per process after it
    ''' succeeds, whatever the number of lookup forms opened; they are read and set only under
    ''' _lookupInitSyncRoot.
    ''' </summary>
    Private Shared _productArabicSchemaEnsured As Boolean = False
    Private Shared _productShortCodeSchemaEnsured As Boolean = False
    Private Shared _categoryRelationshipSchemaEnsured As Boolean = False
    ''' <summary>
    ''' Category names cached for the life of the process by LoadCategoryFilter; nothing in this
    ''' class clears it, so categories added later show up only after a restart.
    ''' </summary>
    Private Shared _cachedCategoryNames As List(Of String) = Nothing
    Private Shared ReadOnly _lookupInitSyncRoot As New Object
    ''' <summary>
    ''' Per-instance cache of the Registration.ID column check; Nothing means not yet checked.
    ''' </summary>
    Private _registrationHasIdColumn As Boolean? = Nothing
    ''' <summary>
    ''' Nothing means all warehouses; SetWarehouseFilterContext stores only positive ids, so 0 or a
    ''' negative id also means all.
    ''' </summary>
    Private _warehouseFilterId As Integer? = Nothing
    Private _warehouseFilterName As String = ""
    ''' <summary>
    ''' Gates every search triggered by typing, stock check boxes or the trigger; it becomes True
    ''' only at the end of Load, after the prerequisites and filters are in place.
    ''' </summary>
    Private _searchUiReady As Boolean = False
    ''' <summary>
    ''' Set while the unit combo is rebuilt or cleared so its SelectedIndexChanged does not
    ''' recalculate prices against a half-loaded data source.
    ''' </summary>
    Private _isUpdatingSelectionUi As Boolean = False
    ''' <summary>
    ''' Set by ResetLookup(True) when the form has no window handle yet, so the search runs once in
    ''' Shown instead.
    ''' </summary>
    Private _initialLoadPending As Boolean = False
    Private _keepOpenAfterSelection As Boolean = False
    Private _suspendSellingPriceSync As Boolean = False
    ''' <summary>
    ''' Created at runtime by EnsureStockFilterChecks rather than by the designer; they stay Nothing
    ''' until that method runs.
    ''' </summary>
    Private _chkHasStock As CheckBox
    Private _chkZeroStock As CheckBox
    Private _chkNoMovement As CheckBox
    ''' <summary>
    ''' Suppresses StockFilterCheck_CheckedChanged while saved defaults are written into the check
    ''' boxes, so loading settings neither saves them back nor starts a search.
    ''' </summary>
    Private _loadingStockFilters As Boolean = False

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
    ''' The owner type picks between two behaviours: the periodic inventory owner needs only a
    ''' product, while any other owner gets quantity, bonus, price and expiry fields.
    ''' </summary>
    Private Function IsPeriodicInventoryLookup() As Boolean
        Return TypeOf Me.Owner Is frmPeriodicInventory
    End Function

    ''' <summary>
    ''' For periodic inventory the purchase-only inputs are hidden and the unit, stock and buttons
    ''' are moved into the freed space; other owners keep the designer layout.
    ''' </summary>
    Private Sub ApplyOwnerSpecificLayout()
        If Not IsPeriodicInventoryLookup() Then Return
        TextBox1.Visible = False
        Label15.Visible = False
        txtExpiryPreview.Visible = False
        Label6.Visible = False
        txtQty.Visible = False
        Label7.Visible = False
        txtSelectedPrice.Visible = False
        Label8.Visible = False
        txtprice.Visible = False
        Label10.Visible = False
        Label5.Location = New Point(588, 15)
        cmbSelectedUnit.Location = New Point(588, 39)
        cmbSelectedUnit.Size = New Size(152, cmbSelectedUnit.Height)
        Label9.Location = New Point(430, 15)
        txtStock.Location = New Point(430, 39)
        btnOk.Location = New Point(412, 79)
        btnCancel.Location = New Point(302, 79)
    End Sub

    ''' <summary>
    ''' Example: (5, "  Main ") stores 5 and "Main"; (0, "X") stores Nothing and "X", and the
    ''' caption then falls back to the all-items text because the id is missing.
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
    ''' Clears every filter and detail field back to defaults. With reloadData the search runs now
    ''' if the window exists, otherwise it is deferred to Shown through _initialLoadPending.
    ''' </summary>
    Public Sub ResetLookup(Optional reloadData As Boolean = False)
        txtSearch.Clear()
        txtBarcode.Clear()
        txtfromprice.Clear()
        txttoprice.Clear()
        ' _searchUiReady is held False while stock-filter defaults are reapplied and then restored
        ' to its prior value, so the reset itself starts no search.
        Dim wasReady = _searchUiReady
        _searchUiReady = False
        ApplyDefaultStockFilterFromConfig()
        _searchUiReady = wasReady
        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If
        txtQty.Text = "1"
        ClearDetails()
        UpdateWarehouseCaption()
        _initialLoadPending = reloadData
        If reloadData AndAlso Me.IsHandleCreated Then SearchProducts()
    End Sub

    ''' <summary>
    ''' If the schema prerequisites fail, Load stops early: grid setup is skipped and _searchUiReady
    ''' stays False, so no search can be triggered on this form.
    ''' </summary>
    Private Sub frmProductPurchaseLookup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not EnsureLookupPrerequisites() Then Exit Sub
        dgw.MultiSelect = False
        dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgw.RightToLeft = RightToLeft.Yes
        ApplyOwnerSpecificLayout()
        LoadCategoryFilter()
        ' Must run before _searchUiReady is set; otherwise setting the check boxes would trigger
        ' searches during load.
        ApplyDefaultStockFilterFromConfig()
        _searchUiReady = True
        UpdateWarehouseCaption()
        FocusSearchBox()
    End Sub

    Private Sub ProductSearch_Enter(sender As Object, e As EventArgs) Handles txtSearch.Enter
        _productSearchLanguage = AppRuntimeSettings.GetProductSearchLanguage()
    End Sub

    Private Sub ProductSearch_LanguageKeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        AppRuntimeSettings.HandleProductSearchKey(txtSearch, e, _productSearchLanguage)
    End Sub

    ''' <summary>
    ''' The keep-open setting is read on each show rather than once in the constructor, so a change
    ''' in settings applies the next time the form appears.
    ''' </summary>
    Private Sub frmProductPurchaseLookup_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        _keepOpenAfterSelection = AppRuntimeSettings.GetPurchaseLookupKeepOpenAfterSelection()
        FocusSearchBox()
        If _initialLoadPending Then
            _initialLoadPending = False
            SearchProducts()
        End If
    End Sub

    ''' <summary>
    ''' Each schema step is guarded by its shared flag inside the lock, so concurrent first opens do
    ''' not both alter the table. Only the category-relationship step can fail this method; its flag
    ''' stays False on failure, so it is retried next time.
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
                If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(cs, True) Then
                    Return False
                End If
                _categoryRelationshipSchemaEnsured = True
            End If
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Adds the nullable product_name_ar column when INFORMATION_SCHEMA shows it missing. Errors
    ''' are shown in a message box and swallowed, so the caller marks the step done either way.
    ''' </summary>
    Private Sub EnsureProductArabicNameSchema()
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Dim sql As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='product_name_ar'"
                Using cmd As New SqlCommand(sql, connection)
                    ' Val tolerates a DBNull or non-numeric scalar by yielding 0, which is read as
                    ' "column missing".
                    If CInt(Val(cmd.ExecuteScalar())) = 0 Then
                        Using alterCmd As New SqlCommand("ALTER TABLE Product ADD product_name_ar NVARCHAR(200) NULL", connection)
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
    ''' Same pattern as the Arabic-name check, for the nullable ShortCode column that the search and
    ''' barcode filters match against.
    ''' </summary>
    Private Sub EnsureProductShortCodeSchema()
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Dim sql As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='ShortCode'"
                Using cmd As New SqlCommand(sql, connection)
                    If CInt(Val(cmd.ExecuteScalar())) = 0 Then
                        Using alterCmd As New SqlCommand("ALTER TABLE Product ADD ShortCode NVARCHAR(100) NULL", connection)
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
    ''' The check is run once per form instance and cached; any failure, such as a connection error,
    ''' caches False, which selects the UserID join.
    ''' </summary>
    Private Function RegistrationHasIdColumn() As Boolean
        If _registrationHasIdColumn.HasValue Then
            Return _registrationHasIdColumn.Value
        End If

        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Using checkCmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Registration' AND COLUMN_NAME='ID'", connection)
                    _registrationHasIdColumn = Convert.ToInt32(checkCmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            _registrationHasIdColumn = False
        End Try

        Return _registrationHasIdColumn.Value
    End Function

    ''' <summary>
    ''' Chooses the Registration column that is converted to INT and matched to p.EmployeeId: ID
    ''' when that column exists, otherwise UserID.
    ''' </summary>
    Private Function GetRegistrationJoinSql() As String
        If RegistrationHasIdColumn() Then
            Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.ID) = p.EmployeeId "
        End If

        Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.UserID) = p.EmployeeId "
    End Function

    ''' <summary>
    ''' A product's category is the Category name reached through its subcategory, falling back to
    ''' the SubCategory's own Category text when that join finds nothing; it is trimmed so it
    ''' compares equal to the trimmed names loaded into the combo.
    ''' </summary>
    Private Function GetResolvedCategorySqlExpression() As String
        Return "LTRIM(RTRIM(ISNULL(c.CategoryName, sc.Category)))"
    End Function

    ''' <summary>
    ''' Example: id 3 with name "North" shows "North"; id 3 with an empty name shows "3"; no id
    ''' shows the all-items text.
    ''' </summary>
    Private Function GetWarehouseFilterCaption() As String
        If _warehouseFilterId.HasValue AndAlso _warehouseFilterId.Value > 0 Then
            If _warehouseFilterName <> "" Then Return _warehouseFilterName
            Return _warehouseFilterId.Value.ToString()
        End If
        Return AllCategoriesText
    End Function


    ''' <summary>
    ''' Turns the three stock check boxes into an OR of conditions on the OUTER APPLY totals. All
    ''' three checked or none checked both mean no filtering. Example: has-stock and zero-stock
    ''' checked gives " AND ((st.MoveCount &gt; 0 AND st.Qty &gt; 0) OR (st.MoveCount &gt; 0 AND
    ''' ISNULL(st.Qty, 0) &lt;= 0)) ", which leaves out products with no movements.
    ''' </summary>
    Private Function GetHandledProductsWhereSql() As String
        ' The check boxes are created lazily, so this call makes sure they exist before their
        ' Checked values are read.
        EnsureStockFilterChecks()
        Dim needHas = _chkHasStock.Checked
        Dim needZero = _chkZeroStock.Checked
        Dim needNoMove = _chkNoMovement.Checked
        If (needHas AndAlso needZero AndAlso needNoMove) OrElse
           (Not needHas AndAlso Not needZero AndAlso Not needNoMove) Then
            Return ""
        End If
        Dim clauses As New List(Of String)
        If needHas Then clauses.Add("(st.MoveCount > 0 AND st.Qty > 0)")
        ' For a product with no movements, SUM returns NULL, so the ISNULL here and in the SELECT
        ' treat it as 0; MoveCount, being a COUNT, is 0 rather than NULL.
        If needZero Then clauses.Add("(st.MoveCount > 0 AND ISNULL(st.Qty, 0) <= 0)")
        If needNoMove Then clauses.Add("(st.MoveCount = 0)")
        Return " AND (" & String.Join(" OR ", clauses) & ") "
    End Function

    ''' <summary>
    ''' Per product, counts stock movements and sums their signed quantities, optionally limited to
    ''' the filtered warehouse and always passed through the warehouse lock helper's
    ''' hidden-warehouse filter. MAX over NULLIF of blank barcodes gives one non-blank movement
    ''' barcode, which the SELECT prefers over the product's own barcode.
    ''' </summary>
    Private Function GetStockTotalsApplySql() As String
        Dim whId As String = If(_warehouseFilterId.HasValue AndAlso _warehouseFilterId.Value > 0, " AND m.WarehouseID=@WarehouseID", "")
        whId &= WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("m.WarehouseID")
        Return " OUTER APPLY (SELECT COUNT(*) AS MoveCount, " & _
               "SUM(m.SignedQty) AS Qty, " & _
               "MAX(NULLIF(RTRIM(m.Barcode), '')) AS Barcode " & _
               "FROM dbo.StockMovement m " & _
               "WHERE m.ProductID = p.PID" & whId & ") st "
    End Function

    Private Function GetBarcodeWhereSql() As String
        Return "  AND (@barcode = '' OR " & _
               "RTRIM(ISNULL(p.Barcode,'')) LIKE @barcodeLike OR " & _
               ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@barcodeLike") & " OR " & _
               "RTRIM(p.ProductCode) LIKE @barcodeLike OR " & _
               "RTRIM(ISNULL(p.ShortCode,'')) LIKE @barcodeLike) "
    End Function
    ''' <summary>
    ''' Replaces the designer's chkInStock with three runtime check boxes in a strip added under
    ''' Panel3's existing content, and grows the panel by the strip height plus 2 (28 pixels). The
    ''' null check on _chkHasStock makes it build once per form.
    ''' </summary>
    Private Sub EnsureStockFilterChecks()
        If _chkHasStock IsNot Nothing Then Return
        chkInStock.Visible = False
        chkInStock.Enabled = False
        Dim flow As New FlowLayoutPanel With {
            .FlowDirection = FlowDirection.RightToLeft,
            .WrapContents = False,
            .AutoSize = False,
            .Height = 26,
            .Width = Panel3.ClientSize.Width - 8,
            .Location = New Point(4, Panel3.ClientSize.Height),
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right,
            .RightToLeft = RightToLeft.No,
            .BackColor = Panel3.BackColor
        }
        ' Each new check box copies chkInStock's font and colour and is wired to
        ' StockFilterCheck_CheckedChanged; because the strip flows right to left, the first box
        ' added sits at the right.
        Dim addCheck = Function(text As String) As CheckBox
                           Dim chk As New CheckBox() With {
                               .Text = text,
                               .AutoSize = True,
                               .RightToLeft = RightToLeft.Yes,
                               .Font = chkInStock.Font,
                               .ForeColor = chkInStock.ForeColor,
                               .Margin = New Padding(14, 3, 0, 0)
                           }
                           AddHandler chk.CheckedChanged, AddressOf StockFilterCheck_CheckedChanged
                           flow.Controls.Add(chk)
                           Return chk
                       End Function

        _chkHasStock = addCheck("له رصيد")
        _chkZeroStock = addCheck("من غير رصيد")
        _chkNoMovement = addCheck("لم يتم التعامل به")
        Panel3.Height += flow.Height + 2
        Panel3.Controls.Add(flow)
    End Sub

    ''' <summary>
    ''' Saves the three states to settings on every user change, ignoring save failures, then reruns
    ''' the search, but only once Load has finished.
    ''' </summary>
    Private Sub StockFilterCheck_CheckedChanged(sender As Object, e As EventArgs)
        If _loadingStockFilters Then Return
        Try
            AppRuntimeSettings.SetPurchaseLookupStockFilters(_chkHasStock.Checked, _chkZeroStock.Checked, _chkNoMovement.Checked)
        Catch
        End Try
        If _searchUiReady Then SearchProducts()
    End Sub

    ''' <summary>
    ''' Shows an expiry as month/year: Date values are formatted directly, other values are parsed
    ''' with the current culture, and unparsable text is returned trimmed.
    ''' </summary>
    Private Function FormatLookupExpiryDate(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If

        If TypeOf value Is Date Then
            Dim dtValue = DirectCast(value, Date)
            Return dtValue.ToString("MM/yyyy")
        End If

        Dim parsedDate As Date
        If Date.TryParse(value.ToString(), parsedDate) Then
            Return parsedDate.ToString("MM/yyyy")
        End If

        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Reads only the digits of the text. Four digits are MMYY with the year taken as 2000+YY, so
    ''' "05/25" becomes "05/2025"; six digits are MMYYYY, so "052027" becomes "05/2027". A month
    ''' outside 1..12, as in "1325", or any other digit count returns False.
    ''' </summary>
    Private Function TryNormalizeCompactExpiry(rawText As String, ByRef normalized As String) As Boolean
        normalized = ""
        Dim digitsOnly = New String((rawText & "").Where(AddressOf Char.IsDigit).ToArray())

        If digitsOnly.Length = 4 Then
            Dim shortMonth As Integer
            Dim shortYear As Integer
            If Integer.TryParse(digitsOnly.Substring(0, 2), shortMonth) AndAlso
               Integer.TryParse(digitsOnly.Substring(2, 2), shortYear) AndAlso
               shortMonth >= 1 AndAlso shortMonth <= 12 Then
                normalized = shortMonth.ToString("00") & "/" & (2000 + shortYear).ToString("0000")
                Return True
            End If
        End If

        If digitsOnly.Length = 6 Then
            Dim compactMonth As Integer
            Dim compactYear As Integer
            If Integer.TryParse(digitsOnly.Substring(0, 2), compactMonth) AndAlso
               Integer.TryParse(digitsOnly.Substring(2, 4), compactYear) AndAlso
               compactMonth >= 1 AndAlso compactMonth <= 12 Then
                normalized = compactMonth.ToString("00") & "/" & compactYear.ToString("0000")
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries, in order: compact digits, the exact month/year patterns, then a general
    ''' current-culture parse; text that matches none is returned as typed. Example: "5/2025" has
    ''' five digits, so the compact step fails and "M/yyyy" gives "05/2025". InvariantCulture keeps
    ''' "/" as the separator in the output.
    ''' </summary>
    Private Function NormalizeExpiryText(value As Object) As String
        Dim rawText = (If(value, "")).ToString().Trim()
        If rawText = "" Then Return ""

        Dim normalized As String = ""
        If TryNormalizeCompactExpiry(rawText, normalized) Then
            Return normalized
        End If

        Dim parsedDate As Date
        If Date.TryParseExact(rawText, {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy"},
                              Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.None,
                              parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If

        If Date.TryParse(rawText, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If

        Return rawText
    End Function

    Private Function GetTodayExpiryText() As String
        Return Date.Today.ToString("MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Falls back from the typed text to the purchase screen's default for the selected product,
    ''' then to the current month, so the result is never empty.
    ''' </summary>
    Private Function GetResolvedExpiryText() As String
        Dim normalized = NormalizeExpiryText(txtExpiryPreview.Text)
        If normalized = "" Then
            Dim selectedData = GetLookupItemData(GetSelectedProductRow())
            Dim productId = If(selectedData Is Nothing, 0, selectedData.ProductId)
            normalized = GetPurchaseDefaultExpiryText(productId)
        End If
        If normalized = "" Then
            normalized = GetTodayExpiryText()
        End If
        Return normalized
    End Function

    ''' <summary>
    ''' Uses the owner when it is a live purchase entry, otherwise asks PurchaseEntryManager for one
    ''' with its last flag False. With no purchase entry, a product id of 0 or less gives an empty
    ''' text and any real product gives the current month.
    ''' </summary>
    Private Function GetPurchaseDefaultExpiryText(productId As Integer) As String
        Dim purchaseEntry = TryCast(Me.Owner, frmPurchaseEntry)
        If purchaseEntry Is Nothing OrElse purchaseEntry.IsDisposed Then
            purchaseEntry = PurchaseEntryManager.ResolvePurchaseEntry(Me.Owner, FinanceRuntimeContext.LoggedInUserId(), FinanceRuntimeContext.LoggedInUserType(), False)
        End If

        If purchaseEntry IsNot Nothing Then
            Return purchaseEntry.GetDefaultPurchaseExpiryTextForLookup(productId)
        End If

        If productId <= 0 Then Return ""
        Return GetTodayExpiryText()
    End Function

    ''' <summary>
    ''' Zero skips the unit helper call; other quantities are converted from base units for the
    ''' purchase-lookup display.
    ''' </summary>
    Private Function ConvertLookupQtyForDisplay(productId As Integer, baseQty As Decimal) As Decimal
        If baseQty = 0D Then Return 0D
        Return ProductUnitHelper.ConvertBaseQtyForDisplay(productId, baseQty, ProductUnitHelper.StockDisplayContext.PurchaseLookup)
    End Function

    ''' <summary>
    ''' Queries the non-blank, trimmed, sorted category names only when the shared cache is empty,
    ''' then rebuilds the combo with the all-items entry first and selects it. A query failure is
    ''' shown and leaves the cache empty, so the next open tries again.
    ''' </summary>
    Private Sub LoadCategoryFilter()
        Try
            If _cachedCategoryNames Is Nothing Then
                Dim names As New List(Of String)()
                Using connection As New SqlConnection(cs)
                    connection.Open()
                    Using command As New SqlCommand("SELECT LTRIM(RTRIM(CategoryName)) FROM Category WHERE LTRIM(RTRIM(CategoryName))<>'' ORDER BY LTRIM(RTRIM(CategoryName))", connection)
                        Using reader = command.ExecuteReader()
                            While reader.Read()
                                names.Add(reader(0).ToString())
                            End While
                        End Using
                    End Using
                End Using
                _cachedCategoryNames = names
            End If
            cmbCategoryFilter.BeginUpdate()
            cmbCategoryFilter.Items.Clear()
            cmbCategoryFilter.Items.Add(AllCategoriesText)
            For Each catName As String In _cachedCategoryNames
                cmbCategoryFilter.Items.Add(catName)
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
    ''' A combo value from 1 to 3 wins; an empty or out-of-range value falls back to the product's
    ''' default purchase-lookup unit, or to the default for an empty ProductUnitInfo when no row is
    ''' selected.
    ''' </summary>
    Private Function GetSelectedUnitLevel() As Integer
        Dim selectedData = GetLookupItemData(GetSelectedProductRow())
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = If(selectedData Is Nothing,
                                                               New ProductUnitHelper.ProductUnitInfo(),
                                                               ProductUnitHelper.LoadProductUnitInfo(selectedData.ProductId))
        Dim defaultLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PurchaseLookup)

        If cmbSelectedUnit.SelectedValue IsNot Nothing Then
            Dim selectedLevel As Integer
            If Integer.TryParse(cmbSelectedUnit.SelectedValue.ToString(), selectedLevel) AndAlso selectedLevel >= 1 AndAlso selectedLevel <= 3 Then
                Return selectedLevel
            End If
        End If

        Return defaultLevel
    End Function

    ''' <summary>
    ''' Detaches the old data source before setting the member names, binds the product's unit table
    ''' and selects its default purchase-lookup level, all under _isUpdatingSelectionUi so no
    ''' recalculation fires mid-build. A Nothing item leaves the combo unbound and empty.
    ''' </summary>
    Private Sub LoadUnitOptions(item As ProductLookupItemData)
        _isUpdatingSelectionUi = True
        Try
            cmbSelectedUnit.DataSource = Nothing
            cmbSelectedUnit.DisplayMember = "DisplayName"
            cmbSelectedUnit.ValueMember = "UnitLevel"

            If item Is Nothing Then
                Return
            End If

            Dim unitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
            Dim unitTable = ProductUnitHelper.GetUnitsDataTable(unitInfo)
            cmbSelectedUnit.DataSource = unitTable
            cmbSelectedUnit.SelectedValue = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PurchaseLookup)
        Finally
            _isUpdatingSelectionUi = False
        End Try
    End Sub

    ''' <summary>
    ''' Asks StockMovementHelper for the product's balance in the filtered warehouse, or across
    ''' warehouses when no filter is set; any error yields 0. UpdateCalculatedSelectionFields treats
    ''' the result as small units.
    ''' </summary>
    Private Function GetWarehouseBalanceQty(productId As Integer, barcode As String) As Decimal
        Try
            Return StockMovementHelper.GetStockBalance(cs, productId, Nothing, _warehouseFilterId, Nothing, Nothing, False)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with the same joins, filters and parameters as the SearchProducts query, without
    ''' TOP; the two WHERE clauses must be changed together or the count and the grid will disagree.
    ''' </summary>
    Private Function GetProductsCount(selectedCategory As String, term As String, barcodeTerm As String, minPrice As Decimal?, maxPrice As Decimal?) As Integer
        Dim sql As String = "SELECT COUNT(*) " & _
                            "FROM Product p " & _
                            "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " & _
                            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " & _
                            GetStockTotalsApplySql() & _
                            "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat)  " & _
                            " AND " & ProductDealingHelper.ProductUsableSql("p") & _
                            "   AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike) " & _
                            GetBarcodeWhereSql() & _
                            "  AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice)  " & _
                            " AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice) " & _
                            GetHandledProductsWhereSql()

        Using connection As New SqlConnection(cs)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.Parameters.AddWithValue("@cat", selectedCategory)
                command.Parameters.AddWithValue("@term", term)
                command.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductLookupSearchPattern(term))
                command.Parameters.AddWithValue("@barcode", barcodeTerm)
                command.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                command.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), DBNull.Value))
                command.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), DBNull.Value))
                command.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), DBNull.Value))
                Return CInt(Val(command.ExecuteScalar()))
            End Using
        End Using
    End Function

    Private Sub SearchProducts(Optional includeTotalCount As Boolean = False)
        Dim selectedCategory = (cmbCategoryFilter.Text & "").Trim()
        ' The all-items entry is compared case-insensitively and becomes an empty @cat, which the
        ' WHERE clause treats as no category filter.
        If String.Equals(selectedCategory, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            selectedCategory = ""
        End If
        Dim term = (txtSearch.Text & "").Trim()
        Dim barcodeTerm = (txtBarcode.Text & "").Trim()
        Dim minPrice As Decimal? = ParseNullableDecimal(txtfromprice.Text)
        Dim maxPrice As Decimal? = ParseNullableDecimal(txttoprice.Text)
        ' Example: a search term "pen" typed by hand (not automatic) runs uncapped; the same term
        ' under an automatic search is capped at 500.
        Dim shouldLimitRows As Boolean = (term = "" AndAlso barcodeTerm = "" AndAlso Not minPrice.HasValue AndAlso Not maxPrice.HasValue) OrElse
                                         (_lookupTrigger IsNot Nothing AndAlso _lookupTrigger.IsAutomatic)
        Dim totalCount As Integer = -1

        If includeTotalCount AndAlso Not shouldLimitRows Then
            totalCount = GetProductsCount(selectedCategory, term, barcodeTerm, minPrice, maxPrice)
        End If

        ' CurrentQty is cast to DECIMAL(18,4) in base units; FillGrid converts it for display but
        ' colours each row from this raw value and MoveCount.
        Dim sql As String = "SELECT " & If(shouldLimitRows, "TOP (@topRows) ", "") & _
                            "p.PID, RTRIM(p.ProductCode) AS ProductCode, RTRIM(p.ProductName) AS ProductNameEn, " & _
                            "RTRIM(ISNULL(p.product_name_ar,'')) AS ProductNameAr, " & _
                            "p.CostPrice, p.SellingPrice, " & _
                            "CAST(ISNULL(st.Qty, 0) AS DECIMAL(18,4)) AS CurrentQty, " & _
                            "p.ExpiryDate AS ExpiryDate, " & _
                            "RTRIM(ISNULL(st.Barcode, ISNULL(p.Barcode,''))) AS Barcode, p.Discount, p.VAT, " & _
                            "ISNULL(st.MoveCount, 0) AS MoveCount " & _
                            "FROM Product p " & _
                            "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " & _
                            "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " & _
                            GetStockTotalsApplySql() & _
                            "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat)  " & _
                            " AND " & ProductDealingHelper.ProductUsableSql("p") & _
                            "   AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike) " & _
                            GetBarcodeWhereSql() & _
                            "  AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice)  " & _
                            " AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice) " & _
                            GetHandledProductsWhereSql() & _
                            "ORDER BY p.ProductCode"

        ' The parameter-setting lambda runs inside LoadAsync, so it must add exactly the
        ' parameters referenced by the SQL text built above, including @topRows only when TOP is
        ' present.
        FillGrid(sql,
                 Sub(command As SqlCommand)
                     If shouldLimitRows Then
                         command.Parameters.AddWithValue("@topRows", DefaultInitialRows)
                     End If
                     command.Parameters.AddWithValue("@cat", selectedCategory)
                     command.Parameters.AddWithValue("@term", term)
                     command.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductLookupSearchPattern(term))
                     command.Parameters.AddWithValue("@barcode", barcodeTerm)
                     command.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                     command.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), DBNull.Value))
                     command.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), DBNull.Value))
                     command.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), DBNull.Value))
                 End Sub,
                 totalCount)
    End Sub

    ''' <summary>
    ''' Prefers the first selected row, then the current row unless it is the new-row placeholder;
    ''' an empty grid returns Nothing.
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

    ''' <summary>
    ''' Row Tags are set by FillGrid; a row without a ProductLookupItemData Tag yields Nothing,
    ''' which callers treat as no selection.
    ''' </summary>
    Private Function GetLookupItemData(row As DataGridViewRow) As ProductLookupItemData
        If row Is Nothing Then
            Return Nothing
        End If

        Return TryCast(row.Tag, ProductLookupItemData)
    End Function

    ''' <summary>
    ''' Blank or unparsable text gives Nothing, meaning "no bound". Example: "1.2.3" passes the key
    ''' filter but fails the current-culture parse, so that price bound is ignored.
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
    ''' Empties the unit combo under the selection guard, then resets quantity to 1, bonus to 0,
    ''' clears prices and stock, and shows the purchase screen's default expiry for no product.
    ''' </summary>
    Private Sub ClearDetails()
        _isUpdatingSelectionUi = True
        cmbSelectedUnit.DataSource = Nothing
        cmbSelectedUnit.Items.Clear()
        cmbSelectedUnit.Text = ""
        _isUpdatingSelectionUi = False
        txtQty.Text = "1"
        TextBox1.Text = "0"
        txtSelectedPrice.Text = ""
        txtStock.Text = ""
        txtprice.Text = ""
        txtExpiryPreview.Text = GetPurchaseDefaultExpiryText(0)
    End Sub

    ''' <summary>
    ''' Loads the three stock filters from settings; if reading fails, it falls back to has-stock
    ''' and zero-stock checked and no-movement unchecked. _loadingStockFilters is cleared in Finally
    ''' so a failure cannot leave the change handler muted.
    ''' </summary>
    Private Sub ApplyDefaultStockFilterFromConfig()
        EnsureStockFilterChecks()
        _loadingStockFilters = True
        Try
            Try
                _chkHasStock.Checked = AppRuntimeSettings.GetPurchaseLookupShowHasStock()
                _chkZeroStock.Checked = AppRuntimeSettings.GetPurchaseLookupShowZeroStock()
                _chkNoMovement.Checked = AppRuntimeSettings.GetPurchaseLookupShowNoMovement()
            Catch
                _chkHasStock.Checked = True
                _chkZeroStock.Checked = True
                _chkNoMovement.Checked = False
            End Try
        Finally
            _loadingStockFilters = False
        End Try
    End Sub
    Private Sub UpdateWarehouseCaption()
        lblStore.Text = GetWarehouseFilterCaption()
    End Sub

    ''' <summary>
    ''' Puts the caret at the end of the search text without selecting it.
    ''' </summary>
    Private Sub FocusSearchBox()
        txtSearch.Focus()
        txtSearch.SelectionStart = txtSearch.TextLength
        txtSearch.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Moves the selection by direction rows from the current one, or to the first row when nothing
    ''' is selected, clamped to the grid. Example: 10 rows, current index 9, direction +1 gives 10,
    ''' clamped to 9. Direction 0 reselects the current row, which callers use to refresh the
    ''' details after a load.
    ''' </summary>
    Private Sub MoveGridSelection(direction As Integer)
        If dgw.Rows.Count = 0 Then
            Return
        End If

        Dim currentRow = GetSelectedProductRow()
        Dim targetIndex = If(currentRow Is Nothing, 0, currentRow.Index + direction)

        If targetIndex < 0 Then
            targetIndex = 0
        End If
        If targetIndex > dgw.Rows.Count - 1 Then
            targetIndex = dgw.Rows.Count - 1
        End If

        dgw.ClearSelection()
        ' Setting CurrentCell before Selected makes GetSelectedProductRow, which reads
        ' SelectedRows first, return the target row; UpdateSelectionDetails is then called
        ' directly so the details match even when SelectionChanged does not fire.
        dgw.CurrentCell = dgw.Rows(targetIndex).Cells(0)
        dgw.Rows(targetIndex).Selected = True
        UpdateSelectionDetails()
    End Sub

    ''' <summary>
    ''' On a real selection it reloads unit options and the default expiry, then recalculates with
    ''' the selling price reset; without one it clears all details.
    ''' </summary>
    Private Sub UpdateSelectionDetails()
        Dim row = GetSelectedProductRow()
        Dim selectedData = GetLookupItemData(row)
        If selectedData Is Nothing Then
            ClearDetails()
            Return
        End If

        LoadUnitOptions(selectedData)
        txtExpiryPreview.Text = GetPurchaseDefaultExpiryText(selectedData.ProductId)

        UpdateCalculatedSelectionFields(True)
    End Sub

    ''' <summary>
    ''' Converts the stored cost from the product's default purchase unit, and the selling price
    ''' from the "Large" unit, into the chosen unit level; the warehouse balance is converted from
    ''' small units. The selling price is overwritten only on request or when the field is empty, so
    ''' typing a quantity keeps a price the user edited.
    ''' </summary>
    Private Sub UpdateCalculatedSelectionFields(Optional resetSellingPrice As Boolean = False)
        ' Returns while the unit combo is being rebuilt, because GetSelectedUnitLevel would read a
        ' half-bound SelectedValue.
        If _isUpdatingSelectionUi Then Return

        Dim row = GetSelectedProductRow()
        Dim selectedData = GetLookupItemData(row)
        If selectedData Is Nothing Then
            Return
        End If

        Dim selectedUnitInfo = ProductUnitHelper.LoadProductUnitInfo(selectedData.ProductId)
        Dim selectedUnitLevel = GetSelectedUnitLevel()
        Dim selectedUnitCost = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(selectedUnitInfo, selectedData.CostPrice, selectedUnitInfo.DefaultPurchaseUnit, selectedUnitLevel)
        Dim selectedUnitSelling = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(selectedUnitInfo, selectedData.SellingPrice, "Large", selectedUnitLevel)
        Dim selectedUnitQty = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(selectedUnitInfo, GetWarehouseBalanceQty(selectedData.ProductId, selectedData.Barcode), selectedUnitLevel)

        txtSelectedPrice.Text = selectedUnitCost.ToString("0.####")
        txtStock.Text = selectedUnitQty.ToString("0.##")

        If resetSellingPrice OrElse txtprice.Text.Trim() = "" Then
            ' _suspendSellingPriceSync marks this write as programmatic so the txtprice
            ' TextChanged handler can tell it apart from typing.
            _suspendSellingPriceSync = True
            Try
                txtprice.Text = selectedUnitSelling.ToString("0.####")
            Finally
                _suspendSellingPriceSync = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A periodic inventory owner only receives id, code and barcode, and the form closes.
    ''' Otherwise quantity, bonus, price and expiry are normalized and the row is added to a
    ''' purchase entry that PurchaseEntryManager resolves with its last flag True; if none is found,
    ''' a warning is shown and nothing is added.
    ''' </summary>
    Private Sub ConfirmCurrentSelection()
        Dim row = GetSelectedProductRow()
        If row Is Nothing Then
            Return
        End If

        Dim selectedData = GetLookupItemData(row)
        If selectedData Is Nothing Then
            Return
        End If

        Dim periodicInventory = TryCast(Me.Owner, frmPeriodicInventory)
        If periodicInventory IsNot Nothing Then
            periodicInventory.Show()
            periodicInventory.AddSelectedPeriodicInventoryProduct(selectedData.ProductId, selectedData.ProductCode, selectedData.Barcode)
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Return
        End If

        ' Val reads the leading number and ignores the rest, so "2.5x" gives 2.5 and "abc" gives
        ' 0; zero or less becomes 1.
        Dim selectedQty As Decimal = CDec(Val(txtQty.Text))
        If selectedQty <= 0D Then
            selectedQty = 1D
        End If

        ' A bonus below zero is clamped to 0; a price of zero or less falls back to the product's
        ' stored selling price.
        Dim bonusQty As Decimal = Math.Max(0D, CDec(Val(TextBox1.Text)))
        Dim selectedPrice As Decimal = CDec(Val(txtprice.Text))

        If selectedPrice <= 0D Then
            selectedPrice = CDec(Val(selectedData.SellingPrice))
        End If

        ' The resolved expiry is written back to the box before AddProductRow reads it, so the
        ' purchase row never receives blank or compact text.
        txtExpiryPreview.Text = GetResolvedExpiryText()

        Dim purchaseEntry = PurchaseEntryManager.ResolvePurchaseEntry(Me.Owner, FinanceRuntimeContext.LoggedInUserId(), FinanceRuntimeContext.LoggedInUserType(), True)
        If purchaseEntry Is Nothing Then
            MessageBox.Show("لا توجد شاشة مشتريات نشطة لاستقبال الصنف.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        purchaseEntry.Show()
        purchaseEntry.AddProductRow(selectedData.ProductId.ToString(),
                                   selectedData.ProductCode,
                                   AppRuntimeSettings.PickProductDisplayName(selectedData.ProductNameEn, selectedData.ProductNameAr),
                                   selectedData.Barcode,
                                   CDbl(selectedData.CostPrice),
                                   selectedData.SellingPrice,
                                   selectedData.DiscountPer,
                                   selectedData.VATPer,
                                   selectedQty,
                                   GetSelectedUnitLevel(),
                                   txtExpiryPreview.Text,
                                   bonusQty,
                                   selectedPrice)

        ' With keep-open on, only quantity and bonus are reset and focus returns to the grid, so
        ' the next product can be picked at once; the chosen unit and price stay until the
        ' selection changes.
        If _keepOpenAfterSelection Then
            txtQty.Text = "1"
            TextBox1.Text = "0"
            Me.Activate()
            dgw.Focus()
        Else
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' A button search asks for the total count, so uncapped searches also run GetProductsCount,
    ''' and then the first or current row is reselected.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchProducts(True)
        If dgw.Rows.Count > 0 Then
            MoveGridSelection(0)
        End If
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click, btnOk.Click
        ConfirmCurrentSelection()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Enter runs a button search, and from the search box also moves into the grid; Down moves
    ''' into the grid when it has rows. Both suppress the key so the text box does not beep or
    ''' insert anything.
    ''' </summary>
    Private Sub LookupTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown, txtBarcode.KeyDown, txtfromprice.KeyDown, txttoprice.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch.PerformClick()

            If sender Is txtSearch AndAlso dgw.Rows.Count > 0 Then
                dgw.Focus()
                MoveGridSelection(0)
            End If

            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Down AndAlso dgw.Rows.Count > 0 Then
            dgw.Focus()
            MoveGridSelection(0)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    Private Sub cmbCategoryFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbCategoryFilter.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch.PerformClick()
            e.SuppressKeyPress = True
            e.Handled = True
            FocusSearchBox()
        End If
    End Sub

    ''' <summary>
    ''' Up and Down are handled here rather than by the grid so each move goes through
    ''' MoveGridSelection and refreshes the details. For owners other than periodic inventory,
    ''' ProcessCmdKey intercepts Enter first, so the Enter branch mainly serves the periodic owner,
    ''' where it confirms at once.
    ''' </summary>
    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter Then
            If TypeOf Me.Owner Is frmPeriodicInventory Then
                ConfirmCurrentSelection()
            ElseIf GetSelectedProductRow() IsNot Nothing Then
                txtQty.Focus()
                txtQty.SelectAll()
            End If
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Up Then
            MoveGridSelection(-1)
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Down Then
            MoveGridSelection(1)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' For owners other than periodic inventory, Enter and Tab move forward and Shift+Tab back
    ''' through grid, quantity, bonus, unit, expiry, price and OK, skipping controls that cannot
    ''' take focus; Enter on OK confirms. Example: Shift+Tab in the grid finds no earlier control
    ''' and returns to the search box. Enter or Tab in the grid with no selected row is swallowed.
    ''' Returning True stops the key from reaching the control's own handlers.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim isPeriodicLookup = TypeOf Me.Owner Is frmPeriodicInventory
        Dim navigationKey = Not isPeriodicLookup AndAlso
                            (keyData = Keys.Enter OrElse keyData = Keys.Tab OrElse keyData = (Keys.Tab Or Keys.Shift))
        If navigationKey Then
            Dim controls As Control() = {dgw, txtQty, TextBox1, cmbSelectedUnit, txtExpiryPreview, txtprice, btnOk}
            For i As Integer = 0 To controls.Length - 1
                If Not controls(i).ContainsFocus Then Continue For
                If keyData = Keys.Enter AndAlso i = controls.Length - 1 Then
                    ConfirmCurrentSelection()
                    Return True
                End If
                If i = 0 AndAlso GetSelectedProductRow() Is Nothing Then Return True
                Dim step_val As Integer = If(keyData = Keys.Enter OrElse keyData = Keys.Tab, 1, -1)
                Dim j As Integer = i + step_val
                While j >= 0 AndAlso j < controls.Length
                    If controls(j).CanSelect Then
                        ' Any open unit drop-down is closed before focus moves, so it does not
                        ' stay open over the next field.
                        cmbSelectedUnit.DroppedDown = False
                        controls(j).Focus()
                        Dim tb As TextBox = TryCast(controls(j), TextBox)
                        If tb IsNot Nothing Then tb.SelectAll()
                        Return True
                    End If
                    j += step_val
                End While
                If step_val < 0 Then
                    FocusSearchBox()
                    txtSearch.SelectAll()
                End If
                Return True
            Next
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub dgw_SelectionChanged(sender As Object, e As EventArgs) Handles dgw.SelectionChanged
        UpdateSelectionDetails()
    End Sub

    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        ConfirmCurrentSelection()
    End Sub

    Private Sub StockFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkInStock.CheckedChanged
        If Not _searchUiReady Then Return
    End Sub

    ''' <summary>
    ''' Recalculates without resetting the selling price, so a price the user typed survives
    ''' quantity edits.
    ''' </summary>
    Private Sub txtQty_TextChanged(sender As Object, e As EventArgs) Handles txtQty.TextChanged
        UpdateCalculatedSelectionFields()
    End Sub

    ''' <summary>
    ''' The numeric boxes accept only digits, "." and Backspace; several dots can still be typed,
    ''' and later parsing decides what they mean.
    ''' </summary>
    Private Sub txtQty_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtQty.KeyPress
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub PriceTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtfromprice.KeyPress, txttoprice.KeyPress
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtprice_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtprice.KeyPress
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If e.KeyChar <> ControlChars.Back AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' A user change of unit recalculates cost, stock and selling price for that unit; changes made
    ''' while the combo is rebuilt are ignored by the guard.
    ''' </summary>
    Private Sub cmbSelectedUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSelectedUnit.SelectedIndexChanged
        If _isUpdatingSelectionUi Then Return
        UpdateCalculatedSelectionFields(True)
    End Sub

    ''' <summary>
    ''' F5 resets the filters and details without reloading, so the grid keeps its current rows;
    ''' Escape closes the form.
    ''' </summary>
    Private Sub frmProductPurchaseLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F5 Then
            ResetLookup()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.Close()
            e.Handled = True
        End If
    End Sub


    Private Sub txtprice_TextChanged(sender As Object, e As EventArgs) Handles txtprice.TextChanged
        If _suspendSellingPriceSync Then Return
    End Sub

    ''' <summary>
    ''' On leaving the expiry box its text is replaced by the resolved form, for example "0525"
    ''' becomes "05/2025", and a blank box is filled with the default.
    ''' </summary>
    Private Sub txtExpiryPreview_Leave(sender As Object, e As EventArgs) Handles txtExpiryPreview.Leave
        txtExpiryPreview.Text = GetResolvedExpiryText()
    End Sub

    ''' <summary>
    ''' Allows only digits, "/" and Backspace, which covers both the compact and the month/year
    ''' forms that NormalizeExpiryText accepts.
    ''' </summary>
    Private Sub txtExpiryPreview_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExpiryPreview.KeyPress
        If e.KeyChar <> ControlChars.Back AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "/"c Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Per-row payload kept in DataGridViewRow.Tag. CurrentQty holds the quantity already converted
    ''' for display, while CostPrice and SellingPrice are the raw stored values that
    ''' UpdateCalculatedSelectionFields converts per unit.
    ''' </summary>
    Private Class ProductLookupItemData
        Public Property ProductId As Integer
        Public Property ProductCode As String = ""
        Public Property ProductNameEn As String = ""
        Public Property ProductNameAr As String = ""
        Public Property Barcode As String = ""
        Public Property CostPrice As Decimal
        Public Property SellingPrice As Decimal
        Public Property DiscountPer As Decimal
        Public Property VATPer As Decimal
        Public Property CurrentQty As Decimal
        Public Property ExpiryDateText As String = ""
    End Class

    ''' <summary>
    ''' Async void: disables the grid, awaits the query, then rebuilds every row and reselects the
    ''' first or current one. A Nothing result or a disposed form ends it quietly. The grid is
    ''' re-enabled only when no other query is still active, so overlapping searches keep it
    ''' disabled until the last one finishes.
    ''' </summary>
    Private Async Sub FillGrid(sql As String, configure As Action(Of SqlCommand), totalCount As Integer)
        Dim keepDisabledDuringAutomaticSearch = _lookupTrigger IsNot Nothing AndAlso _lookupTrigger.IsAutomatic
        dgw.Enabled = False

        Try
            Dim results = Await _lookupQuery.LoadAsync(cs, sql, configure)
            If results Is Nothing OrElse Me.IsDisposed OrElse Me.Disposing Then Return

            ' Every PID in the result is handed to the unit helper before the loop, which then
            ' converts each row's quantity through that helper.
            ProductUnitHelper.PreloadProductUnitInfo(results.Rows.Cast(Of DataRow)().[Select](Function(r) CInt(Val(r("PID")))))

            Using reader = results.CreateDataReader()
                dgw.Rows.Clear()
                Dim nameLanguage = AppRuntimeSettings.GetItemNameDisplayLanguage()
                colProductName.HeaderText = AppRuntimeSettings.ProductDisplayNameHeader(nameLanguage)
                While reader.Read()
                    Dim currentProductId = CInt(Val(reader("PID")))
                    Dim currentQty = ConvertLookupQtyForDisplay(currentProductId, CDec(Val(reader("CurrentQty"))))
                    Dim newRow As New ProductLookupItemData With {
                        .ProductId = currentProductId,
                        .ProductCode = reader("ProductCode").ToString().Trim(),
                        .ProductNameEn = reader("ProductNameEn").ToString().Trim(),
                        .ProductNameAr = reader("ProductNameAr").ToString().Trim(),
                        .CostPrice = CDec(Val(reader("CostPrice"))),
                        .SellingPrice = CDec(Val(reader("SellingPrice"))),
                        .CurrentQty = currentQty,
                        .ExpiryDateText = FormatLookupExpiryDate(reader("ExpiryDate")),
                        .Barcode = reader("Barcode").ToString().Trim(),
                        .DiscountPer = CDec(Val(reader("Discount"))),
                        .VATPer = CDec(Val(reader("VAT")))
                    }
                    ' The name column shows the Arabic name only when the display language is 1
                    ' and that name is not empty; otherwise it shows the English name.
                    Dim ind = Me.dgw.Rows.Add(
                        newRow.ProductCode,
                        If(nameLanguage <> 1 OrElse newRow.ProductNameAr = "", newRow.ProductNameEn, newRow.ProductNameAr),
                        newRow.SellingPrice.ToString("0.##"),
                        newRow.CostPrice.ToString("0.##"),
                        newRow.CurrentQty.ToString("0.##"))
                    Me.dgw.Rows(ind).Tag = newRow
                    Me.dgw.Rows(ind).DefaultCellStyle.ForeColor = ProductDealingHelper.GetLookupRowForeColor(
                        CInt(Val(reader("MoveCount"))), CDec(Val(reader("CurrentQty"))))
                End While
            End Using

            lblProductCount.Text = dgw.Rows.Count.ToString("N0")
            If dgw.Rows.Count > 0 Then
                MoveGridSelection(0)
            Else
                ClearDetails()
            End If

            ' The note is added only for automatic searches that reached the 500-row cap, telling
            ' the user that Enter runs the uncapped search.
            If keepDisabledDuringAutomaticSearch AndAlso dgw.Rows.Count >= DefaultInitialRows Then
                lblProductCount.Text += " (أول 500 نتيجة؛ Enter لعرض الكل)"
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not Me.IsDisposed AndAlso Not Me.Disposing AndAlso Not _lookupQuery.HasActiveQuery Then
                dgw.Enabled = True
            End If
        End Try
    End Sub
End Class
