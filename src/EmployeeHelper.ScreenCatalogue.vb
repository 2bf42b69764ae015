' Builds the catalogue of screens that role permissions refer to. Each entry pairs a stable screen
' key with display text and the name of the main-menu item that opens the screen. A fixed list is
' normalized and then merged with the leaf items found in the main menu's two menu strips, keyed
' by menu item name. Fixed entries take precedence, and menu items they do not cover get generated
' "menu…" keys, made unique with numeric suffixes. The file also turns form type names into spaced
' display names, and links legacy Registration users to employees once per connection string
' inside a single transaction.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms

Partial Module EmployeeHelper

    ''' <summary>
    ''' Returns the full screen catalogue sorted by display text. The fixed entries are built first,
    ''' then passed through MergeScreenDefinitionsFromMainMenu, which normalizes them and adds any
    ''' further leaf menu items from the main menu. A caller therefore gets every fixed screen with
    ''' a non-blank key and menu name, plus whatever the menu designer currently contains.
    ''' </summary>
    Public Function GetApplicationScreenDefinitions() As List(Of EmployeeScreenDefinition)
        ' The MenuItemName values must match the Name property of items in frmMainMenu's menu
        ' strips. Merging is keyed on that name, case-insensitively, so a later entry with the
        ' same menu name replaces an earlier one. ScreenKey is the value that role data stores, so
        ' changing a key here detaches it from permissions already saved under the old key.
        Dim definitions As New List(Of EmployeeScreenDefinition) From {
            New EmployeeScreenDefinition() With {.ScreenKey = "company_info", .DisplayText = "أدخال بيانات الشركة / المؤسسة", .MenuItemName = "CompanyInfoToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "contacts", .DisplayText = "جهات الأتصال", .MenuItemName = "ContactsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "salesman_master", .DisplayText = "مناديب المبيعات", .MenuItemName = "SalesmanToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sms_settings", .DisplayText = "إعدادات الرسائل", .MenuItemName = "SMSSettingToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sql_server_settings", .DisplayText = "إعدادات سيرفر قاعدة البيانات", .MenuItemName = "SQLServerSettingToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sql_query_runner", .DisplayText = "تنفيذ استعلام SQL", .MenuItemName = "تنفيذاستعلامSQLToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "email_settings", .DisplayText = "إعدادات الإيميل", .MenuItemName = "EmailSettingToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "backup", .DisplayText = "نسخ احتياطي", .MenuItemName = "نسخاحتياطيToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "restore_backup", .DisplayText = "استرجاع نسخة احتياطية", .MenuItemName = "استرجاعنسخةاحتياطيةToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "users", .DisplayText = "المستخدمين", .MenuItemName = "المستخدمينToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "employees", .DisplayText = "الموظفين", .MenuItemName = "employeesToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "security_roles", .DisplayText = "الأدوار والصلاحيات", .MenuItemName = "securityRolesToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "whatsapp_settings", .DisplayText = "اعدادت الواتس اب", .MenuItemName = "اعدادتالواتسابToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_orders", .DisplayText = "طلبات الشراء الأون لاين", .MenuItemName = "طلباتالشراءToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "product_master", .DisplayText = "الأصناف", .MenuItemName = "ProductToolStripMenuItem2"},
            New EmployeeScreenDefinition() With {.ScreenKey = "service_master", .DisplayText = "الخدمات", .MenuItemName = "ServiceToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "quotation_entry", .DisplayText = "عرض سعر", .MenuItemName = "QuotationToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "quotation_list", .DisplayText = "قائمة عروض الأسعار", .MenuItemName = "QuotationToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "pos_sales", .DisplayText = "فاتورة البيع", .MenuItemName = "POSToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sale_without_stock_settlement", .DisplayText = "تسوية أصناف مباعة بدون رصيد", .MenuItemName = "SaleWithoutStockSettlementToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_requests", .DisplayText = "طلبات العملاء", .MenuItemName = "CustomerRequestsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "whatsapp_orders", .DisplayText = "أوردرات واتساب", .MenuItemName = "WhatsAppOrdersToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "service_invoice_list", .DisplayText = "فواتير الخدمة", .MenuItemName = "BillingProductsServiceToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sales_report", .DisplayText = "تقرير المبيعات", .MenuItemName = "SalesToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "service_done_report", .DisplayText = "تقرير الخدمات المنفذة", .MenuItemName = "ServiceBillingToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "stock_in_out_report", .DisplayText = "تقرير الوارد والمنصرف", .MenuItemName = "StockInAndStockOutToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "stock_adjustment_report", .DisplayText = "تقرير تسويات المخزون", .MenuItemName = "StockAdjustmentReportToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_report", .DisplayText = "تقرير المشتريات", .MenuItemName = "PurchaseToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "profit_loss", .DisplayText = "الأرباح والخسائر", .MenuItemName = "ProfitAndLossToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "finance_expense", .DisplayText = "حركة صرف مالي", .MenuItemName = "صرفوتوريدنقديةToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "finance_accounts", .DisplayText = "البنوك / الخزن / نقاط البيع", .MenuItemName = "البنوكالخزننقاطالبيعToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "voucher_report", .DisplayText = "تقرير السندات", .MenuItemName = "ExpenditureToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "shift_report", .DisplayText = "تقرير الشيفتات", .MenuItemName = "shiftCloseReportMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "totals_report", .DisplayText = "إجماليات", .MenuItemName = "totalsReportMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_summary_report", .DisplayText = "مشتريات خلال فترة", .MenuItemName = "purchaseSummaryReportMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_detailed_report", .DisplayText = "مشتريات تفصيلي", .MenuItemName = "purchaseDetailedReportMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "debtors_creditors", .DisplayText = "الدائنون والمدينون", .MenuItemName = "CreditorsAndDebtorsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_daybook", .DisplayText = "دفتر يومية المشتريات", .MenuItemName = "PurchaseDaybookToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "general_ledger", .DisplayText = "الأستاذ العام", .MenuItemName = "GeneralLedgerToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "general_daybook", .DisplayText = "دفتر اليومية العام", .MenuItemName = "GeneralDaybookToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "supplier_payment", .DisplayText = "دفعة مورد", .MenuItemName = "SupplierPaymentsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "payments_list", .DisplayText = "قائمة المدفوعات", .MenuItemName = "PaymentsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "trial_balance", .DisplayText = "ميزان المراجعة", .MenuItemName = "TrialBalanceToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "supplier_ledger", .DisplayText = "كشف حساب المورد", .MenuItemName = "SupplierLedgerToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_ledger", .DisplayText = "كشف حساب العميل", .MenuItemName = "CustomerLedgerToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sms_center", .DisplayText = "الرسائل", .MenuItemName = "SMSToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "salesman_ledger", .DisplayText = "كشف حساب المندوب", .MenuItemName = "SalesmanLedgerToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "salesman_commission", .DisplayText = "عمولات المناديب", .MenuItemName = "SalesmanCommissionToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "tax_report", .DisplayText = "التقرير الضريبي", .MenuItemName = "TaxToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "send_sms", .DisplayText = "إرسال رسائل", .MenuItemName = "SendSMSToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "credit_terms", .DisplayText = "البيع الآجل", .MenuItemName = "CreditTermsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "credit_terms_statements", .DisplayText = "كشف حساب الآجل", .MenuItemName = "CreditTermsStatementsToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "salesmen_list", .DisplayText = "قائمة المناديب", .MenuItemName = "SalesmanToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "barcode_labels", .DisplayText = "طباعة باركود", .MenuItemName = "BarcodeLabelPrintingToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_entry", .DisplayText = "فاتورة شراء", .MenuItemName = "PurchaseEntryToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "purchase_return", .DisplayText = "مرتجع شراء", .MenuItemName = "PurchaseReturnToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "service_entry", .DisplayText = "إضافة خدمة", .MenuItemName = "ServiceCreationToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "service_billing", .DisplayText = "فاتورة خدمة", .MenuItemName = "ServiceBillingToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_receipt", .DisplayText = "سند قبض", .MenuItemName = "ToolStripMenuItem2"},
            New EmployeeScreenDefinition() With {.ScreenKey = "payment_notice", .DisplayText = "شاشة الإشعارات", .MenuItemName = "اشعــــارخصــمدائـــنToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "cash_movement_review", .DisplayText = "مراجعة الحركات النقدية", .MenuItemName = "CashMovementReviewToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "settings_screen", .DisplayText = "الإعدادات", .MenuItemName = "ToolStripMenuItemSetting"},
            New EmployeeScreenDefinition() With {.ScreenKey = "overall_report", .DisplayText = "الأرباح", .MenuItemName = "الارباحToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sales_return", .DisplayText = "مرتجع بيع", .MenuItemName = "SalesReturnToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "suspended_sales", .DisplayText = "فواتير بيع معلقة", .MenuItemName = "فواتيربيعمعلقةToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "category_master", .DisplayText = "ترميز الفئات الرئيسية", .MenuItemName = "ترميزالفئاتالرئيسيةToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "subcategory_master", .DisplayText = "ترميز الفئات الفرعية", .MenuItemName = "ترميزالفئاتالفرعيةToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "warehouse_master", .DisplayText = "ترميز مراكز البيع / المخازن", .MenuItemName = "ترميزمراكزالبيعToolStripMenuItem1"},
            New EmployeeScreenDefinition() With {.ScreenKey = "stock_audit", .DisplayText = "جرد المخزون", .MenuItemName = "جردالمخزونToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "warehouse_transfer", .DisplayText = "تحويل مخزني", .MenuItemName = "تحويلمخزنيToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "product_screen", .DisplayText = "شاشة الأصناف", .MenuItemName = "شاشةالأصنافToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "product_excel", .DisplayText = "استيراد/تصدير الأصناف", .MenuItemName = "استيرادتصديرالأصناففيالأكسلToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "stock_balance", .DisplayText = "المخزون", .MenuItemName = "المخزونToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "price_change_report", .DisplayText = "الأصناف التي تغيّر سعرها", .MenuItemName = "ProductPriceChangeReportToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "item_movement", .DisplayText = "حركة صنف", .MenuItemName = "حركةصنفToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "sales_invoice_list", .DisplayText = "قائمة فواتير البيع", .MenuItemName = "قائمةفواتيرالبيعToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_excel", .DisplayText = "استيراد/تصدير العملاء", .MenuItemName = "ExelToolStripMenuItemعملاء"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_list", .DisplayText = "قائمة العملاء", .MenuItemName = "قائمةالعملاءToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "customer_entry", .DisplayText = "إضافة عميل", .MenuItemName = "اضافةعملاءToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "vendor_entry", .DisplayText = "الموردين", .MenuItemName = "MmmmmToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "activation", .DisplayText = "التفعيل", .MenuItemName = "التفعيلToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "home_screen", .DisplayText = "الرئيسية", .MenuItemName = "ToolStripMenuItem5"},
            New EmployeeScreenDefinition() With {.ScreenKey = "product_sales_stats", .DisplayText = "مبيعات كل صنف", .MenuItemName = "مبيعاتكلصنفToolStripMenuItem"},
            New EmployeeScreenDefinition() With {.ScreenKey = "general_stats", .DisplayText = "إحصائيات", .MenuItemName = "AaaToolStripMenuItem"}
        }
        ' These entries are appended after the initializer. Their position does not matter for the
        ' result, because the merged list is re-sorted by display text before it is returned.
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "suspended_deletions_report", .DisplayText = "تقرير الفواتير المعلقة المحذوفة", .MenuItemName = "SuspendedDeletionsReportMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "currencies", .DisplayText = "العملات وأسعار الصرف", .MenuItemName = "CurrenciesMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "currency_cash", .DisplayText = "خزن وأدراج العملات الأجنبية", .MenuItemName = "CurrencyCashMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "purchase_invoice_adjustment", .DisplayText = "تعديل خصومات/ضرائب شراء", .MenuItemName = "PurchaseInvoiceAdjustmentToolStripMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "attendance_tracking", .DisplayText = "الحضور والانصراف", .MenuItemName = "AttendanceToolStripMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "employee_account_report", .DisplayText = "كشف حساب موظف", .MenuItemName = "EmployeeAccountReportToolStripMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "item_sales_report", .DisplayText = "مبيعات أصناف", .MenuItemName = "itemSalesReportMenuItem"})
        definitions.Add(New EmployeeScreenDefinition() With {.ScreenKey = "expiry_report", .DisplayText = "أصناف منتهية الصلاحية", .MenuItemName = "expiryReportMenuItem"})

        ' Merging also trims and normalizes the entries in place and drops any with a blank key or
        ' menu name. The OrderBy that follows uses the default string comparer and is a stable
        ' sort, so entries with equal display text keep their merged order.
        definitions = MergeScreenDefinitionsFromMainMenu(definitions)
        Return definitions.OrderBy(Function(x) x.DisplayText).ToList()
    End Function

    ''' <summary>
    ''' Builds the merged list around two case-insensitive collections. One is a dictionary from
    ''' menu item name to definition, which decides which entry survives. The other is a set of
    ''' screen keys already taken, which MergeScreenDefinitionsFromMenuItems checks so that
    ''' generated keys never reuse one. Fixed definitions go in first, so menu-derived entries only
    ''' fill menu names that are still missing. The result comes from the dictionary's values, in no
    ''' guaranteed order.
    ''' </summary>
    Private Function MergeScreenDefinitionsFromMainMenu(definitions As IEnumerable(Of EmployeeScreenDefinition)) As List(Of EmployeeScreenDefinition)
        Dim mergedByMenuName As New Dictionary(Of String, EmployeeScreenDefinition)(StringComparer.OrdinalIgnoreCase)
        Dim usedScreenKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

        If definitions IsNot Nothing Then
            For Each definition As EmployeeScreenDefinition In definitions
                ' Null entries and a null sequence are tolerated and simply contribute nothing.
                If definition Is Nothing Then
                    Continue For
                End If

                ' The incoming objects are modified directly rather than copied. After this call,
                ' the caller's definitions hold the trimmed and normalized values. For example, a
                ' display text of " &Backup... " becomes "Backup".
                definition.ScreenKey = (If(definition.ScreenKey, "")).Trim()
                definition.DisplayText = NormalizeRoleScreenDisplayText(definition.DisplayText)
                definition.MenuItemName = (If(definition.MenuItemName, "")).Trim()

                ' The stock_balance screen is always tied to this menu item name, whatever name
                ' the list supplied, so the screen is matched to this item in the menu.
                If String.Equals(definition.ScreenKey, "stock_balance", StringComparison.OrdinalIgnoreCase) Then
                    definition.MenuItemName = "حالةالمخزونToolStripMenuItem"
                End If

                ' Without a key, no permission can be stored. Without a menu name, the entry could
                ' not be matched to a menu item. Either way it is left out.
                If definition.ScreenKey = "" OrElse definition.MenuItemName = "" Then
                    Continue For
                End If

                ' Indexer assignment rather than Add, so a duplicate menu name replaces the
                ' earlier entry instead of throwing. The replaced entry's screen key stays in
                ' usedScreenKeys, so no generated key will take it.
                mergedByMenuName(definition.MenuItemName) = definition
                usedScreenKeys.Add(definition.ScreenKey)
            Next
        End If

        ' Any failure while reading the menus is swallowed. The method then returns only the fixed
        ' definitions already collected, and the screen catalogue is never empty just because the
        ' menu could not be read.
        Try
            ' This prefers a main menu that is already open. It must not be disposed and must be
            ' usable from the calling thread (InvokeRequired is False), so its menu strips can be
            ' read directly without marshalling.
            Dim mainMenuForms = Application.OpenForms.OfType(Of frmMainMenu)()
            Dim mainMenu = mainMenuForms.FirstOrDefault(Function(form As frmMainMenu) Not form.IsDisposed AndAlso Not form.InvokeRequired)

            If mainMenu IsNot Nothing Then
                ' Both menu strips are walked into the same dictionary and key set, so an item
                ' name or key seen in the first strip is honoured when the second is scanned.
                MergeScreenDefinitionsFromMenuItems(mainMenu.MenuStrip1.Items, mergedByMenuName, usedScreenKeys)
                MergeScreenDefinitionsFromMenuItems(mainMenu.MenuStrip2.Items, mergedByMenuName, usedScreenKeys)
            Else
                ' When no usable main menu is open, a new instance is constructed only so its
                ' designer-built menus can be read. It is never shown, and Using disposes it once
                ' both strips are scanned.
                Using menuForm As New frmMainMenu()
                    MergeScreenDefinitionsFromMenuItems(menuForm.MenuStrip1.Items, mergedByMenuName, usedScreenKeys)
                    MergeScreenDefinitionsFromMenuItems(menuForm.MenuStrip2.Items, mergedByMenuName, usedScreenKeys)
                End Using
            End If
        Catch
        End Try

        Return mergedByMenuName.Values.ToList()
    End Function

    ''' <summary>
    ''' Recursively walks a menu collection and adds a generated definition for each qualifying leaf
    ''' item whose name is not yet in the dictionary. Both collections are shared with the caller
    ''' and updated in place, so items reached earlier in the walk take precedence over later
    ''' duplicates.
    ''' </summary>
    Private Sub MergeScreenDefinitionsFromMenuItems(items As ToolStripItemCollection, mergedByMenuName As Dictionary(Of String, EmployeeScreenDefinition), usedScreenKeys As HashSet(Of String))
        If items Is Nothing Then
            Exit Sub
        End If

        ' Only ToolStripMenuItem instances are considered. Separators and other strip items are
        ' skipped, and their children are not visited.
        For Each item As ToolStripItem In items
            Dim menuItem = TryCast(item, ToolStripMenuItem)
            If menuItem Is Nothing Then
                Continue For
            End If

            ' Children are visited before the parent is filtered. A parent with a submenu is
            ' itself excluded by ShouldIncludeMenuItemInRoleDefinitions, but its leaves still get
            ' entries.
            If menuItem.DropDownItems IsNot Nothing AndAlso menuItem.DropDownItems.Count > 0 Then
                MergeScreenDefinitionsFromMenuItems(menuItem.DropDownItems, mergedByMenuName, usedScreenKeys)
            End If

            If Not ShouldIncludeMenuItemInRoleDefinitions(menuItem) Then
                Continue For
            End If

            Dim menuItemName = (If(menuItem.Name, "")).Trim()
            ' A menu name already present, from the fixed list or from an earlier part of the
            ' walk, keeps its existing definition and key.
            If mergedByMenuName.ContainsKey(menuItemName) Then
                Continue For
            End If

            Dim displayText = NormalizeRoleScreenDisplayText(menuItem.Text)
            If displayText = "" Then
                Continue For
            End If

            ' Derives the key from the item's Name, not its Text. The key stays the same when the
            ' visible caption is translated or reworded, but it changes if the designer renames
            ' the item.
            Dim screenKeyBase = BuildRoleScreenKeyFromMenuItemName(menuItemName)
            If screenKeyBase = "" Then
                Continue For
            End If

            ' Appends an increasing suffix until the key is free. For example, if "menureport" is
            ' already taken, the first free key among "menureport_2", "menureport_3" and so on is
            ' chosen. The new key is then recorded, so the next item cannot collide with it.
            Dim screenKey = screenKeyBase
            Dim suffix As Integer = 2
            Do While usedScreenKeys.Contains(screenKey)
                screenKey = screenKeyBase & "_" & suffix.ToString()
                suffix += 1
            Loop

            mergedByMenuName(menuItemName) = New EmployeeScreenDefinition() With {
                .ScreenKey = screenKey,
                .DisplayText = displayText,
                .MenuItemName = menuItemName
            }
            usedScreenKeys.Add(screenKey)
        Next
    End Sub

    ''' <summary>
    ''' Decides whether a menu item becomes a screen. The item needs a non-blank name and non-blank
    ''' normalized text, and must be a leaf with no drop-down children. Items listed by name below,
    ''' such as logout and external tools, are excluded.
    ''' </summary>
    Private Function ShouldIncludeMenuItemInRoleDefinitions(menuItem As ToolStripMenuItem) As Boolean
        If menuItem Is Nothing Then
            Return False
        End If

        Dim menuItemName = (If(menuItem.Name, "")).Trim()
        ' The same normalization used for stored display text is applied here, so an item whose
        ' caption is only "-" or only ampersands and ellipses counts as having no text.
        Dim displayText = NormalizeRoleScreenDisplayText(menuItem.Text)

        If menuItemName = "" OrElse displayText = "" Then
            Return False
        End If

        If menuItem.DropDownItems IsNot Nothing AndAlso menuItem.DropDownItems.Count > 0 Then
            Return False
        End If

        ' The exclusions match exact item names. Renaming one of these items in the designer would
        ' let it appear as a screen.
        Select Case menuItemName
            Case "LogoutToolStripMenuItem",
                 "CalculatorToolStripMenuItem",
                 "NotepadToolStripMenuItem",
                 "WordpadToolStripMenuItem",
                 "MSWordToolStripMenuItem",
                 "TaskManagerToolStripMenuItem",
                 "ToolStripMenuItem1"
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Turns a menu caption into plain display text. It strips every "&amp;" (mnemonic markers),
    ''' removes "..." ellipses, turns carriage returns and line feeds into spaces, and collapses
    ''' runs of spaces. For example, "Sa&amp;ve...  Report" becomes "Save Report". Null or blank
    ''' input returns an empty string.
    ''' </summary>
    Private Function NormalizeRoleScreenDisplayText(displayText As String) As String
        Dim normalized = (If(displayText, "")).Trim()
        If normalized = "" Then
            Return ""
        End If

        ' Every ampersand is removed, including a doubled "&&" that would normally show one
        ' literal "&". The trim after the replacements removes spaces left where a trailing
        ' ellipsis or line break used to be.
        normalized = normalized.Replace("&", "").Replace("...", "").Replace(vbCr, " ").Replace(vbLf, " ").Trim()
        ' One Replace pass is not enough for longer runs. Three spaces become two after a single
        ' pass, so the loop repeats until no double space remains.
        Do While normalized.Contains("  ")
            normalized = normalized.Replace("  ", " ")
        Loop

        ' A caption that is only a dash, the usual separator text, is treated as having no text,
        ' so it never becomes a screen.
        If normalized = "-" Then
            Return ""
        End If

        Return normalized
    End Function

    ''' <summary>
    ''' Builds a screen key from a menu item name. The name is lowercased with invariant culture and
    ''' the result starts with the literal "menu". Letters and digits, Arabic letters included, are
    ''' copied as they are, and each run of other characters becomes a single underscore. For
    ''' example, "Backup-Daily ToolStripMenuItem" gives "menubackup_daily_toolstripmenuitem". Any
    ''' non-blank input therefore yields a non-empty key.
    ''' </summary>
    Private Function BuildRoleScreenKeyFromMenuItemName(menuItemName As String) As String
        Dim normalized = (If(menuItemName, "")).Trim().ToLowerInvariant()
        If normalized = "" Then
            Return ""
        End If

        Dim builder As New StringBuilder("menu")
        ' Tracks whether the last character written was an underscore, so consecutive
        ' non-alphanumeric characters produce only one.
        Dim lastWasSeparator As Boolean = False

        For Each ch As Char In normalized
            If Char.IsLetterOrDigit(ch) Then
                builder.Append(ch)
                lastWasSeparator = False
            ElseIf Not lastWasSeparator Then
                builder.Append("_"c)
                lastWasSeparator = True
            End If
        Next

        ' Removes an underscore left by separator characters at the end of the name. Because the
        ' key starts with "menu", a leading underscore cannot occur.
        Return builder.ToString().Trim("_"c)
    End Function

    ''' <summary>
    ''' Turns a form type name into a readable label. A leading "frm" or "Form" is removed,
    ''' case-insensitively, and a space goes before each uppercase letter that follows a lowercase
    ''' letter or a digit. For example, "frmSalesReport2Daily" becomes "Sales Report2 Daily", while
    ''' "frmPOSSales" stays "POSSales" because its capitals follow other capitals. A name that is
    ''' empty after the prefix is removed gives "Screen".
    ''' </summary>
    Private Function BuildScreenDisplayNameFromFormType(typeName As String) As String
        Dim source = (If(typeName, "")).Trim()
        ' Only one prefix is removed, and "frm" is checked first.
        If source.StartsWith("frm", StringComparison.OrdinalIgnoreCase) Then
            source = source.Substring(3)
        ElseIf source.StartsWith("Form", StringComparison.OrdinalIgnoreCase) Then
            source = source.Substring(4)
        End If

        If source = "" Then
            Return "Screen"
        End If

        Dim builder As New StringBuilder()
        For index As Integer = 0 To source.Length - 1
            Dim current = source(index)
            ' The index > 0 guard keeps the first character from getting a leading space and makes
            ' the look-back at source(index - 1) valid.
            If index > 0 AndAlso Char.IsUpper(current) AndAlso (Char.IsLower(source(index - 1)) OrElse Char.IsDigit(source(index - 1))) Then
                builder.Append(" ")
            End If
            builder.Append(current)
        Next

        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Links users from a legacy Registration table to employee records, at most once per
    ''' connection string. The module field _legacyRegistrationImportCompletedFor remembers the last
    ''' connection string that finished. Because it holds only one string, switching to a different
    ''' database and back runs the check again.
    ''' </summary>
    Private Sub ImportLegacyRegistrationUsersIntoEmployees(cn As SqlConnection, connectionString As String)
        ' The caller owns the connection and must pass it already open. Otherwise nothing happens
        ' and nothing is recorded, so a later call can still run the import.
        If cn Is Nothing OrElse cn.State <> ConnectionState.Open Then
            Exit Sub
        End If

        ' Compared case-insensitively, so connection strings that differ only in letter case count
        ' as the same database.
        If String.Equals(_legacyRegistrationImportCompletedFor, connectionString, StringComparison.OrdinalIgnoreCase) Then
            Exit Sub
        End If

        ' A database without the Registration table, or without its ID and UserID columns, has
        ' nothing to import. It is marked complete so the schema checks are not repeated on every
        ' call.
        If Not TableExists(cn, Nothing, "Registration") OrElse Not TableHasColumn(cn, Nothing, "Registration", "ID") OrElse Not TableHasColumn(cn, Nothing, "Registration", "UserID") Then
            _legacyRegistrationImportCompletedFor = connectionString
            Exit Sub
        End If

        ' All users are loaded and linked inside one transaction, so either every link is
        ' committed or none are.
        Using tx = cn.BeginTransaction()
            Try
                For Each legacyUser In LoadLegacyRegistrationUsers(cn, tx)
                    LinkRegistrationUserToEmployee(cn, tx, legacyUser)
                Next

                tx.Commit()
                ' The completion marker is set only after a successful commit.
                _legacyRegistrationImportCompletedFor = connectionString
            Catch
                ' On any failure, all links made in this run are rolled back and the exception is
                ' rethrown. The marker stays unset, so the next call with this connection string
                ' tries the whole import again.
                tx.Rollback()
                Throw
            End Try
        End Using
    End Sub

End Module
