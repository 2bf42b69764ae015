<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainMenu
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.MenuStrip2 = New System.Windows.Forms.MenuStrip()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblUserCaption = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblUserName = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblUserType = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblPosPoint = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblDateTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.DockPanel1 = New WeifenLuo.WinFormsUI.Docking.DockPanel()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompanyInfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSetting = New System.Windows.Forms.ToolStripMenuItem()
        Me.اعدادتالواتسابToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.تنفيذاستعلامSQLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.نسخاحتياطيToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalesToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.POSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.فواتيربيعمعلقةToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalesReturnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QuotationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ServiceBillingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaleWithoutStockSettlementToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WhatsAppOrdersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomerRequestsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchasesToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseEntryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MmmmmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SupplierPaymentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.طلباتالشراءToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PurchaseInvoiceAdjustmentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StockToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.شاشةالأصنافToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.حالةالمخزونToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.حركةصنفToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.جردالمخزونToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.تحويلمخزنيToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ترميزمراكزالبيعToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BarcodeLabelPrintingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomersToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.قائمةالعملاءToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.اضافةعملاءToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CustomerLedgerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendSMSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccountsToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.البنوكالخزننقاطالبيعToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.صرفوتوريدنقديةToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.اشعــــارخصــمدائـــنToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CashMovementReviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.shiftCloseReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrenciesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrencyCashMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrialBalanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeneralLedgerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeneralDaybookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.totalsReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.itemSalesReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.مبيعاتكلصنفToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProductPriceChangeReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.purchaseSummaryReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.purchaseDetailedReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SalesmanLedgerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SuspendedDeletionsReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.expiryReportMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.الارباحToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmployeesToolStripMenuItemGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.employeesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.المستخدمينToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.securityRolesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AttendanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EmployeeAccountReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.التفعيلToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.SalesToolStripMenuItemGroup, Me.PurchasesToolStripMenuItemGroup, Me.StockToolStripMenuItemGroup, Me.CustomersToolStripMenuItemGroup, Me.AccountsToolStripMenuItemGroup, Me.ReportsToolStripMenuItemGroup, Me.EmployeesToolStripMenuItemGroup})
        Me.MenuStrip1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MenuStrip1.Size = New System.Drawing.Size(1184, 27)
        Me.MenuStrip1.TabIndex = 0
        '
        'MenuStrip2
        '
        Me.MenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.التفعيلToolStripMenuItem, Me.LogoutToolStripMenuItem})
        Me.MenuStrip2.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.MenuStrip2.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.MenuStrip2.ForeColor = System.Drawing.Color.White
        Me.MenuStrip2.Location = New System.Drawing.Point(0, 27)
        Me.MenuStrip2.Name = "MenuStrip2"
        Me.MenuStrip2.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.MenuStrip2.Size = New System.Drawing.Size(1184, 27)
        Me.MenuStrip2.TabIndex = 1
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CompanyInfoToolStripMenuItem, Me.ToolStripMenuItemSetting, Me.اعدادتالواتسابToolStripMenuItem, Me.تنفيذاستعلامSQLToolStripMenuItem, Me.نسخاحتياطيToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "ملف"
        '
        'CompanyInfoToolStripMenuItem
        '
        Me.CompanyInfoToolStripMenuItem.Name = "CompanyInfoToolStripMenuItem"
        Me.CompanyInfoToolStripMenuItem.Text = "أدخال بيانات الشركة / المؤسسة"
        '
        'ToolStripMenuItemSetting
        '
        Me.ToolStripMenuItemSetting.Name = "ToolStripMenuItemSetting"
        Me.ToolStripMenuItemSetting.Text = "الإعدادات"
        '
        'اعدادتالواتسابToolStripMenuItem
        '
        Me.اعدادتالواتسابToolStripMenuItem.Name = "اعدادتالواتسابToolStripMenuItem"
        Me.اعدادتالواتسابToolStripMenuItem.Text = "اعدادت الواتس اب"
        '
        'تنفيذاستعلامSQLToolStripMenuItem
        '
        Me.تنفيذاستعلامSQLToolStripMenuItem.Name = "تنفيذاستعلامSQLToolStripMenuItem"
        Me.تنفيذاستعلامSQLToolStripMenuItem.Text = "تنفيذ استعلام SQL"
        '
        'نسخاحتياطيToolStripMenuItem
        '
        Me.نسخاحتياطيToolStripMenuItem.Name = "نسخاحتياطيToolStripMenuItem"
        Me.نسخاحتياطيToolStripMenuItem.Text = "نسخ احتياطي"
        '
        'SalesToolStripMenuItemGroup
        '
        Me.SalesToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.POSToolStripMenuItem, Me.فواتيربيعمعلقةToolStripMenuItem, Me.SalesReturnToolStripMenuItem, Me.QuotationToolStripMenuItem, Me.ServiceBillingToolStripMenuItem1, Me.SaleWithoutStockSettlementToolStripMenuItem, Me.WhatsAppOrdersToolStripMenuItem, Me.CustomerRequestsToolStripMenuItem})
        Me.SalesToolStripMenuItemGroup.Name = "SalesToolStripMenuItemGroup"
        Me.SalesToolStripMenuItemGroup.Text = "المبيعات"
        '
        'POSToolStripMenuItem
        '
        Me.POSToolStripMenuItem.Name = "POSToolStripMenuItem"
        Me.POSToolStripMenuItem.Text = "فاتورة البيع"
        '
        'فواتيربيعمعلقةToolStripMenuItem
        '
        Me.فواتيربيعمعلقةToolStripMenuItem.Name = "فواتيربيعمعلقةToolStripMenuItem"
        Me.فواتيربيعمعلقةToolStripMenuItem.Text = "فواتير بيع معلقة"
        '
        'SalesReturnToolStripMenuItem
        '
        Me.SalesReturnToolStripMenuItem.Name = "SalesReturnToolStripMenuItem"
        Me.SalesReturnToolStripMenuItem.Text = "مرتجع بيع"
        '
        'QuotationToolStripMenuItem
        '
        Me.QuotationToolStripMenuItem.Name = "QuotationToolStripMenuItem"
        Me.QuotationToolStripMenuItem.Text = "عرض سعر"
        '
        'ServiceBillingToolStripMenuItem1
        '
        Me.ServiceBillingToolStripMenuItem1.Name = "ServiceBillingToolStripMenuItem1"
        Me.ServiceBillingToolStripMenuItem1.Text = "فاتورة خدمة"
        '
        'SaleWithoutStockSettlementToolStripMenuItem
        '
        Me.SaleWithoutStockSettlementToolStripMenuItem.Name = "SaleWithoutStockSettlementToolStripMenuItem"
        Me.SaleWithoutStockSettlementToolStripMenuItem.Text = "تسوية أصناف مباعة بدون رصيد"
        '
        'WhatsAppOrdersToolStripMenuItem
        '
        Me.WhatsAppOrdersToolStripMenuItem.Name = "WhatsAppOrdersToolStripMenuItem"
        Me.WhatsAppOrdersToolStripMenuItem.Text = "أوردرات واتساب"
        '
        'CustomerRequestsToolStripMenuItem
        '
        Me.CustomerRequestsToolStripMenuItem.Name = "CustomerRequestsToolStripMenuItem"
        Me.CustomerRequestsToolStripMenuItem.Text = "طلبات العملاء"
        '
        'PurchasesToolStripMenuItemGroup
        '
        Me.PurchasesToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PurchaseEntryToolStripMenuItem, Me.MmmmmToolStripMenuItem, Me.SupplierPaymentsToolStripMenuItem, Me.طلباتالشراءToolStripMenuItem, Me.PurchaseInvoiceAdjustmentToolStripMenuItem})
        Me.PurchasesToolStripMenuItemGroup.Name = "PurchasesToolStripMenuItemGroup"
        Me.PurchasesToolStripMenuItemGroup.Text = "المشتريات"
        '
        'PurchaseEntryToolStripMenuItem
        '
        Me.PurchaseEntryToolStripMenuItem.Name = "PurchaseEntryToolStripMenuItem"
        Me.PurchaseEntryToolStripMenuItem.Text = "فاتورة شراء"
        '
        'MmmmmToolStripMenuItem
        '
        Me.MmmmmToolStripMenuItem.Name = "MmmmmToolStripMenuItem"
        Me.MmmmmToolStripMenuItem.Text = "الموردين"
        '
        'SupplierPaymentsToolStripMenuItem
        '
        Me.SupplierPaymentsToolStripMenuItem.Name = "SupplierPaymentsToolStripMenuItem"
        Me.SupplierPaymentsToolStripMenuItem.Text = "دفعة مورد"
        '
        'طلباتالشراءToolStripMenuItem
        '
        Me.طلباتالشراءToolStripMenuItem.Name = "طلباتالشراءToolStripMenuItem"
        Me.طلباتالشراءToolStripMenuItem.Text = "طلبات الشراء الأون لاين"
        '
        'PurchaseInvoiceAdjustmentToolStripMenuItem
        '
        Me.PurchaseInvoiceAdjustmentToolStripMenuItem.Name = "PurchaseInvoiceAdjustmentToolStripMenuItem"
        Me.PurchaseInvoiceAdjustmentToolStripMenuItem.Text = "تعديل خصومات/ضرائب شراء"
        '
        'StockToolStripMenuItemGroup
        '
        Me.StockToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.شاشةالأصنافToolStripMenuItem, Me.ProductToolStripMenuItem2, Me.حالةالمخزونToolStripMenuItem, Me.حركةصنفToolStripMenuItem, Me.جردالمخزونToolStripMenuItem, Me.تحويلمخزنيToolStripMenuItem, Me.ترميزمراكزالبيعToolStripMenuItem1, Me.BarcodeLabelPrintingToolStripMenuItem})
        Me.StockToolStripMenuItemGroup.Name = "StockToolStripMenuItemGroup"
        Me.StockToolStripMenuItemGroup.Text = "المخزون"
        '
        'شاشةالأصنافToolStripMenuItem
        '
        Me.شاشةالأصنافToolStripMenuItem.Name = "شاشةالأصنافToolStripMenuItem"
        Me.شاشةالأصنافToolStripMenuItem.Text = "شاشة الأصناف"
        '
        'ProductToolStripMenuItem2
        '
        Me.ProductToolStripMenuItem2.Name = "ProductToolStripMenuItem2"
        Me.ProductToolStripMenuItem2.Text = "الأصناف"
        '
        'حالةالمخزونToolStripMenuItem
        '
        Me.حالةالمخزونToolStripMenuItem.Name = "حالةالمخزونToolStripMenuItem"
        Me.حالةالمخزونToolStripMenuItem.Text = "المخزون"
        '
        'حركةصنفToolStripMenuItem
        '
        Me.حركةصنفToolStripMenuItem.Name = "حركةصنفToolStripMenuItem"
        Me.حركةصنفToolStripMenuItem.Text = "حركة صنف"
        '
        'جردالمخزونToolStripMenuItem
        '
        Me.جردالمخزونToolStripMenuItem.Name = "جردالمخزونToolStripMenuItem"
        Me.جردالمخزونToolStripMenuItem.Text = "جرد المخزون"
        '
        'تحويلمخزنيToolStripMenuItem
        '
        Me.تحويلمخزنيToolStripMenuItem.Name = "تحويلمخزنيToolStripMenuItem"
        Me.تحويلمخزنيToolStripMenuItem.Text = "تحويل مخزني"
        '
        'ترميزمراكزالبيعToolStripMenuItem1
        '
        Me.ترميزمراكزالبيعToolStripMenuItem1.Name = "ترميزمراكزالبيعToolStripMenuItem1"
        Me.ترميزمراكزالبيعToolStripMenuItem1.Text = "ترميز مراكز البيع / المخازن"
        '
        'BarcodeLabelPrintingToolStripMenuItem
        '
        Me.BarcodeLabelPrintingToolStripMenuItem.Name = "BarcodeLabelPrintingToolStripMenuItem"
        Me.BarcodeLabelPrintingToolStripMenuItem.Text = "طباعة باركود"
        '
        'CustomersToolStripMenuItemGroup
        '
        Me.CustomersToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.قائمةالعملاءToolStripMenuItem, Me.اضافةعملاءToolStripMenuItem, Me.CustomerLedgerToolStripMenuItem, Me.SendSMSToolStripMenuItem})
        Me.CustomersToolStripMenuItemGroup.Name = "CustomersToolStripMenuItemGroup"
        Me.CustomersToolStripMenuItemGroup.Text = "العملاء"
        '
        'قائمةالعملاءToolStripMenuItem
        '
        Me.قائمةالعملاءToolStripMenuItem.Name = "قائمةالعملاءToolStripMenuItem"
        Me.قائمةالعملاءToolStripMenuItem.Text = "قائمة العملاء"
        '
        'اضافةعملاءToolStripMenuItem
        '
        Me.اضافةعملاءToolStripMenuItem.Name = "اضافةعملاءToolStripMenuItem"
        Me.اضافةعملاءToolStripMenuItem.Text = "إضافة عميل"
        '
        'CustomerLedgerToolStripMenuItem
        '
        Me.CustomerLedgerToolStripMenuItem.Name = "CustomerLedgerToolStripMenuItem"
        Me.CustomerLedgerToolStripMenuItem.Text = "كشف حساب العميل"
        '
        'SendSMSToolStripMenuItem
        '
        Me.SendSMSToolStripMenuItem.Name = "SendSMSToolStripMenuItem"
        Me.SendSMSToolStripMenuItem.Text = "إرسال رسائل"
        '
        'AccountsToolStripMenuItemGroup
        '
        Me.AccountsToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.البنوكالخزننقاطالبيعToolStripMenuItem1, Me.صرفوتوريدنقديةToolStripMenuItem1, Me.ToolStripMenuItem2, Me.اشعــــارخصــمدائـــنToolStripMenuItem, Me.CashMovementReviewToolStripMenuItem, Me.shiftCloseReportMenuItem, Me.CurrenciesMenuItem, Me.CurrencyCashMenuItem, Me.TrialBalanceToolStripMenuItem, Me.GeneralLedgerToolStripMenuItem, Me.GeneralDaybookToolStripMenuItem})
        Me.AccountsToolStripMenuItemGroup.Name = "AccountsToolStripMenuItemGroup"
        Me.AccountsToolStripMenuItemGroup.Text = "الحسابات"
        '
        'البنوكالخزننقاطالبيعToolStripMenuItem1
        '
        Me.البنوكالخزننقاطالبيعToolStripMenuItem1.Name = "البنوكالخزننقاطالبيعToolStripMenuItem1"
        Me.البنوكالخزننقاطالبيعToolStripMenuItem1.Text = "البنوك / الخزن / نقاط البيع"
        '
        'صرفوتوريدنقديةToolStripMenuItem1
        '
        Me.صرفوتوريدنقديةToolStripMenuItem1.Name = "صرفوتوريدنقديةToolStripMenuItem1"
        Me.صرفوتوريدنقديةToolStripMenuItem1.Text = "حركة صرف مالي"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Text = "سند قبض"
        '
        'اشعــــارخصــمدائـــنToolStripMenuItem
        '
        Me.اشعــــارخصــمدائـــنToolStripMenuItem.Name = "اشعــــارخصــمدائـــنToolStripMenuItem"
        Me.اشعــــارخصــمدائـــنToolStripMenuItem.Text = "شاشة الإشعارات"
        '
        'CashMovementReviewToolStripMenuItem
        '
        Me.CashMovementReviewToolStripMenuItem.Name = "CashMovementReviewToolStripMenuItem"
        Me.CashMovementReviewToolStripMenuItem.Text = "مراجعة الحركات النقدية"
        '
        'shiftCloseReportMenuItem
        '
        Me.shiftCloseReportMenuItem.Name = "shiftCloseReportMenuItem"
        Me.shiftCloseReportMenuItem.Text = "تقرير الشيفتات"
        '
        'CurrenciesMenuItem
        '
        Me.CurrenciesMenuItem.Name = "CurrenciesMenuItem"
        Me.CurrenciesMenuItem.Text = "العملات وأسعار الصرف"
        '
        'CurrencyCashMenuItem
        '
        Me.CurrencyCashMenuItem.Name = "CurrencyCashMenuItem"
        Me.CurrencyCashMenuItem.Text = "خزن وأدراج العملات الأجنبية"
        '
        'TrialBalanceToolStripMenuItem
        '
        Me.TrialBalanceToolStripMenuItem.Name = "TrialBalanceToolStripMenuItem"
        Me.TrialBalanceToolStripMenuItem.Text = "ميزان المراجعة"
        '
        'GeneralLedgerToolStripMenuItem
        '
        Me.GeneralLedgerToolStripMenuItem.Name = "GeneralLedgerToolStripMenuItem"
        Me.GeneralLedgerToolStripMenuItem.Text = "الأستاذ العام"
        '
        'GeneralDaybookToolStripMenuItem
        '
        Me.GeneralDaybookToolStripMenuItem.Name = "GeneralDaybookToolStripMenuItem"
        Me.GeneralDaybookToolStripMenuItem.Text = "دفتر اليومية العام"
        '
        'ReportsToolStripMenuItemGroup
        '
        Me.ReportsToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.totalsReportMenuItem, Me.itemSalesReportMenuItem, Me.مبيعاتكلصنفToolStripMenuItem, Me.ProductPriceChangeReportToolStripMenuItem, Me.purchaseSummaryReportMenuItem, Me.purchaseDetailedReportMenuItem, Me.SalesmanLedgerToolStripMenuItem, Me.SuspendedDeletionsReportMenuItem, Me.expiryReportMenuItem, Me.الارباحToolStripMenuItem})
        Me.ReportsToolStripMenuItemGroup.Name = "ReportsToolStripMenuItemGroup"
        Me.ReportsToolStripMenuItemGroup.Text = "التقارير"
        '
        'totalsReportMenuItem
        '
        Me.totalsReportMenuItem.Name = "totalsReportMenuItem"
        Me.totalsReportMenuItem.Text = "إجماليات"
        '
        'itemSalesReportMenuItem
        '
        Me.itemSalesReportMenuItem.Name = "itemSalesReportMenuItem"
        Me.itemSalesReportMenuItem.Text = "مبيعات أصناف"
        '
        'مبيعاتكلصنفToolStripMenuItem
        '
        Me.مبيعاتكلصنفToolStripMenuItem.Name = "مبيعاتكلصنفToolStripMenuItem"
        Me.مبيعاتكلصنفToolStripMenuItem.Text = "مبيعات كل صنف"
        '
        'ProductPriceChangeReportToolStripMenuItem
        '
        Me.ProductPriceChangeReportToolStripMenuItem.Name = "ProductPriceChangeReportToolStripMenuItem"
        Me.ProductPriceChangeReportToolStripMenuItem.Text = "الأصناف التي تغيّر سعرها"
        '
        'purchaseSummaryReportMenuItem
        '
        Me.purchaseSummaryReportMenuItem.Name = "purchaseSummaryReportMenuItem"
        Me.purchaseSummaryReportMenuItem.Text = "مشتريات خلال فترة"
        '
        'purchaseDetailedReportMenuItem
        '
        Me.purchaseDetailedReportMenuItem.Name = "purchaseDetailedReportMenuItem"
        Me.purchaseDetailedReportMenuItem.Text = "مشتريات تفصيلي"
        '
        'SalesmanLedgerToolStripMenuItem
        '
        Me.SalesmanLedgerToolStripMenuItem.Name = "SalesmanLedgerToolStripMenuItem"
        Me.SalesmanLedgerToolStripMenuItem.Text = "كشف حساب المندوب"
        '
        'SuspendedDeletionsReportMenuItem
        '
        Me.SuspendedDeletionsReportMenuItem.Name = "SuspendedDeletionsReportMenuItem"
        Me.SuspendedDeletionsReportMenuItem.Text = "تقرير الفواتير المعلقة المحذوفة"
        '
        'expiryReportMenuItem
        '
        Me.expiryReportMenuItem.Name = "expiryReportMenuItem"
        Me.expiryReportMenuItem.Text = "أصناف منتهية الصلاحية"
        '
        'الارباحToolStripMenuItem
        '
        Me.الارباحToolStripMenuItem.Name = "الارباحToolStripMenuItem"
        Me.الارباحToolStripMenuItem.Text = "الأرباح"
        '
        'EmployeesToolStripMenuItemGroup
        '
        Me.EmployeesToolStripMenuItemGroup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.employeesToolStripMenuItem, Me.المستخدمينToolStripMenuItem, Me.securityRolesToolStripMenuItem, Me.AttendanceToolStripMenuItem, Me.EmployeeAccountReportToolStripMenuItem})
        Me.EmployeesToolStripMenuItemGroup.Name = "EmployeesToolStripMenuItemGroup"
        Me.EmployeesToolStripMenuItemGroup.Text = "الموظفين"
        '
        'employeesToolStripMenuItem
        '
        Me.employeesToolStripMenuItem.Name = "employeesToolStripMenuItem"
        Me.employeesToolStripMenuItem.Text = "الموظفين"
        '
        'المستخدمينToolStripMenuItem
        '
        Me.المستخدمينToolStripMenuItem.Name = "المستخدمينToolStripMenuItem"
        Me.المستخدمينToolStripMenuItem.Text = "المستخدمين"
        '
        'securityRolesToolStripMenuItem
        '
        Me.securityRolesToolStripMenuItem.Name = "securityRolesToolStripMenuItem"
        Me.securityRolesToolStripMenuItem.Text = "الأدوار والصلاحيات"
        '
        'AttendanceToolStripMenuItem
        '
        Me.AttendanceToolStripMenuItem.Name = "AttendanceToolStripMenuItem"
        Me.AttendanceToolStripMenuItem.Text = "الحضور والانصراف"
        '
        'EmployeeAccountReportToolStripMenuItem
        '
        Me.EmployeeAccountReportToolStripMenuItem.Name = "EmployeeAccountReportToolStripMenuItem"
        Me.EmployeeAccountReportToolStripMenuItem.Text = "كشف حساب موظف"
        '
        'التفعيلToolStripMenuItem
        '
        Me.التفعيلToolStripMenuItem.Name = "التفعيلToolStripMenuItem"
        Me.التفعيلToolStripMenuItem.Text = "التفعيل"
        '
        'LogoutToolStripMenuItem
        '
        Me.LogoutToolStripMenuItem.Name = "LogoutToolStripMenuItem"
        Me.LogoutToolStripMenuItem.Text = "خروج"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblUserCaption, Me.lblUser, Me.lblUserName, Me.lblUserType, Me.lblPosPoint, Me.lblDateTime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 739)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StatusStrip1.Size = New System.Drawing.Size(1184, 22)
        Me.StatusStrip1.TabIndex = 3
        '
        'lblUserCaption
        '
        Me.lblUserCaption.Name = "lblUserCaption"
        Me.lblUserCaption.Text = "المستخدم:"
        '
        'lblUser
        '
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Text = ""
        '
        'lblUserName
        '
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Text = ""
        '
        'lblUserType
        '
        Me.lblUserType.Name = "lblUserType"
        Me.lblUserType.Text = ""
        '
        'lblPosPoint
        '
        Me.lblPosPoint.Name = "lblPosPoint"
        Me.lblPosPoint.Text = ""
        '
        'lblDateTime
        '
        Me.lblDateTime.Name = "lblDateTime"
        Me.lblDateTime.Spring = True
        Me.lblDateTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DockPanel1
        '
        Me.DockPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockPanel1.DocumentStyle = WeifenLuo.WinFormsUI.Docking.DocumentStyle.DockingWindow
        Me.DockPanel1.Location = New System.Drawing.Point(0, 54)
        Me.DockPanel1.Name = "DockPanel1"
        Me.DockPanel1.RightToLeftLayout = True
        Me.DockPanel1.Size = New System.Drawing.Size(1184, 685)
        Me.DockPanel1.TabIndex = 2
        '
        'frmMainMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 761)
        Me.Controls.Add(Me.DockPanel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip2)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = False
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMainMenu"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TorreVel - نظام إدارة الصيدلية"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents MenuStrip2 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblUserCaption As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblUser As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblUserName As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblUserType As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblPosPoint As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblDateTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DockPanel1 As WeifenLuo.WinFormsUI.Docking.DockPanel
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CompanyInfoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSetting As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents اعدادتالواتسابToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents تنفيذاستعلامSQLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents نسخاحتياطيToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SalesToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents POSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents فواتيربيعمعلقةToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SalesReturnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents QuotationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ServiceBillingToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaleWithoutStockSettlementToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WhatsAppOrdersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomerRequestsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurchasesToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurchaseEntryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MmmmmToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SupplierPaymentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents طلباتالشراءToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PurchaseInvoiceAdjustmentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StockToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents شاشةالأصنافToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProductToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents حالةالمخزونToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents حركةصنفToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents جردالمخزونToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents تحويلمخزنيToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ترميزمراكزالبيعToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BarcodeLabelPrintingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomersToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents قائمةالعملاءToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents اضافةعملاءToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CustomerLedgerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendSMSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccountsToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents البنوكالخزننقاطالبيعToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents صرفوتوريدنقديةToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents اشعــــارخصــمدائـــنToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CashMovementReviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents shiftCloseReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrenciesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrencyCashMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrialBalanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeneralLedgerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeneralDaybookToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents totalsReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itemSalesReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents مبيعاتكلصنفToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ProductPriceChangeReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents purchaseSummaryReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents purchaseDetailedReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SalesmanLedgerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SuspendedDeletionsReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents expiryReportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents الارباحToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmployeesToolStripMenuItemGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents employeesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents المستخدمينToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents securityRolesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AttendanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EmployeeAccountReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents التفعيلToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
