' Runs a product search dialog that hands the chosen product to whichever form opened it, and adds
' bulk-selection tools when that opener is a periodic inventory form. The text boxes, category
' list, stock mode and not-audited-since option all feed one parameterized SQL query. FillGrid
' reads that query, stores a ProductLookupItemData in each row's Tag and selects the first row.
' Selecting a row rebinds its units and recomputes cost, selling price and warehouse balance for
' the chosen unit. The _searchUiReady flag must stay false while code sets filter controls, or
' their change handlers start searches early. Confirming routes the item to the first opener type
' that matches.
Imports System.Data.SqlClient
Imports System.Globalization

Public Class frmProductAuditLookup
    Private Const DefaultInitialRows As Integer = 500
    ''' <summary>
    ''' Name of the checkbox column that exists only in periodic inventory mode; every test for that
    ''' column goes through this name, and FillGrid shifts its cell values by one when the column is
    ''' present.
    ''' </summary>
    Private Const BulkSelectColumnName As String = "colBulkSelect"
    ''' <summary>
    ''' Shared text for the catch-all entry: the first item of the category list, the warehouse
    ''' caption when no warehouse is set, and the third stock-mode option. SearchProducts maps it
    ''' back to an empty category filter.
    ''' </summary>
    Private Const AllCategoriesText As String = "الكل"

    ''' <summary>
    ''' Per-row snapshot kept in the grid row's Tag; the confirm handlers read it rather than the
    ''' displayed cells, so changing cell text does not change what is sent. CurrentQty holds the
    ''' display-unit quantity, not the base one.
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
        ''' <summary>
        ''' Month/year text produced by FormatLookupExpiryDate, or the trimmed raw value when it
        ''' could not be read as a date.
        ''' </summary>
        Public Property ExpiryDateText As String = ""
    End Class

    ''' <summary>
    ''' Cached per instance: Nothing until the first schema check, then whether Registration has an
    ''' ID column; decides the join text used in every query.
    ''' </summary>
    Private _registrationHasIdColumn As Boolean? = Nothing
    Private _warehouseFilterId As Integer? = Nothing
    Private _warehouseFilterName As String = ""

    ' ── شريط تحديد الكل (للجرد الدوري) ──
    Private _chkSelectAll As CheckBox = Nothing

    ''' <summary>
    ''' Gate for change handlers: while false, filter controls can be set in code without starting
    ''' SearchProducts. Load sets it true last; ResetLookup and ConfigureStockModeUi lower it
    ''' briefly and then restore the prior value.
    ''' </summary>
    Private _searchUiReady As Boolean = False
    ''' <summary>
    ''' Raised while the unit combo is rebound or cleared, so its SelectedIndexChanged does not
    ''' recompute prices against a half-loaded list.
    ''' </summary>
    Private _isUpdatingSelectionUi As Boolean = False
    ''' <summary>
    ''' Set by ResetLookup(True); the Shown handler consumes it and runs the search once, which
    ''' covers resets made before the form has a handle.
    ''' </summary>
    Private _initialLoadPending As Boolean = False
    Private _suspendSellingPriceSync As Boolean = False
    Private _bulkSelectionColumn As DataGridViewCheckBoxColumn = Nothing
    Private _chkOnlyNotAuditedSince As CheckBox = Nothing
    Private _dtpNotAuditedSince As DateTimePicker = Nothing
    Private _cmbStockMode As ComboBox = Nothing
    ''' <summary>
    ''' Indexes into _cmbStockMode's items in the order ConfigureStockModeUi adds them; reordering
    ''' those items would change which SQL filter each index picks.
    ''' </summary>
    Private Const StockModeWithBalance As Integer = 0
    Private Const StockModeHandled As Integer = 1
    Private Const StockModeAll As Integer = 2
    ''' <summary>
    ''' Process-wide flags so the schema steps in EnsureLookupPrerequisites run once for all
    ''' instances; they are read and set under _lookupInitSyncRoot.
    ''' </summary>
    Private Shared _productArabicSchemaEnsured As Boolean = False
    Private Shared _productShortCodeSchemaEnsured As Boolean = False
    Private Shared _categoryRelationshipSchemaEnsured As Boolean = False
    ''' <summary>
    ''' Category names loaded once by LoadCategoryFilter and reused by every later instance; nothing
    ''' in this class refreshes the list.
    ''' </summary>
    Private Shared _cachedCategoryNames As List(Of String) = Nothing
    Private Shared ReadOnly _lookupInitSyncRoot As New Object()

    Public Sub New()
        InitializeComponent()
        ' The extra controls are created here, before Load, so ResetLookup can be called on a new
        ' form before it is shown.
        InitializeAuditBulkControls()
    End Sub

    ''' <summary>
    ''' Builds the not-audited filter and the select-all checkbox in code and wires their handlers.
    ''' All start hidden; only ConfigurePeriodicInventoryBulkUi shows them, and only for periodic
    ''' inventory.
    ''' </summary>
    Private Sub InitializeAuditBulkControls()
        _chkOnlyNotAuditedSince = New CheckBox() With {
            .AutoSize = True,
            .Font = New Font("Tahoma", 9, FontStyle.Bold),
            .ForeColor = Color.Maroon,
            .Location = New Point(547, 97),
            .Name = "chkOnlyNotAuditedSince",
            .Text = "الأصناف التي لم يتم جردها منذ",
            .Visible = False
        }
        _dtpNotAuditedSince = New DateTimePicker() With {
            .CustomFormat = "dd/MM/yyyy",
            .Enabled = False,
            .Format = DateTimePickerFormat.Custom,
            .Font = New Font("Tahoma", 9, FontStyle.Bold),
            .Location = New Point(382, 94),
            .Name = "dtpNotAuditedSince",
            .RightToLeft = RightToLeft.No,
            .RightToLeftLayout = True,
            .Size = New Size(156, 26),
            .Visible = False
        }

        ' Create select-all checkbox for footer
        _chkSelectAll = New CheckBox() With {
            .AutoSize = True,
            .Font = New Font("Tahoma", 9, FontStyle.Bold),
            .ForeColor = Color.DarkSlateBlue,
            .Location = New Point(529, 86),
            .Name = "chkSelectAll",
            .Text = "تحديد الكل",
            .Visible = False
        }

        ' Handlers are attached after the controls are built, so setting their initial properties
        ' does not call them.
        AddHandler _chkOnlyNotAuditedSince.CheckedChanged, AddressOf NotAuditedSinceFilterChanged
        AddHandler _dtpNotAuditedSince.ValueChanged, AddressOf NotAuditedSinceDateChanged
        AddHandler _chkSelectAll.CheckedChanged, AddressOf SelectAllCheckedChanged

        Panel3.Controls.Add(_chkOnlyNotAuditedSince)
        Panel3.Controls.Add(_dtpNotAuditedSince)
        pnlFooter.Controls.Add(_chkSelectAll)
    End Sub

    ''' <summary>
    ''' Owner is checked first and Tag is the fallback, so a caller that does not set Owner can
    ''' still pass the periodic inventory form through Tag.
    ''' </summary>
    Private Function ResolvePeriodicInventoryForm() As frmPeriodicInventory
        Dim frm = TryCast(Owner, frmPeriodicInventory)
        If frm Is Nothing Then frm = TryCast(Tag, frmPeriodicInventory)
        Return frm
    End Function

    Private Function IsPeriodicInventoryContext() As Boolean
        Return ResolvePeriodicInventoryForm() IsNot Nothing
    End Function

    ''' <summary>
    ''' Today counts as the first day of the window. A setting of 7 gives today minus 6 days; a
    ''' setting of 0 or less is raised to 1 and gives today.
    ''' </summary>
    Private Function GetDefaultNotAuditedSinceDate() As Date
        Dim days As Integer = Math.Max(1, AppRuntimeSettings.GetPeriodicInventoryRecentAuditAlertDays())
        Return Date.Today.AddDays(-(days - 1))
    End Function

    ''' <summary>
    ''' Reuses one column object across toggles and inserts it at index 0, which is why FillGrid
    ''' passes a leading False when the column is present. Removing the column drops any checks in
    ''' the rows.
    ''' </summary>
    Private Sub EnsureBulkSelectionColumnState(enabled As Boolean)
        If enabled Then
            If _bulkSelectionColumn Is Nothing Then
                _bulkSelectionColumn = New DataGridViewCheckBoxColumn() With {
                    .Name = BulkSelectColumnName,
                    .HeaderText = "",
                    .Width = 42,
                    .ReadOnly = False,
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                }
            End If

            If Not dgw.Columns.Contains(BulkSelectColumnName) Then
                dgw.Columns.Insert(0, _bulkSelectionColumn)
            End If
        ElseIf dgw.Columns.Contains(BulkSelectColumnName) Then
            dgw.Columns.Remove(BulkSelectColumnName)
        End If
    End Sub

    ''' <summary>
    ''' Switches between plain lookup and periodic-inventory bulk mode. It sets a taller filter
    ''' panel to reveal the not-audited row, the button captions, the visibility of the extra
    ''' controls and the checkbox column.
    ''' </summary>
    Private Sub ConfigurePeriodicInventoryBulkUi()
        Dim enabled As Boolean = IsPeriodicInventoryContext()

        Panel3.Height = If(enabled, 126, 94)

        ' Must run after ApplyArabicCaptions, which writes the plain captions that this call
        ' overrides in bulk mode.
        btnSelect.Text = If(enabled, "إضافة الحالي", "اختيار")
        btnOk.Text = If(enabled, "إضافة المحدد", "موافق")

        If _chkOnlyNotAuditedSince IsNot Nothing Then
            _chkOnlyNotAuditedSince.Visible = enabled
            ' Unchecking fires NotAuditedSinceFilterChanged; both callers keep _searchUiReady
            ' false at this point, so the handler only toggles the date picker.
            If enabled Then _chkOnlyNotAuditedSince.Checked = False
        End If

        If _dtpNotAuditedSince IsNot Nothing Then
            _dtpNotAuditedSince.Visible = enabled
            ' The date is reset to the default window on every call, so F5 and each reopen discard
            ' a date the user picked.
            _dtpNotAuditedSince.Value = GetDefaultNotAuditedSinceDate()
            _dtpNotAuditedSince.Enabled = enabled AndAlso _chkOnlyNotAuditedSince IsNot Nothing AndAlso _chkOnlyNotAuditedSince.Checked
        End If

        ' Show select-all checkbox in footer
        If _chkSelectAll IsNot Nothing Then
            _chkSelectAll.Visible = enabled
            _chkSelectAll.Checked = False
        End If

        EnsureBulkSelectionColumnState(enabled)
        ' The grid stays editable so the checkbox cells can be toggled; single selection keeps the
        ' current-row path and the checked-rows path distinct.
        dgw.ReadOnly = False
        dgw.MultiSelect = False
    End Sub

    Private Sub ApplyArabicCaptions()
        Text = "بحث عن صنف"
        Label1.Text = "بحث عن صنف"
        Label12.Text = "المخزن"
        btnSelect.Text = "اختيار"
        btnSearch.Text = "بحث"
        chkInStock.Text = "تم التعامل معه"
        Label2.Text = "اسم صنف"
        Label3.Text = "الفئة"
        Label4.Text = "باركود"
        Label13.Text = "من سعر"
        Label14.Text = "إلى سعر"
        Label5.Text = "الوحدة"
        Label9.Text = "الرصيد"
        Label11.Text = "عدد الأصناف"
        btnOk.Text = "موافق"
        btnCancel.Text = "إلغاء"

        colProductCode.HeaderText = "كود"
        colProductName.HeaderText = "اسم الصنف الإنجليزي"
        colSalesPrice.HeaderText = "سعر البيع"
        colCostPrice.HeaderText = "سعر شراء"
        colBalance.HeaderText = "الكمية المتاحة"
    End Sub

    ''' <summary>
    ''' Hides the quantity, price and expiry inputs with their labels and moves the unit and balance
    ''' fields left. The hidden boxes still exist, and the selection code still writes to them.
    ''' </summary>
    Private Sub ApplyAuditLayout()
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
    ''' A non-positive id and Nothing both mean no warehouse filter; the name is trimmed, and
    ''' Nothing becomes empty. Only the caption is refreshed; the grid is not re-queried until the
    ''' next search.
    ''' </summary>
    Public Sub SetWarehouseFilterContext(warehouseId As Integer?, warehouseName As String)
        If warehouseId.HasValue AndAlso warehouseId.Value > 0 Then
            _warehouseFilterId = warehouseId.Value
        Else
            _warehouseFilterId = Nothing
        End If
        _warehouseFilterName = (If(warehouseName, "")).Trim()
        UpdateWarehouseCaption()
    End Sub

    Public Sub ClearWarehouseFilterContext()
        _warehouseFilterId = Nothing
        _warehouseFilterName = ""
        UpdateWarehouseCaption()
    End Sub

    ''' <summary>
    ''' Clears the filter inputs and detail fields and restores the mode-dependent controls. With
    ''' reloadData True, the search runs now if the handle exists, and Shown may also run it. With
    ''' False (the F5 path), the grid keeps its current rows.
    ''' </summary>
    Public Sub ResetLookup(Optional reloadData As Boolean = False)
        txtSearch.Clear()
        txtBarcode.Clear()
        txtfromprice.Clear()
        txttoprice.Clear()
        ' The configuration calls below set checkboxes and the stock mode combo, and each of those
        ' handlers could start a search. The flag is lowered for them and then restored rather
        ' than forced true, so a reset before Load stays inert.
        Dim previousInitState As Boolean = _searchUiReady
        _searchUiReady = False
        ConfigurePeriodicInventoryBulkUi()
        ApplyDefaultStockFilterFromConfig()
        ConfigureStockModeUi()
        _searchUiReady = previousInitState
        If cmbCategoryFilter.Items.Contains(AllCategoriesText) Then
            cmbCategoryFilter.SelectedItem = AllCategoriesText
        ElseIf cmbCategoryFilter.Items.Count > 0 Then
            cmbCategoryFilter.SelectedIndex = 0
        End If
        txtQty.Text = "1"
        ClearDetails()
        UpdateWarehouseCaption()
        ' Overwritten on every call, so a later reset without reload cancels a first search that
        ' is still pending.
        _initialLoadPending = reloadData
        If reloadData AndAlso IsHandleCreated Then
            SearchProducts()
        End If
    End Sub

    Private Sub frmProductAuditLookup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' A failure in the category schema step aborts the rest of setup, leaving captions,
        ' filters and _searchUiReady unset.
        If Not EnsureLookupPrerequisites() Then Return
        dgw.MultiSelect = False
        dgw.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgw.RightToLeft = RightToLeft.Yes
        ApplyArabicCaptions()
        ApplyAuditLayout()
        ConfigurePeriodicInventoryBulkUi()
        LoadCategoryFilter()
        ApplyDefaultStockFilterFromConfig()
        ConfigureStockModeUi()
        ' Enabled only after every filter control has its starting value, so none of the setup
        ' above triggers a query. Load itself does not search; the first query comes from Shown or
        ' from a user action.
        _searchUiReady = True
        UpdateWarehouseCaption()
        FocusSearchBox()
    End Sub

    ''' <summary>
    ''' Each time the form becomes visible, the stock mode combo is shown or hidden for the current
    ''' owner and reset to the with-balance option.
    ''' </summary>
    Private Sub frmProductAuditLookup_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then ConfigureStockModeUi()
    End Sub

    ''' <summary>
    ''' Focus is set again once the form is on screen, and a pending first search runs here once so
    ''' its rows appear on the shown form.
    ''' </summary>
    Private Sub frmProductAuditLookup_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        FocusSearchBox()
        If _initialLoadPending Then
            _initialLoadPending = False
            SearchProducts()
        End If
    End Sub

    ''' <summary>
    ''' Runs each one-time schema step under a shared lock, so concurrent callers run it once. The
    ''' two column steps set their flag after returning, even if they showed an error. Only the
    ''' category step can make this return False, and its flag then stays false so the next form
    ''' retries.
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
                If Not DatabaseUpgradeHelper.EnsureCategoryRelationshipSchema(cs, True) Then Return False
                _categoryRelationshipSchemaEnsured = True
            End If
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Adds the nullable product_name_ar column when INFORMATION_SCHEMA lists no such column on
    ''' Product. The search SQL reads this column, so it must exist before the first query. Errors
    ''' are shown in a message box and not rethrown.
    ''' </summary>
    Private Sub EnsureProductArabicNameSchema()
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim sql As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='product_name_ar'"
                Using cmd As New SqlCommand(sql, cn)
                    ' Val turns the scalar into a number; a count of zero means the column is
                    ' absent.
                    Dim exists As Integer = CInt(Val(cmd.ExecuteScalar()))
                    If exists = 0 Then
                        Using cmd2 As New SqlCommand("ALTER TABLE Product ADD product_name_ar NVARCHAR(200) NULL", cn)
                            cmd2.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for ShortCode, which both the term and barcode predicates match against.
    ''' </summary>
    Private Sub EnsureProductShortCodeSchema()
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Dim sql As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Product' AND COLUMN_NAME='ShortCode'"
                Using cmd As New SqlCommand(sql, cn)
                    Dim exists As Integer = CInt(Val(cmd.ExecuteScalar()))
                    If exists = 0 Then
                        Using cmd2 As New SqlCommand("ALTER TABLE Product ADD ShortCode NVARCHAR(100) NULL", cn)
                            cmd2.ExecuteNonQuery()
                        End Using
                    End If
                End Using
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Looked up once per form. Any failure is cached as False, so the join falls back to UserID
    ''' for the rest of the form's life.
    ''' </summary>
    Private Function RegistrationHasIdColumn() As Boolean
        If _registrationHasIdColumn.HasValue Then
            Return _registrationHasIdColumn.Value
        End If

        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME='Registration' AND COLUMN_NAME='ID'", cn)
                    _registrationHasIdColumn = Convert.ToInt32(cmd.ExecuteScalar()) > 0
                End Using
            End Using
        Catch
            _registrationHasIdColumn = False
        End Try

        Return _registrationHasIdColumn.Value
    End Function

    ''' <summary>
    ''' TRY_CONVERT yields NULL for non-numeric ids, so such Registration rows simply fail to match
    ''' instead of raising a conversion error. As a LEFT JOIN, it never removes products from the
    ''' result.
    ''' </summary>
    Private Function GetRegistrationJoinSql() As String
        If RegistrationHasIdColumn() Then
            Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.ID) = p.EmployeeId "
        End If

        Return " LEFT JOIN Registration r ON TRY_CONVERT(INT, r.UserID) = p.EmployeeId "
    End Function

    ''' <summary>
    ''' Prefers the linked Category name and falls back to the subcategory's own Category text when
    ''' the join finds no row. The result is trimmed so it compares equal to the trimmed names in
    ''' the filter list.
    ''' </summary>
    Private Function GetResolvedCategorySqlExpression() As String
        Return "LTRIM(RTRIM(ISNULL(c.CategoryName, sc.Category)))"
    End Function

    ''' <summary>
    ''' Example: id 3 with an empty name shows "3"; no id shows the catch-all text.
    ''' </summary>
    Private Function GetWarehouseFilterCaption() As String
        If _warehouseFilterId.HasValue AndAlso _warehouseFilterId.Value > 0 Then
            If _warehouseFilterName <> "" Then Return _warehouseFilterName
            Return _warehouseFilterId.Value.ToString()
        End If

        Return AllCategoriesText
    End Function

    ''' <summary>
    ''' Only Owner is consulted here, unlike the periodic check, so a transfer form passed only
    ''' through Tag keeps the plain checkbox.
    ''' </summary>
    Private Function IsTransferContext() As Boolean
        Return TypeOf Owner Is frmWarehouseTransfer
    End Function

    ''' <summary>
    ''' In transfer context, a three-way combo is created once and laid over chkInStock, which is
    ''' then hidden. In other contexts, the combo (if it exists) is hidden and the checkbox is
    ''' shown.
    ''' </summary>
    Private Sub ConfigureStockModeUi()
        Dim transferContext = IsTransferContext()
        If transferContext AndAlso _cmbStockMode Is Nothing AndAlso chkInStock.Parent IsNot Nothing Then
            _cmbStockMode = New ComboBox() With {
                .DropDownStyle = ComboBoxStyle.DropDownList,
                .Font = chkInStock.Font,
                .Location = chkInStock.Location,
                .Width = Math.Max(132, chkInStock.Width),
                .RightToLeft = RightToLeft.Yes
            }
            _cmbStockMode.Items.AddRange(New Object() {"برصيد", "تم التعامل معه", AllCategoriesText})
            chkInStock.Parent.Controls.Add(_cmbStockMode)
            _cmbStockMode.BringToFront()
            ' The lambda re-checks the gate, the handle and visibility, so programmatic index
            ' changes and changes on a hidden form do not query.
            AddHandler _cmbStockMode.SelectedIndexChanged, Sub() If _searchUiReady AndAlso IsHandleCreated AndAlso Visible Then SearchProducts()
        End If

        If _cmbStockMode IsNot Nothing Then
            _cmbStockMode.Visible = transferContext
            Dim previousState As Boolean = _searchUiReady
            _searchUiReady = False
            ' Reset under a lowered gate so this assignment does not itself trigger the handler's
            ' search.
            _cmbStockMode.SelectedIndex = StockModeWithBalance
            _searchUiReady = previousState
        End If

        chkInStock.Visible = Not transferContext
    End Sub

    ''' <summary>
    ''' Returns the stock predicate appended to WHERE. With the combo visible: "all" adds nothing,
    ''' "with balance" keeps products whose summed SignedQty is above zero, and "handled" falls out
    ''' of the Select to the EXISTS test below. Without the combo, an unchecked chkInStock adds
    ''' nothing and a checked one uses the EXISTS test.
    ''' </summary>
    Private Function GetHandledProductsWhereSql() As String
        If _cmbStockMode IsNot Nothing AndAlso _cmbStockMode.Visible Then
            Select Case _cmbStockMode.SelectedIndex
                Case StockModeAll
                    Return ""
                Case StockModeWithBalance
                    ' The subquery sums every movement of the product, limited to the filtered
                    ' warehouse when one is set, independently of the outer join. A product with
                    ' +10 and -10 sums to 0 and is excluded.
                    Return " AND (SELECT ISNULL(SUM(bal.SignedQty), 0) FROM dbo.StockMovement bal WHERE bal.ProductID = p.PID" &
                        If(_warehouseFilterId.HasValue AndAlso _warehouseFilterId.Value > 0, " AND bal.WarehouseID=@WarehouseID", "") &
                        ") > 0 "
                Case Else
            End Select
        ElseIf Not chkInStock.Checked Then
            Return ""
        End If

        ' "Handled" means at least one stock movement exists, regardless of the resulting balance.
        If _warehouseFilterId.HasValue AndAlso _warehouseFilterId.Value > 0 Then
            Return " AND EXISTS (SELECT 1 FROM dbo.StockMovement handled WHERE handled.ProductID = p.PID AND handled.WarehouseID=@WarehouseID) "
        End If

        Return " AND EXISTS (SELECT 1 FROM dbo.StockMovement handled WHERE handled.ProductID = p.PID) "
    End Function

    Private Function ShouldFilterNotAuditedSince() As Boolean
        Return IsPeriodicInventoryContext() AndAlso _chkOnlyNotAuditedSince IsNot Nothing AndAlso _chkOnlyNotAuditedSince.Checked
    End Function

    Private Function GetNotAuditedSinceDateValue() As Date
        If _dtpNotAuditedSince Is Nothing Then Return GetDefaultNotAuditedSinceDate()
        Return _dtpNotAuditedSince.Value.Date
    End Function

    Private Function GetNotAuditedSinceWhereSql() As String
        If Not ShouldFilterNotAuditedSince() Then Return ""
        Return " AND NOT EXISTS (" & vbLf &
            "    SELECT 1" & vbLf &
            "    FROM dbo.PeriodicInventoryDetails pid" & vbLf &
            "    INNER JOIN dbo.PeriodicInventoryHeader pih ON pih.AuditID = pid.AuditID" & vbLf &
            "    WHERE pid.ProductID = p.PID" & vbLf &
            "      AND (@WarehouseID IS NULL OR pih.WarehouseID=@WarehouseID)" & vbLf &
            "      AND ISNULL(pih.StatusID, 2) IN (0, 1)" & vbLf &
            "      AND pih.AuditDate >= @NotAuditedSinceDate" & vbLf &
            ") "
    End Function

    ''' <summary>
    ''' Turns the ExpiryDate column into month/year text. DBNull or Nothing gives "", and a Date or
    ''' text the current culture can parse gives MM/yyyy. Anything else is returned trimmed.
    ''' </summary>
    Private Function FormatLookupExpiryDate(value As Object) As String
        If value Is Nothing OrElse DBNull.Value.Equals(value) Then Return ""

        Dim expiryDate As Date
        If TypeOf value Is Date Then
            expiryDate = CType(value, Date)
            Return expiryDate.ToString("MM/yyyy")
        End If

        If Date.TryParse(value.ToString(), expiryDate) Then
            Return expiryDate.ToString("MM/yyyy")
        End If

        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Reads an expiry typed without separators after stripping non-digits. Four digits are MMYY
    ''' with the year taken as 2000+YY ("0325" or "03/25" become "03/2025"). Six digits are MMYYYY
    ''' ("122030" becomes "12/2030"). A month outside 1..12, such as "1325", or any other digit
    ''' count returns False with normalized empty.
    ''' </summary>
    Private Function TryNormalizeCompactExpiry(rawText As String, ByRef normalized As String) As Boolean
        normalized = ""

        Dim digits As String = New String(If(rawText, "").Where(AddressOf Char.IsDigit).ToArray())
        If digits.Length = 4 Then
            Dim monthPart As Integer
            Dim yearPart As Integer
            If Integer.TryParse(digits.Substring(0, 2), monthPart) AndAlso
               Integer.TryParse(digits.Substring(2, 2), yearPart) AndAlso
               monthPart >= 1 AndAlso monthPart <= 12 Then
                normalized = monthPart.ToString("00") & "/" & (2000 + yearPart).ToString("0000")
                Return True
            End If
        End If

        If digits.Length = 6 Then
            Dim monthPart As Integer
            Dim yearPart As Integer
            If Integer.TryParse(digits.Substring(0, 2), monthPart) AndAlso
               Integer.TryParse(digits.Substring(2, 4), yearPart) AndAlso
               monthPart >= 1 AndAlso monthPart <= 12 Then
                normalized = monthPart.ToString("00") & "/" & yearPart.ToString("0000")
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Tries the compact digit form first, then the exact month/year patterns in the invariant
    ''' culture, then a general current-culture parse. Text that passes none is returned as typed.
    ''' Example: "3/2025" has five digits, so "M/yyyy" catches it and it becomes "03/2025".
    ''' </summary>
    Private Function NormalizeExpiryText(value As Object) As String
        Dim raw As String = If(value Is Nothing, "", value.ToString()).Trim()
        If raw = "" Then Return ""

        Dim normalized As String = ""
        If TryNormalizeCompactExpiry(raw, normalized) Then Return normalized

        Dim parsedDate As Date
        If Date.TryParseExact(raw, {"MM/yyyy", "M/yyyy", "MM-yyyy", "M-yyyy"},
                              CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", CultureInfo.InvariantCulture)
        End If

        If Date.TryParse(raw, parsedDate) Then
            Return parsedDate.ToString("MM/yyyy", CultureInfo.InvariantCulture)
        End If

        Return raw
    End Function

    Private Function GetTodayExpiryText() As String
        Return Date.Today.ToString("MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Empty or whitespace input resolves to the current month rather than an empty expiry.
    ''' </summary>
    Private Function GetResolvedExpiryText() As String
        Dim normalized As String = NormalizeExpiryText(txtExpiryPreview.Text)
        If normalized = "" Then normalized = GetTodayExpiryText()
        Return normalized
    End Function

    ''' <summary>
    ''' Grid balances are shown in the unit chosen for the periodic inventory display context, not
    ''' necessarily the base unit stored in StockMovement.
    ''' </summary>
    Private Function ConvertLookupQtyForDisplay(productId As Integer, baseQty As Decimal) As Decimal
        Return ProductUnitHelper.ConvertBaseQtyForDisplay(productId, baseQty, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
    End Function

    ''' <summary>
    ''' Reads names from the Category table only on first use per process; later calls rebuild the
    ''' combo from the cached list. If the read fails, the cache stays Nothing, the error is shown,
    ''' and the next call tries again.
    ''' </summary>
    Private Sub LoadCategoryFilter()
        Try
            Dim categoryNames As List(Of String) = _cachedCategoryNames
            If categoryNames Is Nothing Then
                categoryNames = New List(Of String)()
                Using cn As New SqlConnection(cs)
                    cn.Open()
                    Using cmd As New SqlCommand("SELECT LTRIM(RTRIM(CategoryName)) FROM Category WHERE LTRIM(RTRIM(CategoryName))<>'' ORDER BY LTRIM(RTRIM(CategoryName))", cn)
                        Using rd As SqlDataReader = cmd.ExecuteReader()
                            While rd.Read()
                                categoryNames.Add(rd(0).ToString())
                            End While
                        End Using
                    End Using
                End Using
                ' Assigned only after the reader finishes, so a failed read never leaves a partial
                ' list cached.
                _cachedCategoryNames = categoryNames
            End If

            cmbCategoryFilter.BeginUpdate()
            cmbCategoryFilter.Items.Clear()
            cmbCategoryFilter.Items.Add(AllCategoriesText)
            For Each categoryName As String In categoryNames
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
    ''' Uses the combo's value when it parses to 1, 2 or 3. Otherwise it falls back to the product's
    ''' default display unit for periodic inventory, or to the default for an empty unit info when
    ''' no row is selected.
    ''' </summary>
    Private Function GetSelectedUnitLevel() As Integer
        Dim item As ProductLookupItemData = GetLookupItemData(GetSelectedProductRow())
        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = If(item Is Nothing, New ProductUnitHelper.ProductUnitInfo(), ProductUnitHelper.LoadProductUnitInfo(item.ProductId))
        Dim defaultUnitLevel = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PeriodicInventory)

        If cmbSelectedUnit.SelectedValue IsNot Nothing Then
            Dim unitLevel As Integer
            If Integer.TryParse(cmbSelectedUnit.SelectedValue.ToString(), unitLevel) AndAlso unitLevel >= 1 AndAlso unitLevel <= 3 Then
                Return unitLevel
            End If
        End If

        Return defaultUnitLevel
    End Function

    ''' <summary>
    ''' Rebinds the unit combo for the given product and preselects its default display unit. The
    ''' update flag stays raised throughout, and Finally lowers it even on the early exit for
    ''' Nothing, so the binding never triggers price recalculation.
    ''' </summary>
    Private Sub LoadUnitOptions(item As ProductLookupItemData)
        _isUpdatingSelectionUi = True

        Try
            ' DataSource is cleared before DisplayMember and ValueMember are reassigned, so the
            ' members are not applied to the previous table.
            cmbSelectedUnit.DataSource = Nothing
            cmbSelectedUnit.DisplayMember = "DisplayName"
            cmbSelectedUnit.ValueMember = "UnitLevel"

            If item Is Nothing Then Exit Sub

            Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
            Dim unitTable As DataTable = ProductUnitHelper.GetUnitsDataTable(unitInfo)

            cmbSelectedUnit.DataSource = unitTable
            cmbSelectedUnit.SelectedValue = ProductUnitHelper.GetDefaultDisplayUnitLevel(unitInfo, ProductUnitHelper.StockDisplayContext.PeriodicInventory)
        Finally
            _isUpdatingSelectionUi = False
        End Try
    End Sub

    ''' <summary>
    ''' Balance for the current warehouse filter, or for all warehouses when the filter is Nothing;
    ''' any error in the lookup is reported as zero stock.
    ''' </summary>
    Private Function GetWarehouseBalanceQty(productId As Integer, barcode As String) As Decimal
        Try
            Return StockMovementHelper.GetStockBalance(cs, productId, Nothing, _warehouseFilterId, Nothing, Nothing, False)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Counts distinct products matching the same filters as SearchProducts by wrapping the grouped
    ''' query in a derived table, so the stock movement join does not inflate the count. Its WHERE
    ''' text must stay identical to SearchProducts' for the count to match the grid.
    ''' </summary>
    Private Function GetProductsCount(selectedCategory As String, term As String, barcodeTerm As String, minPrice As Decimal?, maxPrice As Decimal?) As Integer
        Dim sql As String = "SELECT COUNT(*) FROM (" &
                        "SELECT p.PID " &
                        "FROM Product p " &
                        "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " &
                        "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " &
                        GetRegistrationJoinSql() &
                        "LEFT JOIN dbo.StockMovement sm ON sm.ProductID = p.PID AND (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID) " &
                        WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("sm.WarehouseID") &
                        "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat) " &
                        "  AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike) " &
                        "  AND (@barcode = '' OR RTRIM(ISNULL(p.Barcode,'')) LIKE @barcodeLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@barcodeLike") & " OR RTRIM(p.ProductCode) LIKE @barcodeLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @barcodeLike) " &
                        "  AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice) " &
                        "  AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice) " &
                        GetHandledProductsWhereSql() &
                        GetNotAuditedSinceWhereSql() &
                        "GROUP BY p.PID " &
                        ") purchaseRows"

        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                cmd.Parameters.AddWithValue("@cat", selectedCategory)
                cmd.Parameters.AddWithValue("@term", term)
                cmd.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductSearchPattern(term, False))
                cmd.Parameters.AddWithValue("@barcode", barcodeTerm)
                cmd.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                cmd.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), DBNull.Value))
                cmd.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), DBNull.Value))
                ' The date parameter is added only when the fragment that references it was
                ' appended; both places call ShouldFilterNotAuditedSince, so they must not
                ' diverge.
                If ShouldFilterNotAuditedSince() Then
                    cmd.Parameters.AddWithValue("@NotAuditedSinceDate", GetNotAuditedSinceDateValue())
                End If
                Return CInt(Val(cmd.ExecuteScalar()))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs the query with the parameters that configure supplies, rebuilds the grid rows from the
    ''' reader, updates the product count and selects the first row. Any exception, including a SQL
    ''' error, is shown in a message box and leaves the grid as far as it was filled.
    ''' </summary>
    Private Sub FillGrid(sql As String, configure As Action(Of SqlCommand), totalCount As Integer)
        Try
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    configure?.Invoke(cmd)
                    Using rd As SqlDataReader = cmd.ExecuteReader()
                        ' Rows are cleared only after ExecuteReader succeeds, so a query that
                        ' fails to start leaves the previous results on screen.
                        dgw.Rows.Clear()
                        ' The display language is read once per fill. Mode 1 shows the Arabic name
                        ' where a product has one and falls back to the English name otherwise.
                        Dim languageMode As Integer = AppRuntimeSettings.GetItemNameDisplayLanguage()
                        colProductName.HeaderText = AppRuntimeSettings.ProductDisplayNameHeader(languageMode)

                        While rd.Read()
                            ' Val-based conversion turns DBNull or unparsable values into 0
                            ' instead of throwing.
                            Dim productId As Integer = CInt(Val(rd("PID")))
                            Dim displayStockQty As Decimal = ConvertLookupQtyForDisplay(productId, CDec(Val(rd("CurrentQty"))))
                            Dim item As New ProductLookupItemData() With {
                                .ProductId = productId,
                                .ProductCode = rd("ProductCode").ToString().Trim(),
                                .ProductNameEn = rd("ProductNameEn").ToString().Trim(),
                                .ProductNameAr = rd("ProductNameAr").ToString().Trim(),
                                .CostPrice = CDec(Val(rd("CostPrice"))),
                                .SellingPrice = CDec(Val(rd("SellingPrice"))),
                                .CurrentQty = displayStockQty,
                                .ExpiryDateText = FormatLookupExpiryDate(rd("ExpiryDate")),
                                .Barcode = rd("Barcode").ToString().Trim(),
                                .DiscountPer = CDec(Val(rd("Discount"))),
                                .VATPer = CDec(Val(rd("VAT")))
                            }

                            Dim rowIndex As Integer
                            If dgw.Columns.Contains(BulkSelectColumnName) Then
                                ' Values are positional. With the checkbox column at index 0, the
                                ' leading False fills it and the rest shift by one, so both
                                ' branches must follow the designer column order. "0.##" shows at
                                ' most two decimals, e.g. 12.3456 becomes "12.35".
                                rowIndex = dgw.Rows.Add(
                                False,
                                item.ProductCode,
                                If(languageMode = 1 AndAlso item.ProductNameAr <> "", item.ProductNameAr, item.ProductNameEn),
                                item.SellingPrice.ToString("0.##"),
                                item.CostPrice.ToString("0.##"),
                                item.CurrentQty.ToString("0.##"))
                            Else
                                rowIndex = dgw.Rows.Add(
                                item.ProductCode,
                                If(languageMode = 1 AndAlso item.ProductNameAr <> "", item.ProductNameAr, item.ProductNameEn),
                                item.SellingPrice.ToString("0.##"),
                                item.CostPrice.ToString("0.##"),
                                item.CurrentQty.ToString("0.##"))
                            End If
                            ' The item is attached to the row so that selection, checks and
                            ' confirmation work from it instead of from the formatted cell text.
                            dgw.Rows(rowIndex).Tag = item
                        End While
                    End Using
                End Using
            End Using

            ' The count reflects the rows loaded, which for an unfiltered open is at most
            ' DefaultInitialRows, not the total number of products.
            lblProductCount.Text = dgw.Rows.Count.ToString("N0")
            ' Clearing select-all after a reload keeps it in line with the fresh rows, which all
            ' start unchecked.
            If _chkSelectAll IsNot Nothing Then _chkSelectAll.Checked = False
            If dgw.Rows.Count > 0 Then
                ' With no current row yet, direction 0 lands on index 0.
                MoveGridSelection(0)
            Else
                ClearDetails()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads and trims all filters, treats the catch-all category text as no category, and builds
    ''' one grouped query whose SUM over the joined movements gives each product's balance.
    ''' includeTotalCount also runs GetProductsCount when some text or price filter is set.
    ''' </summary>
    Private Sub SearchProducts(Optional includeTotalCount As Boolean = False)
        Dim selectedCategory As String = (If(cmbCategoryFilter.Text, "")).Trim()
        If String.Equals(selectedCategory, AllCategoriesText, StringComparison.OrdinalIgnoreCase) Then
            selectedCategory = ""
        End If
        Dim term As String = (If(txtSearch.Text, "")).Trim()
        Dim barcodeTerm As String = (If(txtBarcode.Text, "")).Trim()
        Dim minPrice As Decimal? = ParseNullableDecimal(txtfromprice.Text)
        Dim maxPrice As Decimal? = ParseNullableDecimal(txttoprice.Text)
        ' Only the text and price inputs count here. A chosen category or stock mode alone still
        ' gets the TOP cap, so a category picked with all boxes empty returns at most 500 rows.
        Dim isDefaultReload As Boolean = term = "" AndAlso barcodeTerm = "" AndAlso Not minPrice.HasValue AndAlso Not maxPrice.HasValue
        Dim totalCount As Integer = -1

        If includeTotalCount AndAlso Not isDefaultReload Then
            totalCount = GetProductsCount(selectedCategory, term, barcodeTerm, minPrice, maxPrice)
        End If

        ' Barcode prefers the highest barcode recorded on the product's movements and falls back
        ' to the product's own barcode.
        Dim sql As String = "SELECT " & If(isDefaultReload, "TOP (@topRows) ", "") &
                        "p.PID, RTRIM(p.ProductCode) AS ProductCode, RTRIM(p.ProductName) AS ProductNameEn, RTRIM(ISNULL(p.product_name_ar,'')) AS ProductNameAr, p.CostPrice, p.SellingPrice, CAST(ISNULL(SUM(sm.SignedQty), 0) AS DECIMAL(18,4)) AS CurrentQty, p.ExpiryDate AS ExpiryDate, RTRIM(ISNULL(MAX(sm.Barcode), ISNULL(p.Barcode,''))) AS Barcode, p.Discount, p.VAT " &
                        "FROM Product p " &
                        "INNER JOIN SubCategory sc ON p.SubCategoryID = sc.ID " &
                        "LEFT JOIN Category c ON sc.CategoryID = c.CategoryID " &
                        GetRegistrationJoinSql() &
                        "LEFT JOIN dbo.StockMovement sm ON sm.ProductID = p.PID AND (@WarehouseID IS NULL OR sm.WarehouseID=@WarehouseID) " &
                        WarehouseLockHelper.GetLookupHiddenWarehouseFilterSql("sm.WarehouseID") &
                        "WHERE (@cat = '' OR " & GetResolvedCategorySqlExpression() & " = @cat) " &
                        "  AND (@term = '' OR RTRIM(p.ProductName) LIKE @termLike OR RTRIM(ISNULL(p.product_name_ar,'')) LIKE @termLike OR RTRIM(p.ProductCode) LIKE @termLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @termLike) " &
                        "  AND (@barcode = '' OR RTRIM(ISNULL(p.Barcode,'')) LIKE @barcodeLike OR " & ProductBarcodeHelper.ProductBarcodeLikeSql("p", "@barcodeLike") & " OR RTRIM(p.ProductCode) LIKE @barcodeLike OR RTRIM(ISNULL(p.ShortCode,'')) LIKE @barcodeLike) " &
                        "  AND (@minPrice IS NULL OR ISNULL(p.SellingPrice,0) >= @minPrice) " &
                        "  AND (@maxPrice IS NULL OR ISNULL(p.SellingPrice,0) <= @maxPrice) " &
                        GetHandledProductsWhereSql() &
                        GetNotAuditedSinceWhereSql() &
                        "GROUP BY p.PID, p.ProductCode, p.ProductName, p.product_name_ar, p.CostPrice, p.SellingPrice, p.ExpiryDate, p.Barcode, p.Discount, p.VAT " &
                        "ORDER BY p.ProductCode"

        ' The lambda captures the values read above, so the parameters match the text used to
        ' build this SQL even though the command runs later inside FillGrid.
        FillGrid(sql,
                 Sub(command)
                     If isDefaultReload Then
                         command.Parameters.AddWithValue("@topRows", DefaultInitialRows)
                     End If
                     command.Parameters.AddWithValue("@cat", selectedCategory)
                     command.Parameters.AddWithValue("@term", term)
                     command.Parameters.AddWithValue("@termLike", ProductSearchHelper.BuildProductSearchPattern(term, False))
                     command.Parameters.AddWithValue("@barcode", barcodeTerm)
                     command.Parameters.AddWithValue("@barcodeLike", ProductSearchHelper.BuildProductSearchPattern(barcodeTerm, False))
                     command.Parameters.AddWithValue("@minPrice", If(minPrice.HasValue, CType(minPrice.Value, Object), DBNull.Value))
                     command.Parameters.AddWithValue("@maxPrice", If(maxPrice.HasValue, CType(maxPrice.Value, Object), DBNull.Value))
                     command.Parameters.AddWithValue("@WarehouseID", If(_warehouseFilterId.HasValue, CType(_warehouseFilterId.Value, Object), DBNull.Value))
                     If ShouldFilterNotAuditedSince() Then
                         command.Parameters.AddWithValue("@NotAuditedSinceDate", GetNotAuditedSinceDateValue())
                     End If
                 End Sub, totalCount)
    End Sub

    ''' <summary>
    ''' Prefers the selected row, then the current row if it is not the new-row placeholder; returns
    ''' Nothing when the grid is empty.
    ''' </summary>
    Private Function GetSelectedProductRow() As DataGridViewRow
        If dgw Is Nothing OrElse dgw.Rows.Count = 0 Then Return Nothing
        If dgw.SelectedRows.Count > 0 Then Return dgw.SelectedRows(0)
        If dgw.CurrentRow IsNot Nothing AndAlso Not dgw.CurrentRow.IsNewRow Then Return dgw.CurrentRow
        Return Nothing
    End Function

    Private Function GetLookupItemData(row As DataGridViewRow) As ProductLookupItemData
        If row Is Nothing Then Return Nothing
        Return TryCast(row.Tag, ProductLookupItemData)
    End Function

    ''' <summary>
    ''' A DBNull or missing value counts as unchecked; outside bulk mode every row is unchecked.
    ''' </summary>
    Private Function IsLookupRowChecked(row As DataGridViewRow) As Boolean
        If row Is Nothing OrElse row.IsNewRow OrElse Not dgw.Columns.Contains(BulkSelectColumnName) Then Return False
        Dim selectedValue = row.Cells(BulkSelectColumnName).Value
        Return selectedValue IsNot Nothing AndAlso selectedValue IsNot DBNull.Value AndAlso Convert.ToBoolean(selectedValue)
    End Function

    ''' <summary>
    ''' Walks every row and returns the Tag items of checked rows in grid order; rows without an
    ''' item are skipped.
    ''' </summary>
    Private Function GetCheckedLookupItems() As List(Of ProductLookupItemData)
        Dim items As New List(Of ProductLookupItemData)
        If Not dgw.Columns.Contains(BulkSelectColumnName) Then Return items

        For Each row As DataGridViewRow In dgw.Rows
            If row Is Nothing OrElse row.IsNewRow OrElse Not IsLookupRowChecked(row) Then Continue For
            Dim item = GetLookupItemData(row)
            If item IsNot Nothing Then items.Add(item)
        Next

        Return items
    End Function

    ''' <summary>
    ''' Writes the cell values directly without going through edit mode.
    ''' </summary>
    Private Sub SetAllLookupRowsChecked(value As Boolean)
        If Not dgw.Columns.Contains(BulkSelectColumnName) Then Return

        For Each row As DataGridViewRow In dgw.Rows
            If row Is Nothing OrElse row.IsNewRow Then Continue For
            row.Cells(BulkSelectColumnName).Value = value
        Next

    End Sub


    ''' <summary>
    ''' Parses with the current culture; empty or unparsable text yields Nothing, which drops that
    ''' price bound. The key filters allow several dots, so "1.2.3" can be typed but is ignored
    ''' here.
    ''' </summary>
    Private Function ParseNullableDecimal(text As String) As Decimal?
        text = (If(text, "")).Trim()
        If text = "" Then Return Nothing

        Dim value As Decimal
        If Decimal.TryParse(text, value) Then
            Return value
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the unit combo under the update flag so unbinding does not trigger recalculation,
    ''' then resets the hidden detail boxes; expiry defaults to the current month.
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
        txtExpiryPreview.Text = GetTodayExpiryText()
    End Sub

    Private Sub ApplyDefaultStockFilterFromConfig()
        ' Every reset turns the handled-stock filter back on, whatever was chosen before.
        chkInStock.Checked = True
    End Sub

    Private Sub UpdateWarehouseCaption()
        lblStore.Text = GetWarehouseFilterCaption()
    End Sub

    Private Sub FocusSearchBox()
        ' Places the caret at the end without selecting, so typing continues the existing text.
        txtSearch.Focus()
        txtSearch.SelectionStart = txtSearch.TextLength
        txtSearch.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Moves direction rows from the selected row and clamps to the grid. On the last of 10 rows,
    ''' Down stays at index 9, and 0 reselects the current row. Column 0 becomes the current cell so
    ''' the grid scrolls to the row, and details are refreshed explicitly afterwards.
    ''' </summary>
    Private Sub MoveGridSelection(direction As Integer)
        If dgw.Rows.Count = 0 Then Exit Sub

        Dim currentRow As DataGridViewRow = GetSelectedProductRow()
        Dim targetIndex As Integer = If(currentRow Is Nothing, 0, currentRow.Index + direction)

        If targetIndex < 0 Then targetIndex = 0
        If targetIndex > dgw.Rows.Count - 1 Then targetIndex = dgw.Rows.Count - 1

        dgw.ClearSelection()
        dgw.CurrentCell = dgw.Rows(targetIndex).Cells(0)
        dgw.Rows(targetIndex).Selected = True
        UpdateSelectionDetails()
    End Sub

    ''' <summary>
    ''' Called on every selection change. With no item, it clears the details. Otherwise it rebinds
    ''' the units, resets expiry to the current month and recomputes prices with the selling price
    ''' overwritten.
    ''' </summary>
    Private Sub UpdateSelectionDetails()
        Dim row As DataGridViewRow = GetSelectedProductRow()
        Dim item As ProductLookupItemData = GetLookupItemData(row)

        If item Is Nothing Then
            ClearDetails()
            Return
        End If

        LoadUnitOptions(item)
        txtExpiryPreview.Text = GetTodayExpiryText()
        UpdateCalculatedSelectionFields(True)
    End Sub

    ''' <summary>
    ''' Converts the cost price from the default purchase unit and the selling price from the
    ''' "Large" unit to the selected unit level. It also converts the warehouse balance from small
    ''' units to that level. The selling price box is overwritten only on request or when empty, so
    ''' a typed value survives quantity edits.
    ''' </summary>
    Private Sub UpdateCalculatedSelectionFields(Optional resetSellingPrice As Boolean = False)
        If _isUpdatingSelectionUi Then Exit Sub

        Dim item As ProductLookupItemData = GetLookupItemData(GetSelectedProductRow())
        If item Is Nothing Then Exit Sub

        Dim unitInfo As ProductUnitHelper.ProductUnitInfo = ProductUnitHelper.LoadProductUnitInfo(item.ProductId)
        Dim unitLevel As Integer = GetSelectedUnitLevel()
        Dim displayPrice As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(unitInfo, item.CostPrice, unitInfo.DefaultPurchaseUnit, unitLevel)
        Dim displaySellingPrice As Decimal = ProductUnitHelper.ConvertPriceFromDefaultUnitByLevel(unitInfo, item.SellingPrice, "Large", unitLevel)
        ' The balance is fetched fresh for the current warehouse filter on each recalculation
        ' rather than taken from the grid's CurrentQty.
        Dim displayStock As Decimal = ProductUnitHelper.ConvertSmallQtyToUnitByLevel(unitInfo, GetWarehouseBalanceQty(item.ProductId, item.Barcode), unitLevel)

        txtSelectedPrice.Text = displayPrice.ToString("0.####")
        txtStock.Text = displayStock.ToString("0.####")

        If resetSellingPrice OrElse txtprice.Text.Trim() = "" Then
            _suspendSellingPriceSync = True
            Try
                txtprice.Text = displaySellingPrice.ToString("0.####")
            Finally
                _suspendSellingPriceSync = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sends only the current row to a periodic inventory form found through Owner or Tag, then
    ''' closes; if no such form is found, it warns and stays open.
    ''' </summary>
    Private Sub ConfirmCurrentSelection()
        Dim row As DataGridViewRow = GetSelectedProductRow()
        If row Is Nothing Then Exit Sub

        Dim item As ProductLookupItemData = GetLookupItemData(row)
        If item Is Nothing Then Exit Sub

        Dim periodicForm = TryCast(Owner, frmPeriodicInventory)
        If periodicForm Is Nothing Then periodicForm = TryCast(Tag, frmPeriodicInventory)

        If periodicForm IsNot Nothing Then
            periodicForm.Show()
            periodicForm.AddSelectedPeriodicInventoryProduct(item.ProductId, item.ProductCode, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        MessageBox.Show("لا توجد شاشة جرد دوري نشطة لاستقبال الصنف.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' Tries each supported opener type in a fixed order, Owner before Tag for each, and hands the
    ''' current row to the first match before closing with OK. A row must be selected even for the
    ''' checked-items path, or nothing happens.
    ''' </summary>
    Private Sub ConfirmCurrentSelectionForAuditContexts(Optional preferCheckedItems As Boolean = True)
        Dim row As DataGridViewRow = GetSelectedProductRow()
        If row Is Nothing Then Exit Sub

        Dim item As ProductLookupItemData = GetLookupItemData(row)
        If item Is Nothing Then Exit Sub

        Dim productsLedgerForm = TryCast(Owner, frmProductsLedger)
        If productsLedgerForm Is Nothing Then productsLedgerForm = TryCast(Tag, frmProductsLedger)

        ' Some targets are shown before they receive the product and some are not; each target's
        ' method takes a different set of fields, so each branch passes its own.
        If productsLedgerForm IsNot Nothing Then
            productsLedgerForm.Show()
            productsLedgerForm.SetSelectedLookupProduct(item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim saleWithoutStockForm = TryCast(Owner, frmSaleWithoutStockSettlement)
        If saleWithoutStockForm Is Nothing Then saleWithoutStockForm = TryCast(Tag, frmSaleWithoutStockSettlement)

        If saleWithoutStockForm IsNot Nothing Then
            saleWithoutStockForm.SetSelectedLookupProduct(item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim whatsAppForm = TryCast(Owner, frmWhatsAppOrders)
        If whatsAppForm Is Nothing Then whatsAppForm = TryCast(Tag, frmWhatsAppOrders)

        If whatsAppForm IsNot Nothing Then
            whatsAppForm.SetSelectedLookupProduct(item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim customerRequestForm = TryCast(Owner, frmCustomerRequestEntry)
        If customerRequestForm Is Nothing Then customerRequestForm = TryCast(Tag, frmCustomerRequestEntry)

        If customerRequestForm IsNot Nothing Then
            customerRequestForm.SetSelectedLookupProduct(item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim customerRequestsForm = TryCast(Owner, frmCustomerRequests)
        If customerRequestsForm Is Nothing Then customerRequestsForm = TryCast(Tag, frmCustomerRequests)

        If customerRequestsForm IsNot Nothing Then
            customerRequestsForm.SetSelectedLookupProduct(item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim quotationForm = TryCast(Owner, frmQuotation)
        If quotationForm Is Nothing Then quotationForm = TryCast(Tag, frmQuotation)

        If quotationForm IsNot Nothing Then
            quotationForm.Show()
            quotationForm.AddSelectedQuotationProduct(item.ProductId, item.ProductCode, item.ProductNameEn, item.SellingPrice, item.DiscountPer, item.VATPer)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        Dim warehouseTransferForm = TryCast(Owner, frmWarehouseTransfer)
        If warehouseTransferForm Is Nothing Then warehouseTransferForm = TryCast(Tag, frmWarehouseTransfer)

        If warehouseTransferForm IsNot Nothing Then
            warehouseTransferForm.Show()
            warehouseTransferForm.AddSelectedTransferProduct(item.ProductId, item.ProductCode, item.ProductNameEn, item.Barcode)
            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        ' Checked last, so an opener that matches an earlier type never reaches the bulk path.
        Dim periodicForm = ResolvePeriodicInventoryForm()

        If periodicForm IsNot Nothing Then
            periodicForm.Show()

            ' With preferCheckedItems (the OK button), all checked rows are sent as ids, and ids
            ' of zero or less are dropped. If none are checked, the current row is sent alone, as
            ' the Select button, Enter and double-click always do.
            Dim checkedItems As List(Of ProductLookupItemData) = If(preferCheckedItems, GetCheckedLookupItems(), New List(Of ProductLookupItemData)())
            If checkedItems.Count > 0 Then
                Dim productIds As New List(Of Integer)()
                For Each checkedItem As ProductLookupItemData In checkedItems
                    If checkedItem IsNot Nothing AndAlso checkedItem.ProductId > 0 Then productIds.Add(checkedItem.ProductId)
                Next
                periodicForm.AddSelectedPeriodicInventoryProducts(productIds)
            Else
                periodicForm.AddSelectedPeriodicInventoryProduct(item.ProductId, item.ProductCode, item.Barcode)
            End If

            DialogResult = DialogResult.OK
            Close()
            Return
        End If

        MessageBox.Show("لا توجد شاشة مناسبة لاستقبال الصنف المحدد.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        SearchProducts(False)
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click
        ConfirmCurrentSelectionForAuditContexts(False)
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ConfirmCurrentSelectionForAuditContexts(True)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Enter runs the same search as the button. Down moves focus into the grid and reselects the
    ''' current or first row so its details load.
    ''' </summary>
    Private Sub LookupTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown, txtBarcode.KeyDown, txtfromprice.KeyDown, txttoprice.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch.PerformClick()
            e.SuppressKeyPress = True
            e.Handled = True
        ElseIf e.KeyCode = Keys.Down AndAlso dgw.Rows.Count > 0 Then
            dgw.Focus()
            MoveGridSelection(0)
            e.SuppressKeyPress = True
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Changing the category alone does not search; Enter or the search button applies it, and
    ''' focus then returns to the text box.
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
    ''' Arrow keys are routed through MoveGridSelection so each move refreshes the details. The
    ''' events are marked handled so the grid's own handling of these keys is not relied on.
    ''' </summary>
    Private Sub dgw_KeyDown(sender As Object, e As KeyEventArgs) Handles dgw.KeyDown
        If e.KeyCode = Keys.Enter Then
            ConfirmCurrentSelectionForAuditContexts(False)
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

    Private Sub dgw_SelectionChanged(sender As Object, e As EventArgs) Handles dgw.SelectionChanged
        UpdateSelectionDetails()
    End Sub

    Private Sub dgw_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles dgw.MouseDoubleClick
        ConfirmCurrentSelectionForAuditContexts(False)
    End Sub

    Private Sub StockFilter_CheckedChanged(sender As Object, e As EventArgs) Handles chkInStock.CheckedChanged
        If Not _searchUiReady Then Return
    End Sub

    ''' <summary>
    ''' Enables the date picker to match the checkbox, then re-queries once the form is ready.
    ''' </summary>
    Private Sub NotAuditedSinceFilterChanged(sender As Object, e As EventArgs)
        If _dtpNotAuditedSince Is Nothing Then Return
        _dtpNotAuditedSince.Enabled = _chkOnlyNotAuditedSince IsNot Nothing AndAlso _chkOnlyNotAuditedSince.Checked
        If Not _searchUiReady Then Return
        SearchProducts()
    End Sub

    Private Sub NotAuditedSinceDateChanged(sender As Object, e As EventArgs)
        ' A date change re-queries only while the filter is active, since the date is not used
        ' otherwise.
        If Not _searchUiReady OrElse Not ShouldFilterNotAuditedSince() Then Return
        SearchProducts()
    End Sub

    Private Sub SelectAllCheckedChanged(sender As Object, e As EventArgs)
        ' Ignored while hidden, so FillGrid resetting the checkbox outside bulk mode does not
        ' touch the rows.
        If _chkSelectAll Is Nothing OrElse Not _chkSelectAll.Visible Then Return
        SetAllLookupRowsChecked(_chkSelectAll.Checked)
    End Sub

    Private Sub txtQty_TextChanged(sender As Object, e As EventArgs) Handles txtQty.TextChanged
        UpdateCalculatedSelectionFields()
    End Sub

    Private Sub txtQty_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtQty.KeyPress
        ' Accepts digits, dot and Backspace only; the same rule is repeated for the price boxes
        ' below.
        If e.KeyChar <> ChrW(Keys.Back) AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then e.Handled = True
    End Sub

    Private Sub PriceTextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtfromprice.KeyPress, txttoprice.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtprice_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtprice.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If e.KeyChar <> ChrW(Keys.Back) AndAlso e.KeyChar <> "."c AndAlso Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Skipped during rebinding; a user's change of unit recomputes the prices and overwrites the
    ''' selling price for the new unit.
    ''' </summary>
    Private Sub cmbSelectedUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSelectedUnit.SelectedIndexChanged
        If _isUpdatingSelectionUi Then Exit Sub
        UpdateCalculatedSelectionFields(True)
    End Sub

    ''' <summary>
    ''' A checkbox edit stays pending until the cell leaves edit mode. Committing on the dirty event
    ''' makes the cell value, and so IsLookupRowChecked, reflect the click at once.
    ''' </summary>
    Private Sub dgw_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgw.CurrentCellDirtyStateChanged
        If dgw Is Nothing OrElse Not dgw.IsCurrentCellDirty Then Exit Sub
        If dgw.Columns.Contains(BulkSelectColumnName) AndAlso dgw.CurrentCell IsNot Nothing AndAlso dgw.CurrentCell.ColumnIndex = dgw.Columns(BulkSelectColumnName).Index Then
            dgw.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' Ends the edit after a click on the checkbox content, so the new value is stored before other
    ''' code reads it.
    ''' </summary>
    Private Sub dgw_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgw.CellContentClick
        If e.RowIndex < 0 OrElse Not dgw.Columns.Contains(BulkSelectColumnName) OrElse e.ColumnIndex <> dgw.Columns(BulkSelectColumnName).Index Then Exit Sub
        dgw.EndEdit()
    End Sub


    Private Sub frmProductAuditLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' F5 resets the filters without reloading the grid; Escape closes the form.
        If e.KeyCode = Keys.F5 Then
            ResetLookup()
            e.Handled = True
        ElseIf e.KeyCode = Keys.Escape Then
            Close()
            e.Handled = True
        End If
    End Sub

    Private Sub txtprice_TextChanged(sender As Object, e As EventArgs) Handles txtprice.TextChanged

    End Sub

    ''' <summary>
    ''' Normalizes whatever was typed when focus leaves, e.g. "0325" becomes "03/2025".
    ''' </summary>
    Private Sub txtExpiryPreview_Leave(sender As Object, e As EventArgs) Handles txtExpiryPreview.Leave
        txtExpiryPreview.Text = GetResolvedExpiryText()
    End Sub

    Private Sub txtExpiryPreview_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtExpiryPreview.KeyPress
        ' Only digits, "/" and Backspace pass, which covers both the compact and the slashed forms
        ' that NormalizeExpiryText accepts.
        If e.KeyChar <> ChrW(Keys.Back) AndAlso Not Char.IsDigit(e.KeyChar) AndAlso e.KeyChar <> "/"c Then
            e.Handled = True
        End If
    End Sub
End Class
