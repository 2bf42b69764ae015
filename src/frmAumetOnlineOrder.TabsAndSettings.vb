' Adds three extra Aumet tabs to the order form at load time and holds the shared helpers and
' settings logic. The tabs cover sent bulk orders, marketplace products and pharmacy orders, each
' with a top toolbar, one or two read-only grids and a details box. Each grid row keeps its source
' object in Tag, so the SelectionChanged handlers can show that object's text without looking it
' up again. The same form loads saved settings and order-tracking history on Load and turns the
' settings fields back into an AumetOnlineOrderSettings object, which ValidateLoginSettings checks
' before a login.
Imports Newtonsoft.Json

Partial Public Class frmAumetOnlineOrder
    Inherits Form

    ''' <summary>
    ''' Builds the three tabs at most once per form instance. The flag is reset to False in the
    ''' constructor and set only after all three pages are added, so a second call does not add
    ''' duplicate pages to tabMain.
    ''' </summary>
    Private Sub InitializeAdvancedAumetTabs()
        If _advancedAumetTabsInitialized Then
            Return
        End If

        ' Each Initialize call creates its TabPage and assigns the form fields, so they must run
        ' before the pages are added to tabMain below.
        InitializeSentBulkOrdersTab()
        InitializeAumetProductsTab()
        InitializePharmacyOrdersTab()

        ' The new pages are appended after any pages already in tabMain, so they appear to the
        ' right of them in tab order.
        tabMain.Controls.Add(tabSentBulkOrders)
        tabMain.Controls.Add(tabAumetProducts)
        tabMain.Controls.Add(tabPharmacyOrders)
        _advancedAumetTabsInitialized = True
    End Sub

    Private Sub InitializeSentBulkOrdersTab()
        tabSentBulkOrders = New TabPage("الأوردرات المرسلة") With {
            .BackColor = Color.WhiteSmoke,
            .Padding = New Padding(10)
        }

        Dim topPanel As New Panel() With {.Dock = DockStyle.Top, .Height = 46}
        Dim content As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .RightToLeft = RightToLeft.Yes
        }
        ' The three row percentages add up to 100, giving the summary grid, the item grid and the
        ' details box fixed shares of the height that stays under the toolbar.
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 33.0F))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 29.0F))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 38.0F))

        Dim lblSentFrom As New Label() With {.AutoSize = True, .Location = New Point(944, 15), .Text = "من تاريخ"}
        Dim lblSentTo As New Label() With {.AutoSize = True, .Location = New Point(682, 15), .Text = "إلى تاريخ"}
        dtpSentOrdersFrom = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Custom,
            .CustomFormat = "yyyy-MM-dd",
            .Location = New Point(762, 11),
            .Size = New Size(170, 26),
            .Value = New DateTime(DateTime.Today.Year, DateTime.Today.Month, 1).AddMonths(-1)
        }
        dtpSentOrdersTo = New DateTimePicker() With {
            .Format = DateTimePickerFormat.Custom,
            .CustomFormat = "yyyy-MM-dd",
            .Location = New Point(498, 11),
            .Size = New Size(170, 26),
            .Value = DateTime.Today
        }

        ' The buttons sit at the left edge with fixed pixel positions, and the labels and pickers
        ' are placed to their right, so moving any control means checking the others for overlap.
        btnLoadSentBulkOrders = CreateActionButton("تحميل الأوردرات", New Point(13, 8), 170, Color.RoyalBlue)
        btnConfirmSelectedBulkOrder = CreateActionButton("تأكيد المحدد", New Point(191, 8), 170, Color.ForestGreen)
        lblSentBulkOrdersCount = New Label() With {
            .AutoSize = True,
            .Location = New Point(385, 15),
            .Text = "عدد الأوردرات: 0"
        }
        ' The handlers are wired here and not in the designer, so they exist only after
        ' InitializeAdvancedAumetTabs has run.
        AddHandler btnLoadSentBulkOrders.Click, AddressOf btnLoadSentBulkOrders_Click
        AddHandler btnConfirmSelectedBulkOrder.Click, AddressOf btnConfirmSelectedBulkOrder_Click

        dgvSentBulkOrders = CreateGrid()
        AddTextColumn(dgvSentBulkOrders, "colSentBulkOrderId", "ID", 90)
        AddTextColumn(dgvSentBulkOrders, "colSentBulkOrderSeller", "المورد", 260)
        AddTextColumn(dgvSentBulkOrders, "colSentBulkOrderStatus", "الحالة", 150)
        AddTextColumn(dgvSentBulkOrders, "colSentBulkOrderDate", "التاريخ", 180)
        AddTextColumn(dgvSentBulkOrders, "colSentBulkOrderCount", "عدد الأصناف", 120)
        ' Selecting a summary row is the trigger for showing that order's items in the second
        ' grid.
        AddHandler dgvSentBulkOrders.SelectionChanged, AddressOf dgvSentBulkOrders_SelectionChanged

        dgvSentBulkOrderItems = CreateGrid()
        AddTextColumn(dgvSentBulkOrderItems, "colSentBulkItemId", "Item ID", 90)
        AddTextColumn(dgvSentBulkOrderItems, "colSentBulkItemProduct", "الصنف", 360)
        AddTextColumn(dgvSentBulkOrderItems, "colSentBulkItemSeller", "المورد", 220)
        AddTextColumn(dgvSentBulkOrderItems, "colSentBulkItemQty", "الكمية", 90)
        AddTextColumn(dgvSentBulkOrderItems, "colSentBulkItemStatus", "الحالة", 150)
        AddHandler dgvSentBulkOrderItems.SelectionChanged, AddressOf dgvSentBulkOrderItems_SelectionChanged

        txtSentBulkOrderDetails = CreateReadOnlyTextBox()

        topPanel.Controls.Add(lblSentFrom)
        topPanel.Controls.Add(lblSentTo)
        topPanel.Controls.Add(dtpSentOrdersFrom)
        topPanel.Controls.Add(dtpSentOrdersTo)
        topPanel.Controls.Add(btnLoadSentBulkOrders)
        topPanel.Controls.Add(btnConfirmSelectedBulkOrder)
        topPanel.Controls.Add(lblSentBulkOrdersCount)

        ' The column index is always 0 because the table has a single column, and the row index
        ' picks the stacked position.
        content.Controls.Add(dgvSentBulkOrders, 0, 0)
        content.Controls.Add(dgvSentBulkOrderItems, 0, 1)
        content.Controls.Add(txtSentBulkOrderDetails, 0, 2)
        ' The Fill table is added before the Top panel so the panel, which sits later in the
        ' collection, docks first and takes its strip. The table then fills only the remaining
        ' area and is not hidden under the toolbar.
        tabSentBulkOrders.Controls.Add(content)
        tabSentBulkOrders.Controls.Add(topPanel)
    End Sub

    Private Sub InitializeAumetProductsTab()
        tabAumetProducts = New TabPage("أصناف أوميت") With {
            .BackColor = Color.WhiteSmoke,
            .Padding = New Padding(10)
        }

        Dim topPanel As New Panel() With {.Dock = DockStyle.Top, .Height = 78}
        Dim content As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 2,
            .RightToLeft = RightToLeft.Yes
        }
        ' Two rows only, 58 and 42 percent, because this tab has one grid and the details box.
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 58.0F))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 42.0F))

        Dim lblAumetSearch As New Label() With {.AutoSize = True, .Location = New Point(952, 15), .Text = "بحث"}
        lblAumetProductsCount = New Label() With {
            .AutoSize = True,
            .Location = New Point(840, 47),
            .Text = "عدد الأصناف: 0"
        }
        ' The search box takes most of the toolbar width, between the search button on the left
        ' and the label on the right.
        txtAumetSearch = New TextBox() With {
            .Location = New Point(249, 12),
            .Size = New Size(690, 26),
            .TextAlign = HorizontalAlignment.Right
        }
        btnSearchAumetProducts = CreateActionButton("بحث", New Point(13, 10), 220, Color.RoyalBlue)
        AddHandler btnSearchAumetProducts.Click, AddressOf btnSearchAumetProducts_Click

        dgvAumetProducts = CreateGrid()
        AddTextColumn(dgvAumetProducts, "colAumetProductId", "ID", 90)
        AddTextColumn(dgvAumetProducts, "colAumetProductCode", "الكود", 110)
        AddTextColumn(dgvAumetProducts, "colAumetProductName", "اسم الصنف", 260)
        AddTextColumn(dgvAumetProducts, "colAumetScientificName", "المادة الفعالة", 220)
        AddTextColumn(dgvAumetProducts, "colAumetProductType", "نوع الصنف", 150)
        AddTextColumn(dgvAumetProducts, "colAumetConcentration", "التركيز", 150)
        AddTextColumn(dgvAumetProducts, "colAumetManufacturer", "الشركة المنتجة", 190)
        AddTextColumn(dgvAumetProducts, "colAumetProductPrice", "السعر", 90)
        ' The product details box below the grid is filled from the selected row's Tag by
        ' dgvAumetProducts_SelectionChanged.
        AddHandler dgvAumetProducts.SelectionChanged, AddressOf dgvAumetProducts_SelectionChanged

        txtAumetProductDetails = CreateReadOnlyTextBox()

        topPanel.Controls.Add(lblAumetSearch)
        topPanel.Controls.Add(txtAumetSearch)
        topPanel.Controls.Add(btnSearchAumetProducts)
        topPanel.Controls.Add(lblAumetProductsCount)

        content.Controls.Add(dgvAumetProducts, 0, 0)
        content.Controls.Add(txtAumetProductDetails, 0, 1)
        tabAumetProducts.Controls.Add(content)
        tabAumetProducts.Controls.Add(topPanel)
    End Sub

    Private Sub InitializePharmacyOrdersTab()
        tabPharmacyOrders = New TabPage("أوردرات الصيدلية") With {
            .BackColor = Color.WhiteSmoke,
            .Padding = New Padding(10)
        }

        Dim topPanel As New Panel() With {.Dock = DockStyle.Top, .Height = 46}
        Dim content As New TableLayoutPanel() With {
            .Dock = DockStyle.Fill,
            .ColumnCount = 1,
            .RowCount = 3,
            .RightToLeft = RightToLeft.Yes
        }
        ' Same three-row layout as the sent orders tab, with slightly different shares: 34, 28 and
        ' 38 percent.
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 34.0F))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 28.0F))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 38.0F))

        btnLoadPharmacyOrders = CreateActionButton("تحميل الأوردرات", New Point(13, 8), 220, Color.RoyalBlue)
        lblPharmacyOrdersCount = New Label() With {
            .AutoSize = True,
            .Location = New Point(250, 15),
            .Text = "عدد الأوردرات: 0"
        }
        AddHandler btnLoadPharmacyOrders.Click, AddressOf btnLoadPharmacyOrders_Click

        dgvPharmacyOrders = CreateGrid()
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderId", "Order ID", 100)
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderSeller", "المورد", 260)
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderWarehouse", "المستودع", 220)
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderStatus", "الحالة", 170)
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderDate", "التاريخ", 190)
        AddTextColumn(dgvPharmacyOrders, "colPharmacyOrderTotal", "الإجمالي", 110)
        ' The order grid and the item grid each have their own selection handler, so choosing an
        ' order and choosing one of its items update different parts of the tab.
        AddHandler dgvPharmacyOrders.SelectionChanged, AddressOf dgvPharmacyOrders_SelectionChanged

        dgvPharmacyOrderItems = CreateGrid()
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemId", "Item ID", 90)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemCode", "الكود", 110)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemName", "الصنف", 280)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemScientific", "المادة الفعالة", 220)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemQty", "الكمية", 90)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemUnitPrice", "سعر الوحدة", 110)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemTotal", "الإجمالي", 110)
        AddTextColumn(dgvPharmacyOrderItems, "colPharmacyOrderItemWarehouse", "المستودع", 180)
        AddHandler dgvPharmacyOrderItems.SelectionChanged, AddressOf dgvPharmacyOrderItems_SelectionChanged

        txtPharmacyOrderDetails = CreateReadOnlyTextBox()

        topPanel.Controls.Add(btnLoadPharmacyOrders)
        topPanel.Controls.Add(lblPharmacyOrdersCount)

        content.Controls.Add(dgvPharmacyOrders, 0, 0)
        content.Controls.Add(dgvPharmacyOrderItems, 0, 1)
        content.Controls.Add(txtPharmacyOrderDetails, 0, 2)
        ' As in the other tabs, the content is added before the top panel so docking gives the
        ' toolbar its strip first.
        tabPharmacyOrders.Controls.Add(content)
        tabPharmacyOrders.Controls.Add(topPanel)
    End Sub

    ''' <summary>
    ''' All action buttons share a 30-pixel height, white text and a flat style; only the text,
    ''' position, width and back colour vary per call.
    ''' </summary>
    Private Function CreateActionButton(ByVal textValue As String, ByVal location As Point, ByVal width As Integer,
                                        ByVal backColor As Color) As Button
        Return New Button() With {
            .Text = textValue,
            .Location = location,
            .Size = New Size(width, 30),
            .BackColor = backColor,
            .ForeColor = Color.White,
            .FlatStyle = FlatStyle.Flat
        }
    End Function

    ''' <summary>
    ''' Every grid made here is read-only, selects full rows, allows a single selection and lets no
    ''' rows be added or deleted by the user. The selection handlers depend on this, because they
    ''' read only SelectedRows(0).
    ''' </summary>
    Private Function CreateGrid() As DataGridView
        Dim grid As New DataGridView() With {
            .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False,
            .AllowUserToResizeRows = False,
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill,
            .BackgroundColor = Color.White,
            .BorderStyle = BorderStyle.Fixed3D,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(3),
            .MultiSelect = False,
            .ReadOnly = True,
            .RightToLeft = RightToLeft.Yes,
            .RowHeadersVisible = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
            .ScrollBars = ScrollBars.Both
        }
        ' Header height is fixed at 34 and resizing is turned off so the headers keep the same
        ' height in all tabs.
        grid.ColumnHeadersHeight = 34
        grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Return grid
    End Function

    ''' <summary>
    ''' A fixed-width font with vertical scrolling suits the multi-line raw JSON and details text
    ''' shown in these boxes, and left alignment keeps that text readable inside the right-to-left
    ''' layout.
    ''' </summary>
    Private Function CreateReadOnlyTextBox() As TextBox
        Return New TextBox() With {
            .Dock = DockStyle.Fill,
            .Margin = New Padding(3),
            .BackColor = Color.White,
            .Font = New Font("Consolas", 9.5F),
            .Multiline = True,
            .ReadOnly = True,
            .ScrollBars = ScrollBars.Vertical,
            .TextAlign = HorizontalAlignment.Left
        }
    End Function

    ''' <summary>
    ''' Columns share the grid width by FillWeight, which is the requested width with a floor of 60.
    ''' MinimumWidth is that same value capped at 220. For example, width 360 gives weight 360 and
    ''' minimum 220; width 90 gives 90 and 90; width 40 would give 60 and 60.
    ''' </summary>
    Private Sub AddTextColumn(ByVal grid As DataGridView, ByVal columnName As String, ByVal headerText As String,
                              ByVal width As Integer)
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill,
            .FillWeight = Math.Max(width, 60),
            .Name = columnName,
            .HeaderText = headerText,
            .MinimumWidth = Math.Min(Math.Max(width, 60), 220),
            .ReadOnly = True,
            .Width = width
        })
    End Sub

    ''' <summary>
    ''' Turns every advanced-tab button on or off together. Each button is checked for Nothing
    ''' because the tabs are built only on Load, so a call made before then must not fail.
    ''' </summary>
    Private Sub SetAdvancedTabsBusyState(ByVal enabled As Boolean)
        If btnLoadSentBulkOrders IsNot Nothing Then btnLoadSentBulkOrders.Enabled = enabled
        If btnConfirmSelectedBulkOrder IsNot Nothing Then btnConfirmSelectedBulkOrder.Enabled = enabled
        If btnSearchAumetProducts IsNot Nothing Then btnSearchAumetProducts.Enabled = enabled
        If btnLoadPharmacyOrders IsNot Nothing Then btnLoadPharmacyOrders.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Refills the summary grid from items, which must not be Nothing because its Count is read.
    ''' The item grid is also cleared so items of an order chosen earlier do not stay next to the
    ''' new list.
    ''' </summary>
    Private Sub PopulateSentBulkOrdersGrid(ByVal items As List(Of AumetBulkOrderSummaryInfo))
        dgvSentBulkOrders.Rows.Clear()
        dgvSentBulkOrderItems.Rows.Clear()
        If lblSentBulkOrdersCount IsNot Nothing Then
            ' The count and the numeric cells use the invariant culture, so the digits do not
            ' change with the user's regional settings.
            lblSentBulkOrdersCount.Text = "عدد الأوردرات: " & items.Count.ToString(Globalization.CultureInfo.InvariantCulture)
        End If

        For Each item As AumetBulkOrderSummaryInfo In items
            ' The values are passed in the same order as the columns added in
            ' InitializeSentBulkOrdersTab; adding or reordering columns there means changing this
            ' call too.
            Dim rowIndex As Integer = dgvSentBulkOrders.Rows.Add(item.BulkOrderId.ToString(Globalization.CultureInfo.InvariantCulture),
                                                                 item.SellerName,
                                                                 item.StatusText,
                                                                 item.CreatedAtText,
                                                                 item.ProductCount.ToString(Globalization.CultureInfo.InvariantCulture))
            ' The row keeps the whole summary object so later selection code can get at it without
            ' parsing the cell text.
            dgvSentBulkOrders.Rows(rowIndex).Tag = item
        Next
    End Sub

    ''' <summary>
    ''' Shows the raw JSON of the selected item. A row whose Tag is not an AumetBulkOrderItemInfo
    ''' leaves the details box unchanged and does not clear it.
    ''' </summary>
    Private Sub dgvSentBulkOrderItems_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If dgvSentBulkOrderItems Is Nothing OrElse dgvSentBulkOrderItems.SelectedRows.Count = 0 Then
            Return
        End If

        Dim item As AumetBulkOrderItemInfo = TryCast(dgvSentBulkOrderItems.SelectedRows(0).Tag, AumetBulkOrderItemInfo)
        If item Is Nothing Then
            Return
        End If

        txtSentBulkOrderDetails.Text = item.RawJson
    End Sub

    ''' <summary>
    ''' Shows the product's DetailsText after trimming, with Nothing treated as empty. When that
    ''' leaves nothing, the raw JSON is shown instead, so the box stays empty only if both are
    ''' empty.
    ''' </summary>
    Private Sub dgvAumetProducts_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If dgvAumetProducts Is Nothing OrElse dgvAumetProducts.SelectedRows.Count = 0 Then
            Return
        End If

        Dim item As AumetMarketplaceProductInfo = TryCast(dgvAumetProducts.SelectedRows(0).Tag, AumetMarketplaceProductInfo)
        If item Is Nothing Then
            Return
        End If

        txtAumetProductDetails.Text = If(item.DetailsText, "").Trim()
        If txtAumetProductDetails.Text = "" Then txtAumetProductDetails.Text = item.RawJson
    End Sub

    ''' <summary>
    ''' Works like the sent-items handler: only an AumetOrderItemInfo in Tag updates the details
    ''' box.
    ''' </summary>
    Private Sub dgvPharmacyOrderItems_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If dgvPharmacyOrderItems Is Nothing OrElse dgvPharmacyOrderItems.SelectedRows.Count = 0 Then
            Return
        End If

        Dim item As AumetOrderItemInfo = TryCast(dgvPharmacyOrderItems.SelectedRows(0).Tag, AumetOrderItemInfo)
        If item Is Nothing Then
            Return
        End If

        txtPharmacyOrderDetails.Text = item.RawJson
    End Sub

    ''' <summary>
    ''' Sets the form's state fields before InitializeComponent. A Nothing product list becomes an
    ''' empty list, so later loops over _products need no null check. roundRequiredQtyUp defaults to
    ''' True and is only stored here.
    ''' </summary>
    Public Sub New(ByVal products As List(Of AumetBulkOrderProductInfo), Optional ByVal roundRequiredQtyUp As Boolean = True)
        _advancedAumetTabsInitialized = False
        _loadingSentBulkOrderItems = False
        _loadingPharmacyOrderDetails = False
        _orderHistory = New List(Of AumetOrderTrackingInfo)()
        _bearerToken = ""
        _isBusy = False
        InitializeComponent()
        _products = If(products, New List(Of AumetBulkOrderProductInfo)())
        _roundRequiredQtyUp = roundRequiredQtyUp
    End Sub

    ''' <summary>
    ''' The order matters. The tabs must exist before anything uses their controls, the grids are
    ''' configured before products and history fill them, and settings are loaded before any login
    ''' can read them.
    ''' </summary>
    Private Sub frmAumetOnlineOrder_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        InitializeAdvancedAumetTabs()
        ConfigureGrids()
        LoadSettingsIntoUi()
        LoadProductsGrid()
        LoadOrderTrackingHistory()
        txtRequestBody.Text = ""
        AppendStatus("تم فتح شاشة الطلب الأون لاين.")
    End Sub

    ''' <summary>
    ''' Turning AutoGenerateColumns off keeps the designer-defined columns when data is bound. Only
    ''' the column named colOrderRequiredQty stays editable in the products grid, so the required
    ''' quantity is the one value users can change there.
    ''' </summary>
    Private Sub ConfigureGrids()
        dgvDistributors.AutoGenerateColumns = False
        dgvProducts.AutoGenerateColumns = False
        dgvOrderTracking.AutoGenerateColumns = False
        dgvDistributors.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvProducts.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvOrderTracking.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        dgvProducts.ReadOnly = False
        dgvOrderTracking.ReadOnly = True
        dgvOrderTracking.MultiSelect = False

        For Each column As DataGridViewColumn In dgvProducts.Columns
            column.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            column.ReadOnly = column.Name <> "colOrderRequiredQty"
        Next
    End Sub

    ''' <summary>
    ''' Replaces the in-memory history with what the service loads, then rebuilds the grid from it,
    ''' so the grid always shows the loaded list.
    ''' </summary>
    Private Sub LoadOrderTrackingHistory()
        _orderHistory = AumetOnlineOrderService.LoadOrderTrackingHistory()
        RefreshOrderTrackingGrid()
    End Sub

    ''' <summary>
    ''' Rows are added in the same order as _orderHistory. ShowSelectedOrderTrackingDetails depends
    ''' on this, because it maps a grid row index straight to a list index.
    ''' </summary>
    Private Sub RefreshOrderTrackingGrid()
        dgvOrderTracking.Rows.Clear()
        For Each entry As AumetOrderTrackingInfo In _orderHistory
            dgvOrderTracking.Rows.Add(entry.CreatedAt.ToString("dd/MM/yyyy HH:mm:ss"),
                                      entry.StatusText,
                                      entry.PharmacyId.ToString(),
                                      entry.ProductCount.ToString(),
                                      entry.DistributorCount.ToString(),
                                      entry.BulkOrderId)
        Next
        ' Refreshes the details panel after the rebuild; when no row is selected it picks the
        ' first row.
        ShowSelectedOrderTrackingDetails()
    End Sub

    ''' <summary>
    ''' Clears both detail boxes first, so an empty history or a failed lookup leaves them blank
    ''' rather than showing an older entry.
    ''' </summary>
    Private Sub ShowSelectedOrderTrackingDetails()
        txtTrackingUrl.Text = ""
        txtTrackingDetails.Text = ""
        If dgvOrderTracking.Rows.Count = 0 OrElse _orderHistory.Count = 0 Then
            Return
        End If

        ' When nothing is selected after a rebuild, the first row is selected so the details panel
        ' is not empty while the history has entries.
        If dgvOrderTracking.SelectedRows.Count = 0 Then
            dgvOrderTracking.ClearSelection()
            dgvOrderTracking.Rows(0).Selected = True
        End If

        ' Checked again because selecting row 0 does not guarantee that SelectedRows is non-empty
        ' afterwards.
        If dgvOrderTracking.SelectedRows.Count = 0 Then
            Return
        End If

        Dim selectedIndex As Integer = dgvOrderTracking.SelectedRows(0).Index
        ' Guards against a grid row that has no matching history entry, for example if the grid
        ' and the list have different lengths.
        If selectedIndex < 0 OrElse Not (selectedIndex < _orderHistory.Count) Then
            Return
        End If

        Dim entry As AumetOrderTrackingInfo = _orderHistory(selectedIndex)
        txtTrackingUrl.Text = entry.RedirectUrl
        ' Puts every field of the entry into one multi-line text, ending with the full raw
        ' response, so the whole record can be read or copied from one box.
        txtTrackingDetails.Text = "الحالة: " & entry.StatusText & Environment.NewLine &
                                  "التاريخ: " & entry.CreatedAt.ToString("dd/MM/yyyy HH:mm:ss") & Environment.NewLine &
                                  "Pharmacy Id: " & entry.PharmacyId.ToString() & Environment.NewLine &
                                  "عدد الأصناف: " & entry.ProductCount.ToString() & Environment.NewLine &
                                  "عدد الموزعين: " & entry.DistributorCount.ToString() & Environment.NewLine &
                                  "Bulk Order Id: " & entry.BulkOrderId & Environment.NewLine &
                                  "الرابط: " & entry.RedirectUrl & Environment.NewLine &
                                  "الرسالة: " & entry.Message & Environment.NewLine & Environment.NewLine &
                                  "الرد الكامل:" & Environment.NewLine & entry.RawJson
    End Sub

    ''' <summary>
    ''' Records a sent order in the tracking history. It copies each product's order item with the
    ''' quantity that was sent, estimates the total, gathers supplier names from the distributor
    ''' grid, saves the entry, reloads the history and switches to the tracking tab. A Nothing
    ''' distributor list is counted as zero distributors and matches no supplier.
    ''' </summary>
    Private Sub AddOrderTrackingEntry(ByVal result As AumetOperationResult, ByVal pharmacyId As Integer, ByVal distributorIds As List(Of Integer))
        Dim entry As AumetOrderTrackingInfo = AumetOnlineOrderService.BuildOrderTrackingEntry(result, pharmacyId, _products.Count,
                                                                                              If(distributorIds IsNot Nothing, distributorIds.Count, 0))
        Dim itemLines As New List(Of String)()
        entry.Items = New List(Of PurchaseOrderItemSnapshot)()
        Dim estimatedTotal As Decimal = 0D
        Dim allCostsKnown As Boolean = True

        For Each product As AumetBulkOrderProductInfo In _products
            If product.OrderItem IsNot Nothing Then
                ' The serialize and deserialize round trip makes a separate copy, so setting its
                ' quantity does not change product.OrderItem. Products without an OrderItem add
                ' nothing to Items but still count toward the text and the total.
                Dim snapshot As PurchaseOrderItemSnapshot = JsonConvert.DeserializeObject(Of PurchaseOrderItemSnapshot)(JsonConvert.SerializeObject(product.OrderItem))
                snapshot.quantity = product.RequiredQty
                entry.Items.Add(snapshot)
            End If
            If Not product.EstimatedUnitCost.HasValue Then allCostsKnown = False
            ' A missing cost adds zero here, but allCostsKnown is cleared, so a partial sum is
            ' never stored. For example, 2 × 12.50 plus 3 × 4.00 gives 37.00 when both costs are
            ' known; if either is missing, EstimatedTotal is left unset.
            estimatedTotal += product.RequiredQty * product.EstimatedUnitCost.GetValueOrDefault()
            ' The quantity drops trailing zeros, so 3 shows as "3" and 2.5 as "2.5", followed by
            ' the name and the code in brackets.
            itemLines.Add(product.RequiredQty.ToString("0.##") & " × " & product.ProductNameAr & " (" & product.ProductCode & ")")
        Next

        entry.ItemsText = String.Join(Environment.NewLine, itemLines)
        ' Math.Round with no mode uses round-half-to-even at two decimals.
        If allCostsKnown Then entry.EstimatedTotal = Math.Round(estimatedTotal, 2)
        entry.UserName = PurchaseOrderHistory.CurrentOrderUser()

        Dim supplierNames As New List(Of String)()
        For Each row As DataGridViewRow In dgvDistributors.Rows
            If row.IsNewRow Then
                Continue For
            End If
            ' The id cell is parsed with Val, so a non-numeric cell becomes 0. The name is read
            ' from column index 2 by position, so reordering the distributor columns changes which
            ' text is recorded.
            If distributorIds IsNot Nothing AndAlso distributorIds.Contains(CInt(Val(Convert.ToString(row.Cells("colDistributorId").Value)))) Then
                supplierNames.Add(Convert.ToString(row.Cells(2).Value))
            End If
        Next

        entry.SupplierNames = String.Join("، ", supplierNames)
        ' After appending, the history is read back through the service instead of being added to
        ' _orderHistory directly, so the grid shows the saved list.
        AumetOnlineOrderService.AppendOrderTrackingHistory(entry)
        LoadOrderTrackingHistory()
        tabMain.SelectedTab = tabOrderTracking
    End Sub

    ''' <summary>
    ''' Copies saved settings into the controls. The mobile number is normalized for the saved
    ''' country, Nothing email and base URL values fall back to built-in defaults, and a country id
    ''' of zero or less falls back to 32.
    ''' </summary>
    Private Sub LoadSettingsIntoUi()
        _settings = AumetOnlineOrderService.LoadSettings()
        txtPharmacyName.Text = _settings.PharmacyName
        txtPharmacySerial.Text = _settings.PharmacySerial
        txtMobile.Text = NormalizeMobileForCountry(_settings.Mobile, _settings.CountryId)
        txtPharmacyEmail.Text = If(_settings.PharmacyEmail, "pharmacy.user@mail.example")
        txtPassword.Text = _settings.Password
        txtBaseUrl.Text = If(_settings.BaseUrl, "https://marketplace.aumet.com")
        nudCountryId.Value = If(_settings.CountryId > 0, _settings.CountryId, 32)
        ' The pharmacy id is shown in a label, not an editable field; BuildSettingsFromUi reads it
        ' back from here.
        lblPharmacyIdValue.Text = _settings.PharmacyId.ToString()
    End Sub

    ''' <summary>
    ''' Builds a new settings object from the current controls, with text values trimmed and the
    ''' mobile normalized for the chosen country. Nothing is saved here.
    ''' </summary>
    Private Function BuildSettingsFromUi() As AumetOnlineOrderSettings
        Dim countryId As Integer = CInt(nudCountryId.Value)
        Dim settings As New AumetOnlineOrderSettings()
        settings.PharmacyName = txtPharmacyName.Text.Trim()
        settings.PharmacySerial = txtPharmacySerial.Text.Trim()
        settings.Mobile = NormalizeMobileForCountry(txtMobile.Text, countryId)
        settings.PharmacyEmail = txtPharmacyEmail.Text.Trim()
        settings.Password = txtPassword.Text.Trim()
        settings.BaseUrl = txtBaseUrl.Text.Trim()
        settings.CountryId = countryId
        ' Val reads the leading number of the label text, so text that is not a number gives a
        ' pharmacy id of 0.
        settings.PharmacyId = CInt(Val(lblPharmacyIdValue.Text))
        Return settings
    End Function

    ''' <summary>
    ''' Checks settings before a login and stops at the first failure: empty mobile, then the
    ''' country 32 format rule, then the password only when requirePassword is True. Each failure
    ''' shows a warning, moves to the settings tab, focuses the field and returns False. It also
    ''' writes the normalized mobile back into settings.
    ''' </summary>
    Private Function ValidateLoginSettings(ByVal settings As AumetOnlineOrderSettings, ByVal requirePassword As Boolean) As Boolean
        settings.Mobile = NormalizeMobileForCountry(settings.Mobile, settings.CountryId)
        ' Puts the normalized number back in the text box, so the user sees the value that will be
        ' sent.
        If txtMobile.Text.Trim() <> settings.Mobile Then txtMobile.Text = settings.Mobile

        If settings.Mobile = "" Then
            MessageBox.Show("يرجى إدخال رقم الهاتف المحلي أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tabMain.SelectedTab = tabSettings
            txtMobile.Focus()
            Return False
        End If

        ' For country 32 the number must start with 0 and must not start with 20 or +20. For
        ' example, a number starting 015 passes, while one starting 2015 or 15 is rejected and its
        ' text is selected for correction.
        If settings.CountryId = 32 Then
            If settings.Mobile.StartsWith("+20", StringComparison.Ordinal) OrElse
               settings.Mobile.StartsWith("20", StringComparison.Ordinal) OrElse
               Not settings.Mobile.StartsWith("0", StringComparison.Ordinal) Then
                MessageBox.Show("عند اختيار مصر اكتب رقم الهاتف المحلي كما يظهر في موقع Aumet، مثل 015... وليس +20 أو 20 داخل هذا الحقل.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                tabMain.SelectedTab = tabSettings
                txtMobile.Focus()
                txtMobile.SelectAll()
                Return False
            End If
        End If

        ' The password is checked last and only when asked for, so callers that do not need it can
        ' still validate the mobile number.
        If requirePassword AndAlso settings.Password = "" Then
            MessageBox.Show("يرجى إدخال كلمة المرور أولاً.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            tabMain.SelectedTab = tabSettings
            txtPassword.Focus()
            Return False
        End If

        Return True
    End Function
End Class
