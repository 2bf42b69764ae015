Partial Class frmShortageNotebook
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents lblTitle As Label
    Friend WithEvents pnlFilters As Panel
    Friend WithEvents lblCount As Label
    Friend WithEvents btnExportExcel As Button
    Friend WithEvents btnReset As Button
    Friend WithEvents btnSearch As Button
    Friend WithEvents chkColorCombined As CheckBox
    Friend WithEvents chkColorManual As CheckBox
    Friend WithEvents chkColorReorder As CheckBox
    Friend WithEvents chkColorNoStock As CheckBox
    Friend WithEvents chkIncludeManual As CheckBox
    Friend WithEvents chkIncludeReorder As CheckBox
    Friend WithEvents chkIncludeNoStock As CheckBox
    Friend WithEvents cmbStockState As ComboBox
    Friend WithEvents lblStockState As Label
    Friend WithEvents txtBalanceTo As TextBox
    Friend WithEvents lblBalanceTo As Label
    Friend WithEvents txtBalanceFrom As TextBox
    Friend WithEvents lblBalanceFrom As Label
    Friend WithEvents nudSalesDays As NumericUpDown
    Friend WithEvents lblSalesDays As Label
    Friend WithEvents cmbWarehouse As ComboBox
    Friend WithEvents lblWarehouse As Label
    Friend WithEvents lblCategoryFilter As Label
    Friend WithEvents txtSearch As TextBox
    Friend WithEvents lblSearch As Label
    Friend WithEvents pnlCategoryFilterPopup As Panel
    Friend WithEvents clbCategoryFilter As CheckedListBox
    Friend WithEvents pnlContent As Panel
    Friend WithEvents dgwShortage As DataGridView
    Friend WithEvents pnlDetails As Panel
    Friend WithEvents btnCloseEntry As Button
    Friend WithEvents btnSaveEntry As Button
    Friend WithEvents txtNotes As TextBox
    Friend WithEvents lblNotes As Label
    Friend WithEvents txtSourceDocumentNo As TextBox
    Friend WithEvents lblSourceDocumentNo As Label
    Friend WithEvents txtSourceForm As TextBox
    Friend WithEvents lblSourceForm As Label
    Friend WithEvents txtCreatedBy As TextBox
    Friend WithEvents lblCreatedBy As Label
    Friend WithEvents txtCreatedAt As TextBox
    Friend WithEvents lblCreatedAt As Label
    Friend WithEvents txtPendingQty As TextBox
    Friend WithEvents lblPendingQty As Label
    Friend WithEvents txtReceivedQty As TextBox
    Friend WithEvents lblReceivedQty As Label
    Friend WithEvents txtRequestedQty As TextBox
    Friend WithEvents lblRequestedQty As Label
    Friend WithEvents chkOrdered As CheckBox
    Friend WithEvents txtSupplierName As TextBox
    Friend WithEvents lblSupplierName As Label
    Friend WithEvents txtSourceReason As TextBox
    Friend WithEvents lblSourceReason As Label
    Friend WithEvents txtAvgConsumption As TextBox
    Friend WithEvents lblAvgConsumption As Label
    Friend WithEvents txtReorderPoint As TextBox
    Friend WithEvents lblReorderPoint As Label

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pnlFilters = New System.Windows.Forms.Panel()
        Me.lblSearch = New System.Windows.Forms.Label()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.lblWarehouse = New System.Windows.Forms.Label()
        Me.cmbWarehouse = New System.Windows.Forms.ComboBox()
        Me.lblCategoryFilter = New System.Windows.Forms.Label()
        Me.btnCategoryFilter = New System.Windows.Forms.Button()
        Me.lblStockState = New System.Windows.Forms.Label()
        Me.cmbStockState = New System.Windows.Forms.ComboBox()
        Me.lblSalesDays = New System.Windows.Forms.Label()
        Me.nudSalesDays = New System.Windows.Forms.NumericUpDown()
        Me.lblBalanceFrom = New System.Windows.Forms.Label()
        Me.txtBalanceFrom = New System.Windows.Forms.TextBox()
        Me.lblBalanceTo = New System.Windows.Forms.Label()
        Me.txtBalanceTo = New System.Windows.Forms.TextBox()
        Me.chkIncludeNoStock = New System.Windows.Forms.CheckBox()
        Me.chkIncludeReorder = New System.Windows.Forms.CheckBox()
        Me.chkIncludeManual = New System.Windows.Forms.CheckBox()
        Me.chkColorNoStock = New System.Windows.Forms.CheckBox()
        Me.chkColorReorder = New System.Windows.Forms.CheckBox()
        Me.chkColorManual = New System.Windows.Forms.CheckBox()
        Me.chkColorCombined = New System.Windows.Forms.CheckBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnExportExcel = New System.Windows.Forms.Button()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.pnlCategoryFilterPopup = New System.Windows.Forms.Panel()
        Me.clbCategoryFilter = New System.Windows.Forms.CheckedListBox()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.dgwShortage = New System.Windows.Forms.DataGridView()
        Me.colReason = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductCode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductCategory = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouseName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCurrentQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReorderPoint = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSalesPeriodQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colAvgDailyConsumption = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colOrderedFromSupplier = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colRequestedQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colReceivedQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPendingQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSupplierName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSourceForm = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCreatedAt = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEntryID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProductID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colWarehouseID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNotes = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colSourceDocumentNo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCreatedBy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIsNoStock = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colIsReachedReorder = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colHasNotebookEntry = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.pnlDetails = New System.Windows.Forms.Panel()
        Me.lblProductCode = New System.Windows.Forms.Label()
        Me.txtProductCode = New System.Windows.Forms.TextBox()
        Me.lblProductName = New System.Windows.Forms.Label()
        Me.txtProductName = New System.Windows.Forms.TextBox()
        Me.lblCurrentQty = New System.Windows.Forms.Label()
        Me.txtCurrentQty = New System.Windows.Forms.TextBox()
        Me.lblReorderPoint = New System.Windows.Forms.Label()
        Me.txtReorderPoint = New System.Windows.Forms.TextBox()
        Me.lblAvgConsumption = New System.Windows.Forms.Label()
        Me.txtAvgConsumption = New System.Windows.Forms.TextBox()
        Me.lblSourceReason = New System.Windows.Forms.Label()
        Me.txtSourceReason = New System.Windows.Forms.TextBox()
        Me.lblSupplierName = New System.Windows.Forms.Label()
        Me.txtSupplierName = New System.Windows.Forms.TextBox()
        Me.chkOrdered = New System.Windows.Forms.CheckBox()
        Me.lblRequestedQty = New System.Windows.Forms.Label()
        Me.txtRequestedQty = New System.Windows.Forms.TextBox()
        Me.lblReceivedQty = New System.Windows.Forms.Label()
        Me.txtReceivedQty = New System.Windows.Forms.TextBox()
        Me.lblPendingQty = New System.Windows.Forms.Label()
        Me.txtPendingQty = New System.Windows.Forms.TextBox()
        Me.lblCreatedAt = New System.Windows.Forms.Label()
        Me.txtCreatedAt = New System.Windows.Forms.TextBox()
        Me.lblCreatedBy = New System.Windows.Forms.Label()
        Me.txtCreatedBy = New System.Windows.Forms.TextBox()
        Me.lblSourceForm = New System.Windows.Forms.Label()
        Me.txtSourceForm = New System.Windows.Forms.TextBox()
        Me.lblSourceDocumentNo = New System.Windows.Forms.Label()
        Me.txtSourceDocumentNo = New System.Windows.Forms.TextBox()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.btnSaveEntry = New System.Windows.Forms.Button()
        Me.btnCloseEntry = New System.Windows.Forms.Button()
        Me.pnlHeader.SuspendLayout()
        Me.pnlFilters.SuspendLayout()
        Me.pnlCategoryFilterPopup.SuspendLayout()
        Me.pnlContent.SuspendLayout()
        CType(Me.dgwShortage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSalesDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlDetails.SuspendLayout()
        Me.SuspendLayout()
        Dim boldFont As New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold)
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.DarkSlateGray
        Me.pnlHeader.Controls.Add(Me.lblTitle)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1200, 40)
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.ForeColor = System.Drawing.Color.White
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(260, 40)
        Me.lblTitle.Text = "كشكول النواقص"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlFilters
        '
        Me.pnlFilters.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlFilters.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSearch, Me.txtSearch, Me.lblWarehouse, Me.cmbWarehouse, Me.lblCategoryFilter, Me.btnCategoryFilter, Me.lblStockState, Me.cmbStockState, Me.lblSalesDays, Me.nudSalesDays, Me.lblBalanceFrom, Me.txtBalanceFrom, Me.lblBalanceTo, Me.txtBalanceTo, Me.chkIncludeNoStock, Me.chkIncludeReorder, Me.chkIncludeManual, Me.chkColorNoStock, Me.chkColorReorder, Me.chkColorManual, Me.chkColorCombined, Me.btnSearch, Me.btnReset, Me.btnExportExcel, Me.lblCount})
        Me.pnlFilters.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFilters.Font = boldFont
        Me.pnlFilters.Name = "pnlFilters"
        Me.pnlFilters.Size = New System.Drawing.Size(1200, 112)
        '
        'filter row 1: search, warehouse, category, stock state (right to left)
        '
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Location = New System.Drawing.Point(1130, 12)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Text = "بحث :"
        Me.txtSearch.Location = New System.Drawing.Point(900, 9)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(220, 22)
        Me.lblWarehouse.AutoSize = True
        Me.lblWarehouse.Location = New System.Drawing.Point(835, 12)
        Me.lblWarehouse.Name = "lblWarehouse"
        Me.lblWarehouse.Text = "المخزن :"
        Me.cmbWarehouse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbWarehouse.Location = New System.Drawing.Point(655, 9)
        Me.cmbWarehouse.Name = "cmbWarehouse"
        Me.cmbWarehouse.Size = New System.Drawing.Size(170, 23)
        Me.lblCategoryFilter.AutoSize = True
        Me.lblCategoryFilter.Location = New System.Drawing.Point(595, 12)
        Me.lblCategoryFilter.Name = "lblCategoryFilter"
        Me.lblCategoryFilter.Text = "الفئة :"
        Me.btnCategoryFilter.Location = New System.Drawing.Point(425, 8)
        Me.btnCategoryFilter.Name = "btnCategoryFilter"
        Me.btnCategoryFilter.Size = New System.Drawing.Size(160, 25)
        Me.btnCategoryFilter.Text = "الكل"
        Me.lblStockState.AutoSize = True
        Me.lblStockState.Location = New System.Drawing.Point(355, 12)
        Me.lblStockState.Name = "lblStockState"
        Me.lblStockState.Text = "الرصيد :"
        Me.cmbStockState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbStockState.Location = New System.Drawing.Point(225, 9)
        Me.cmbStockState.Name = "cmbStockState"
        Me.cmbStockState.Size = New System.Drawing.Size(120, 23)
        '
        'filter row 2: sales days, balance range, reasons
        '
        Me.lblSalesDays.AutoSize = True
        Me.lblSalesDays.Location = New System.Drawing.Point(1080, 46)
        Me.lblSalesDays.Name = "lblSalesDays"
        Me.lblSalesDays.Text = "أيام البيع :"
        Me.nudSalesDays.Location = New System.Drawing.Point(1000, 43)
        Me.nudSalesDays.Maximum = New Decimal(New Integer() {3650, 0, 0, 0})
        Me.nudSalesDays.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSalesDays.Name = "nudSalesDays"
        Me.nudSalesDays.Size = New System.Drawing.Size(70, 22)
        Me.nudSalesDays.Value = New Decimal(New Integer() {30, 0, 0, 0})
        Me.lblBalanceFrom.AutoSize = True
        Me.lblBalanceFrom.Location = New System.Drawing.Point(925, 46)
        Me.lblBalanceFrom.Name = "lblBalanceFrom"
        Me.lblBalanceFrom.Text = "الرصيد من :"
        Me.txtBalanceFrom.Location = New System.Drawing.Point(845, 43)
        Me.txtBalanceFrom.Name = "txtBalanceFrom"
        Me.txtBalanceFrom.Size = New System.Drawing.Size(70, 22)
        Me.lblBalanceTo.AutoSize = True
        Me.lblBalanceTo.Location = New System.Drawing.Point(810, 46)
        Me.lblBalanceTo.Name = "lblBalanceTo"
        Me.lblBalanceTo.Text = "إلى :"
        Me.txtBalanceTo.Location = New System.Drawing.Point(730, 43)
        Me.txtBalanceTo.Name = "txtBalanceTo"
        Me.txtBalanceTo.Size = New System.Drawing.Size(70, 22)
        Me.chkIncludeNoStock.AutoSize = True
        Me.chkIncludeNoStock.Checked = True
        Me.chkIncludeNoStock.Location = New System.Drawing.Point(600, 45)
        Me.chkIncludeNoStock.Name = "chkIncludeNoStock"
        Me.chkIncludeNoStock.Text = "بدون رصيد"
        Me.chkIncludeReorder.AutoSize = True
        Me.chkIncludeReorder.Checked = True
        Me.chkIncludeReorder.Location = New System.Drawing.Point(470, 45)
        Me.chkIncludeReorder.Name = "chkIncludeReorder"
        Me.chkIncludeReorder.Text = "وصل حد الطلب"
        Me.chkIncludeManual.AutoSize = True
        Me.chkIncludeManual.Checked = True
        Me.chkIncludeManual.Location = New System.Drawing.Point(340, 45)
        Me.chkIncludeManual.Name = "chkIncludeManual"
        Me.chkIncludeManual.Text = "مضاف للكشكول"
        '
        'row colours (hidden by the screen; the colour menu mirrors them)
        '
        Me.chkColorNoStock.AutoSize = True
        Me.chkColorNoStock.ForeColor = System.Drawing.Color.LightCoral
        Me.chkColorNoStock.Location = New System.Drawing.Point(220, 45)
        Me.chkColorNoStock.Name = "chkColorNoStock"
        Me.chkColorNoStock.Text = "تلوين بدون رصيد"
        Me.chkColorReorder.AutoSize = True
        Me.chkColorReorder.ForeColor = System.Drawing.Color.DarkGoldenrod
        Me.chkColorReorder.Location = New System.Drawing.Point(100, 45)
        Me.chkColorReorder.Name = "chkColorReorder"
        Me.chkColorReorder.Text = "تلوين حد الطلب"
        Me.chkColorManual.AutoSize = True
        Me.chkColorManual.ForeColor = System.Drawing.Color.SteelBlue
        Me.chkColorManual.Location = New System.Drawing.Point(220, 75)
        Me.chkColorManual.Name = "chkColorManual"
        Me.chkColorManual.Text = "تلوين المضاف للكشكول"
        Me.chkColorCombined.AutoSize = True
        Me.chkColorCombined.ForeColor = System.Drawing.Color.DarkOrange
        Me.chkColorCombined.Location = New System.Drawing.Point(60, 75)
        Me.chkColorCombined.Name = "chkColorCombined"
        Me.chkColorCombined.Text = "تلوين أكثر من سبب"
        '
        'filter row 3: buttons and count
        '
        Me.btnSearch.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch.ForeColor = System.Drawing.Color.White
        Me.btnSearch.Location = New System.Drawing.Point(1070, 74)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(110, 30)
        Me.btnSearch.Text = "بحث"
        Me.btnSearch.UseVisualStyleBackColor = False
        Me.btnReset.Location = New System.Drawing.Point(950, 74)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(110, 30)
        Me.btnReset.Text = "جديد"
        Me.btnExportExcel.Image = Global.Sales_and_Inventory_System.My.Resources.Resources.Excel_icon
        Me.btnExportExcel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExportExcel.Location = New System.Drawing.Point(830, 74)
        Me.btnExportExcel.Name = "btnExportExcel"
        Me.btnExportExcel.Size = New System.Drawing.Size(110, 30)
        Me.btnExportExcel.Text = "إكسل"
        Me.lblCount.AutoSize = True
        Me.lblCount.Location = New System.Drawing.Point(620, 81)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.Text = "عدد الأصناف: 0"
        '
        'pnlCategoryFilterPopup
        '
        Me.pnlCategoryFilterPopup.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlCategoryFilterPopup.Controls.Add(Me.clbCategoryFilter)
        Me.pnlCategoryFilterPopup.Name = "pnlCategoryFilterPopup"
        Me.pnlCategoryFilterPopup.Size = New System.Drawing.Size(220, 260)
        Me.pnlCategoryFilterPopup.Visible = False
        Me.clbCategoryFilter.CheckOnClick = True
        Me.clbCategoryFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.clbCategoryFilter.Name = "clbCategoryFilter"
        '
        'pnlContent
        '
        Me.pnlContent.Controls.Add(Me.dgwShortage)
        Me.pnlContent.Controls.Add(Me.pnlDetails)
        Me.pnlContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContent.Name = "pnlContent"
        '
        'dgwShortage
        '
        Me.dgwShortage.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgwShortage.BackgroundColor = System.Drawing.Color.White
        Me.dgwShortage.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwShortage.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colReason, Me.colProductCode, Me.colProductName, Me.colProductCategory, Me.colWarehouseName, Me.colCurrentQty, Me.colReorderPoint, Me.colSalesPeriodQty, Me.colAvgDailyConsumption, Me.colOrderedFromSupplier, Me.colRequestedQty, Me.colReceivedQty, Me.colPendingQty, Me.colSupplierName, Me.colSourceForm, Me.colCreatedAt, Me.colEntryID, Me.colProductID, Me.colWarehouseID, Me.colNotes, Me.colSourceDocumentNo, Me.colCreatedBy, Me.colIsNoStock, Me.colIsReachedReorder, Me.colHasNotebookEntry})
        Me.dgwShortage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgwShortage.Name = "dgwShortage"
        Me.dgwShortage.RowHeadersVisible = False
        Me.SetShortageColumn(Me.colReason, "colReason", "SourceReason", "السبب", True)
        Me.SetShortageColumn(Me.colProductCode, "colProductCode", "ProductCode", "كود الصنف", True)
        Me.SetShortageColumn(Me.colProductName, "colProductName", "ProductName", "اسم الصنف", True)
        Me.SetShortageColumn(Me.colProductCategory, "colProductCategory", "ProductCategory", "الفئة", True)
        Me.SetShortageColumn(Me.colWarehouseName, "colWarehouseName", "WarehouseName", "المخزن", True)
        Me.SetShortageColumn(Me.colCurrentQty, "colCurrentQty", "CurrentQty", "الرصيد الحالي", True)
        Me.SetShortageColumn(Me.colReorderPoint, "colReorderPoint", "ReorderPoint", "حد الطلب", True)
        Me.SetShortageColumn(Me.colSalesPeriodQty, "colSalesPeriodQty", "SalesPeriodQty", "مبيعات الفترة", True)
        Me.SetShortageColumn(Me.colAvgDailyConsumption, "colAvgDailyConsumption", "AvgDailyConsumption", "معدل البيع", True)
        Me.SetShortageColumn(Me.colOrderedFromSupplier, "colOrderedFromSupplier", "OrderedFromSupplier", "تم طلبه", True)
        Me.SetShortageColumn(Me.colRequestedQty, "colRequestedQty", "RequestedQty", "الكمية المطلوبة", True)
        Me.SetShortageColumn(Me.colReceivedQty, "colReceivedQty", "ReceivedQty", "الكمية الواصلة", True)
        Me.SetShortageColumn(Me.colPendingQty, "colPendingQty", "PendingQty", "المتبقي", True)
        Me.SetShortageColumn(Me.colSupplierName, "colSupplierName", "SupplierName", "المورد", True)
        Me.SetShortageColumn(Me.colSourceForm, "colSourceForm", "SourceForm", "المصدر", True)
        Me.SetShortageColumn(Me.colCreatedAt, "colCreatedAt", "CreatedAt", "تاريخ الإضافة", True)
        Me.SetShortageColumn(Me.colEntryID, "colEntryID", "EntryID", "EntryID", False)
        Me.SetShortageColumn(Me.colProductID, "colProductID", "ProductID", "ProductID", False)
        Me.SetShortageColumn(Me.colWarehouseID, "colWarehouseID", "WarehouseID", "WarehouseID", False)
        Me.SetShortageColumn(Me.colNotes, "colNotes", "Notes", "ملاحظات", False)
        Me.SetShortageColumn(Me.colSourceDocumentNo, "colSourceDocumentNo", "SourceDocumentNo", "رقم المستند", False)
        Me.SetShortageColumn(Me.colCreatedBy, "colCreatedBy", "CreatedBy", "أضيف بواسطة", False)
        Me.SetShortageColumn(Me.colIsNoStock, "colIsNoStock", "IsNoStock", "IsNoStock", False)
        Me.SetShortageColumn(Me.colIsReachedReorder, "colIsReachedReorder", "IsReachedReorder", "IsReachedReorder", False)
        Me.SetShortageColumn(Me.colHasNotebookEntry, "colHasNotebookEntry", "HasNotebookEntry", "HasNotebookEntry", False)
        '
        'pnlDetails: label / value pairs, two columns of rows
        '
        Me.pnlDetails.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pnlDetails.Dock = System.Windows.Forms.DockStyle.Right
        Me.pnlDetails.Font = boldFont
        Me.pnlDetails.Name = "pnlDetails"
        Me.pnlDetails.Size = New System.Drawing.Size(380, 560)
        Dim detailRows As New List(Of Tuple(Of System.Windows.Forms.Label, System.Windows.Forms.Control, String)) From {
            Tuple.Create(Me.lblProductCode, CType(Me.txtProductCode, System.Windows.Forms.Control), "كود الصنف :"),
            Tuple.Create(Me.lblProductName, CType(Me.txtProductName, System.Windows.Forms.Control), "اسم الصنف :"),
            Tuple.Create(Me.lblCurrentQty, CType(Me.txtCurrentQty, System.Windows.Forms.Control), "الرصيد الحالي :"),
            Tuple.Create(Me.lblReorderPoint, CType(Me.txtReorderPoint, System.Windows.Forms.Control), "حد الطلب :"),
            Tuple.Create(Me.lblAvgConsumption, CType(Me.txtAvgConsumption, System.Windows.Forms.Control), "معدل البيع :"),
            Tuple.Create(Me.lblSourceReason, CType(Me.txtSourceReason, System.Windows.Forms.Control), "السبب :"),
            Tuple.Create(Me.lblSupplierName, CType(Me.txtSupplierName, System.Windows.Forms.Control), "المورد :"),
            Tuple.Create(Me.lblRequestedQty, CType(Me.txtRequestedQty, System.Windows.Forms.Control), "الكمية المطلوبة :"),
            Tuple.Create(Me.lblReceivedQty, CType(Me.txtReceivedQty, System.Windows.Forms.Control), "الكمية الواصلة :"),
            Tuple.Create(Me.lblPendingQty, CType(Me.txtPendingQty, System.Windows.Forms.Control), "المتبقي :"),
            Tuple.Create(Me.lblCreatedAt, CType(Me.txtCreatedAt, System.Windows.Forms.Control), "تاريخ الإضافة :"),
            Tuple.Create(Me.lblCreatedBy, CType(Me.txtCreatedBy, System.Windows.Forms.Control), "أضيف بواسطة :"),
            Tuple.Create(Me.lblSourceForm, CType(Me.txtSourceForm, System.Windows.Forms.Control), "المصدر :"),
            Tuple.Create(Me.lblSourceDocumentNo, CType(Me.txtSourceDocumentNo, System.Windows.Forms.Control), "رقم المستند :"),
            Tuple.Create(Me.lblNotes, CType(Me.txtNotes, System.Windows.Forms.Control), "ملاحظات :")}
        Dim detailTop As Integer = 10
        For Each detailRow In detailRows
            detailRow.Item1.AutoSize = True
            detailRow.Item1.Location = New System.Drawing.Point(250, detailTop + 3)
            detailRow.Item1.Text = detailRow.Item3
            detailRow.Item2.Location = New System.Drawing.Point(10, detailTop)
            detailRow.Item2.Size = New System.Drawing.Size(230, 22)
            Me.pnlDetails.Controls.Add(detailRow.Item1)
            Me.pnlDetails.Controls.Add(detailRow.Item2)
            detailTop += 30
            If detailRow.Item1 Is Me.lblSupplierName Then
                Me.chkOrdered.AutoSize = True
                Me.chkOrdered.Location = New System.Drawing.Point(130, detailTop)
                Me.chkOrdered.Name = "chkOrdered"
                Me.chkOrdered.Text = "تم طلبه من المورد"
                Me.pnlDetails.Controls.Add(Me.chkOrdered)
                detailTop += 30
            End If
        Next
        For Each readOnlyBox As System.Windows.Forms.TextBox In {Me.txtProductCode, Me.txtProductName, Me.txtCurrentQty, Me.txtReorderPoint, Me.txtAvgConsumption, Me.txtSourceReason, Me.txtPendingQty, Me.txtCreatedAt, Me.txtCreatedBy, Me.txtSourceForm}
            readOnlyBox.ReadOnly = True
        Next
        Me.txtNotes.Multiline = True
        Me.txtNotes.Height = 60
        Me.btnSaveEntry.BackColor = System.Drawing.Color.SeaGreen
        Me.btnSaveEntry.ForeColor = System.Drawing.Color.White
        Me.btnSaveEntry.Location = New System.Drawing.Point(200, detailTop + 40)
        Me.btnSaveEntry.Name = "btnSaveEntry"
        Me.btnSaveEntry.Size = New System.Drawing.Size(110, 30)
        Me.btnSaveEntry.Text = "حفظ"
        Me.btnSaveEntry.UseVisualStyleBackColor = False
        Me.btnCloseEntry.BackColor = System.Drawing.Color.Firebrick
        Me.btnCloseEntry.ForeColor = System.Drawing.Color.White
        Me.btnCloseEntry.Location = New System.Drawing.Point(70, detailTop + 40)
        Me.btnCloseEntry.Name = "btnCloseEntry"
        Me.btnCloseEntry.Size = New System.Drawing.Size(110, 30)
        Me.btnCloseEntry.Text = "إغلاق السجل"
        Me.btnCloseEntry.UseVisualStyleBackColor = False
        Me.pnlDetails.Controls.Add(Me.btnSaveEntry)
        Me.pnlDetails.Controls.Add(Me.btnCloseEntry)
        '
        'frmShortageNotebook
        '
        Me.ClientSize = New System.Drawing.Size(1200, 700)
        Me.Controls.Add(Me.pnlContent)
        Me.Controls.Add(Me.pnlCategoryFilterPopup)
        Me.Controls.Add(Me.pnlFilters)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmShortageNotebook"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "كشكول النواقص"
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlFilters.ResumeLayout(False)
        Me.pnlFilters.PerformLayout()
        Me.pnlCategoryFilterPopup.ResumeLayout(False)
        CType(Me.nudSalesDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgwShortage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlDetails.ResumeLayout(False)
        Me.pnlDetails.PerformLayout()
        Me.pnlContent.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Private Sub SetShortageColumn(column As System.Windows.Forms.DataGridViewColumn, name As String, dataPropertyName As String, headerText As String, visible As Boolean)
        column.Name = name
        column.DataPropertyName = dataPropertyName
        column.HeaderText = headerText
        column.Visible = visible
    End Sub
End Class
